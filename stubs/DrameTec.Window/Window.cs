// Stand-in for the DrameTec.Window controls (Window and Dialog), which are not in the repo:
// a titled box around the controls declared inside it, shown when VisibleOnLoad is set.
using System.Web.UI;

namespace DrameTec.Window
{
    [ParseChildren(false), PersistChildren(true)]
    public class Window : Control
    {
        public string Title
        {
            get { return (string)ViewState["Title"] ?? ""; }
            set { ViewState["Title"] = value; }
        }

        public bool VisibleOnLoad
        {
            get { return (bool?)ViewState["VisibleOnLoad"] ?? false; }
            set { ViewState["VisibleOnLoad"] = value; }
        }

        /// <summary>The box's height in pixels ("" for as high as its contents).</summary>
        public string Height
        {
            get { return (string)ViewState["Height"] ?? ""; }
            set { ViewState["Height"] = value; }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID);
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "window");
            if (!VisibleOnLoad) writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none");
            if (Height != "") writer.AddStyleAttribute(HtmlTextWriterStyle.Height, Height + "px");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            if (Title != "")
            {
                writer.RenderBeginTag(HtmlTextWriterTag.H3);
                writer.WriteEncodedText(Title);
                writer.RenderEndTag();
            }
            RenderChildren(writer);
            writer.RenderEndTag();
        }
    }

    /// <summary>A modal window: the same box.</summary>
    public class Dialog : Window
    {
    }
}
