/*
 * Code-behind for the agenda view page. On each load it builds EmbededScript as two script tags
 * pointing at embedded resources, with the shared common.js first and agenda.js second.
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
    public class Agenda : System.Web.UI.Page

    {

        protected string EmbededScript = "";



        protected void Page_Load(object sender, EventArgs e)

        {

            // EmbededResource is an empty type. It is used here only so GetWebResourceUrl can find
            // the assembly that holds the scripts.
            EmbededScript = "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.common.js") + "\"></script>";



            EmbededScript += "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.agenda.js") + "\"></script>";

        }

    }

}
