// Stand-in for the DrameTec.Combobox control (Combobox, Option), which is not in the repo: a text
// field with its Option children offered as choices; Text is what was typed or chosen.
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Web;
using System.Web.UI;

namespace DrameTec.Combobox
{
    public class Option : Control
    {
        public string Text { get; set; } = "";
    }

    [ParseChildren(false), PersistChildren(true)]
    public class Combobox : Control, IPostBackDataHandler
    {
        public string Text { get => (string)ViewState["Text"] ?? ""; set => ViewState["Text"] = value; }
        public List<Option> Options => Controls.OfType<Option>().ToList();
        /// <summary>The option whose text is shown (-1 for typed text); setting it shows that option.</summary>
        public int SelectedIndex { get => Options.FindIndex(o => o.Text == Text); set => Text = Options[value].Text; }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            Text = postCollection[postDataKey] ?? "";
            return false;
        }

        public void RaisePostDataChangedEvent() { }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<input type=\"text\" id=\"" + ClientID + "\" name=\"" + UniqueID + "\" list=\"" + ClientID + "_options\" value=\"" +
                HttpUtility.HtmlAttributeEncode(Text) + "\" /><datalist id=\"" + ClientID + "_options\">");
            foreach (Option option in Options) writer.Write("<option value=\"" + HttpUtility.HtmlAttributeEncode(option.Text) + "\"></option>");
            writer.Write("</datalist>");
        }
    }
}
