/*
 * Renders a stylesheet link for Href, with the server ID as its id and media set to all. No
 * closing tag is written, because link is a void element.
 */
using System.Web.UI;
using System.Web.UI.HtmlControls;


namespace DrameTec.AlraRo
{
    class myLink : HtmlControl
    {

        string _Href;

        public string Href
        {
            get { return _Href; }
            set { _Href = value; }
        }

        protected override void Render(HtmlTextWriter output)
        {


            output.WriteBeginTag("link");
            output.WriteAttribute("id", ID);
            output.WriteAttribute("href", Href);
            output.WriteAttribute("rel", "stylesheet");
            output.WriteAttribute("media", "all");
            output.Write('>');

        }
    }
}
