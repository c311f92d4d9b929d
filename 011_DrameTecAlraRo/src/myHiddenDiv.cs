/*
 * Renders an empty div carrying the server ID, not the ClientID, hidden and absolutely positioned
 * so it takes no space in the layout.
 */
using System.Web.UI;
using System.Web.UI.HtmlControls;


namespace DrameTec.AlraRo
{
    class myHiddenDiv : HtmlControl
    {


        protected override void Render(HtmlTextWriter output)
        {


            output.WriteBeginTag("div");
            output.WriteAttribute("id", ID);
            output.WriteAttribute("style", "visibility: hidden; position: absolute;");
            output.Write('>');

            output.WriteEndTag("div");
        }


    }
}
