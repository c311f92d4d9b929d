/*
 * Renders a script element that loads Src, with the server ID as its id and an explicit closing
 * tag.
 */
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace DrameTec.AlraRo
{
    class myScriptTag : HtmlControl
    {


        private string _Src;

        public string Src
        {
            get { return _Src; }
            // Setting Src also sets ID to the same path; a later ID assignment replaces it.
            set { this.ID = _Src = value; }
        }


        protected override void Render(HtmlTextWriter output)
        {


            output.WriteBeginTag("Script");
            output.WriteAttribute("id", ID);
            output.WriteAttribute("src", Src);
            output.WriteAttribute("type", "text/javascript");
            output.Write('>');

            output.WriteEndTag("Script");
        }


    }
}
