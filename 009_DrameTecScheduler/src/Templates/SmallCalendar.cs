/*
 * Code-behind for the small calendar page. On load it emits an inline script that sets
 * calendarHeight from the query string, then script tags for common.js and smallcalendar.js, in
 * that order.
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
    public class SmallCalendar : System.Web.UI.Page

    {

        protected string EmbededScript = "";



        protected void Page_Load(object sender, EventArgs e)

        {

            int height;

            // Reformatting the parsed int keeps the raw query text out of the script. For example
            // "0250" becomes 250, and text that fails to parse is dropped.
            string heightValue = int.TryParse(Request.QueryString["height"], out height) ? height.ToString() : "";



            EmbededScript += "<script type='text/javascript'>";

            EmbededScript += "calendarHeight=" + heightValue + ";";

            EmbededScript += "</script>";



            EmbededScript += "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.common.js") + "\"></script>";



            EmbededScript += "<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.smallcalendar.js") + "\"></script>";

        }

    }

}
