/*
 * Supplies the design-time view of ImageZoom: a label banner followed by the plain image markup
 * from RenderInDesign, captured through a string writer.
 */
using System.Web.UI.WebControls;
using System.Web.UI.Design;
using System.ComponentModel;

namespace DrameTec.ImageZoom
{
    public partial class ImageZoomDesigner: ControlDesigner
    {
        public override string GetDesignTimeHtml()
        {
            try
            {
                ImageZoom myimagezoom = (ImageZoom)Component;

                return "<span style='background-color:#006699;color:#ffffff; font: menu; padding:1px 4px 1px 4px; border: solid 1px #003366;'>obout:ImageZoom</span><br />" + getDesignerHtml(myimagezoom);
            }
            catch (System.Exception e)
            {
                // The message is shown in place of the control, so a rendering error does not
                // leave the design surface blank.
                return e.Message;
            }
        }

        private string getDesignerHtml(ImageZoom imagezoom)
        {
            System.IO.StringWriter sw = new System.IO.StringWriter();
            System.Web.UI.HtmlTextWriter textWriter = new System.Web.UI.HtmlTextWriter(sw);
            imagezoom.RenderInDesign(textWriter);

            return sw.ToString(); ;
        }
    }
}
