// Stand-in for the DrameTec.Calendar2 date picker (Calendar), which is not in the repo: a date
// field whose chosen date, as yyyy-MM-dd, is written into the text box named by TextBoxId.
using System.Web;
using System.Web.UI;

namespace DrameTec.Calendar2
{
    public class Calendar : Control
    {
        public string TextBoxId { get; set; } = "";

        protected override void Render(HtmlTextWriter writer)
        {
            Control target = NamingContainer.FindControl(TextBoxId);
            writer.Write("<input type=\"date\" id=\"" + ClientID + "\"" + (target == null ? "" :
                " onchange=\"document.getElementById('" + HttpUtility.JavaScriptStringEncode(target.ClientID) + "').value=this.value\"") + " />");
        }
    }
}
