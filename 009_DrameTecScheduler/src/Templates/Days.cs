/*
 * Code-behind for the days view page. On load it fills EmbededScript with script tags for two
 * embedded resources, the shared common.js and then days.js.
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
    public class Days : System.Web.UI.Page

    {

        protected string EmbededScript = "";



        protected void Page_Load(object sender, EventArgs e)

        {

            // common.js is written first because browsers run plain script tags in document order,
            // so it loads before days.js.
            EmbededScript = "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.common.js") + "\"></script>";



            EmbededScript += "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.days.js") + "\"></script>";

        }

    }

}
