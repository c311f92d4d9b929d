/*
 * Code-behind for the main scheduler page. On load it asks ExpireManager for a licence code, then
 * adds an expiry notice label, builds the script block that starts the scheduler, or does both.
 * EnableScheduler fills EmbededScript with an inline script that sets the scheduler ID and height
 * from the query string. It then adds common.js and main.js from the embedded resources.
 */
using System;




using System.Linq;

using System.Web;

using System.Web.Security;

using System.Web.UI;

using System.Web.UI.HtmlControls;

using System.Web.UI.WebControls;

using System.Web.UI.WebControls.WebParts;



using System.Web.Compilation;





namespace DrameTec.Scheduler.Templates

{
    public class Main : System.Web.UI.Page

    {

        protected string EmbededScript = "";



        protected void Page_Load(object sender, EventArgs e)

        {

            ExpireManager em = new ExpireManager();



            // Code 2 enables the scheduler and also adds the notice. Any code other than 0, 1 or 2
            // leaves the page with neither.
            switch (em.checkExpired())

            {

                case 0:

                    ShowExpireMessage();

                    break;

                case 1:

                    EnableScheduler();

                    break;

                case 2:

                    EnableScheduler();

                    ShowExpireMessage();

                    break;

            }

        }



        private void ShowExpireMessage()

        {

            System.Text.StringBuilder sb = new System.Text.StringBuilder();



            sb.Append("<div style=\"position:absolute;left:0px;top:25px;text-align:center;border: 2px solid #cccccc; width:150px; height: 10 px;font: 8pt verdana; background-color: #eeeeee;\">");

            sb.Append("<a href=\"http://www.vendor.example\" target='_blank'>obout Scheduler </a><br />");

            sb.Append("Evaluation has expired<br />");

            sb.Append("<a href=\"http://www.vendor.example/inc/purchase.aspx\" target='_blank'>License ...</a></div>");



            Label lbl1 = new Label();

            lbl1.Text = sb.ToString();

            // Label.Text is rendered without HTML encoding, so the markup built above reaches the
            // page as written. The label is appended after the page's existing controls.
            this.Page.Controls.Add(lbl1);

        }



        private void EnableScheduler()

        {

            int height;

            // Only a value that parses as an int is written back, as its plain digits; for example
            // "0300" becomes 300. A missing or non-numeric parameter is dropped.
            string heightValue = int.TryParse(Request.QueryString["height"], out height) ? height.ToString() : "";



            EmbededScript += "<script type='text/javascript'>";

            // The query-string ID is encoded for use inside the single-quoted JavaScript string
            // literal it is placed in.
            EmbededScript += "window.schedulerID='" + HttpUtility.JavaScriptStringEncode(Request.QueryString["id"]) + "';";

            EmbededScript += "schedulerHeight=" + heightValue + ";";

            EmbededScript += "</script>";



            EmbededScript += "<script type='text/javascript' src='" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.common.js") + "'></script>";

            EmbededScript += "<script type='text/javascript' src='" + Page.ClientScript.GetWebResourceUrl(new EmbededResource().GetType(), "DrameTec.Scheduler.scripts.main.js") + "'></script>";

        }

    }

}
