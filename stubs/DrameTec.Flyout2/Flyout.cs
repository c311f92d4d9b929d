// Stand-in for the DrameTec.Flyout2 control (Flyout), which is not in the repo:
// a box that renders the controls declared inside it.
using System.Web.UI;

namespace DrameTec.Flyout2
{
    [ParseChildren(false), PersistChildren(true)]
    public class Flyout : Control
    {
        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID);
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            RenderChildren(writer);
            writer.RenderEndTag();
        }
    }
}
