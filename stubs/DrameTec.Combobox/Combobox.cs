// Stand-in for the DrameTec.Combobox control (Combobox and Option), which is not in the repo:
// a text box that offers the Option children declared inside it as suggestions and posts
// back what is typed or picked.
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Web.UI;

namespace DrameTec.Combobox
{
    /// <summary>One suggestion of the box.</summary>
    public class Option : Control
    {
        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            writer.RenderBeginTag(HtmlTextWriterTag.Option);
            writer.RenderEndTag();
        }
    }

    [ParseChildren(false), PersistChildren(true)]
    public class Combobox : Control, IPostBackDataHandler
    {
        public List<Option> Options => Controls.OfType<Option>().ToList();

        /// <summary>The option picked; setting it shows that option's text.</summary>
        public int SelectedIndex
        {
            get { return Options.FindIndex(o => o.Text == Text); }
            set { if (value >= 0 && value < Options.Count) Text = Options[value].Text; }
        }

        /// <summary>What the box shows: typed, picked, or set.</summary>
        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            Text = postCollection[postDataKey] ?? "";
            return false;
        }

        public void RaisePostDataChangedEvent()
        {
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID);
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text);
            writer.AddAttribute("list", ClientID + "_options");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_options");
            writer.RenderBeginTag("datalist");
            RenderChildren(writer);
            writer.RenderEndTag();
        }
    }
}
