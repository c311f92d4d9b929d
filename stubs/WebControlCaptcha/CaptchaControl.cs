// Stand-in for WebControlCaptcha's CaptchaControl, which is not in the repo: it shows a random
// code as skewed letters (no image renderer) with a box to type it into, and on the postback
// sets ErrorMessage unless the typed text matches the code it showed.
using System;
using System.Collections.Specialized;
using System.Web.UI;

namespace WebControlCaptcha
{
    public class CaptchaControl : Control, IPostBackDataHandler
    {
        private static readonly Random random = new Random();
        private const string Letters = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";
        private string typed;

        /// <summary>"" when the code typed on the last postback matched; otherwise why not.</summary>
        public string ErrorMessage { get; private set; } = "";

        private string SessionKey { get { return "CaptchaControl:" + UniqueID; } }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (Page.IsPostBack)
            {
                string expected = Page.Session[SessionKey] as string;
                ErrorMessage = expected != null && string.Equals(typed, expected, StringComparison.OrdinalIgnoreCase)
                    ? "" : "The code you typed does not match the code in the image.";
            }
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            typed = (postCollection[UniqueID] ?? "").Trim();
            return false;
        }

        public void RaisePostDataChangedEvent()
        {
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            char[] code = new char[5];
            lock (random)
                for (int i = 0; i < code.Length; i++) code[i] = Letters[random.Next(Letters.Length)];
            Page.Session[SessionKey] = new string(code);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "captcha");
            writer.RenderBeginTag(HtmlTextWriterTag.Span);
            string code = (string)Page.Session[SessionKey];
            for (int i = 0; i < code.Length; i++)
            {
                writer.AddStyleAttribute("display", "inline-block");
                writer.AddStyleAttribute("transform", "rotate(" + (i % 2 == 0 ? -12 : 15) + "deg)");
                writer.RenderBeginTag(HtmlTextWriterTag.B);
                writer.Write(code[i]);
                writer.RenderEndTag();
            }
            writer.RenderEndTag();
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.AddAttribute("autocomplete", "off");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }
    }
}
