/*
 * Code-behind for the settings page. On load it fills EmbededScript with script tags for two
 * embedded resources, the shared common.js and then settings.js.
 */
using System;





using System.Web;

using System.Web.Security;

using System.Web.UI;

using System.Web.UI.HtmlControls;

using System.Web.UI.WebControls;

using System.Web.UI.WebControls.WebParts;




namespace DrameTec.Scheduler.Templates

{
    public class Settings : System.Web.UI.Page

    {

        protected string EmbededScript = "";



        protected void Page_Load(object sender, EventArgs e)

        {

            // Plain assignment sets the field afresh. common.js comes before settings.js so it
            // runs first in document order.
            EmbededScript = "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.common.js") + "\"></script>";



            EmbededScript += "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.settings.js") + "\"></script>";

        }

    }

}
