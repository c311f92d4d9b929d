using System.IO;
using System.Web.UI;
using System.Web.UI.Design;
using System.ComponentModel;

namespace DrameTec.ImageZoom
{
    /// <summary>
    /// Provides rendering at design time.
    /// </summary>
    internal class ImageZoomDesigner : ControlDesigner
    {
        /// <summary>
        /// Returns the updated control rendering.
        /// </summary>
        public override string GetDesignTimeHtml()
        {
            StringWriter sw = new StringWriter();
            HtmlTextWriter tw = new HtmlTextWriter(sw);

            // Component is always this designer's ImageZoom; another type would make the cast
            // throw.
            ImageZoom p = (ImageZoom)Component;
            p.RenderInDesign(tw);

            // Whatever RenderInDesign wrote becomes the designer preview markup.
            return sw.ToString();
        }

        /// <summary>
        /// Disables the components resizing in the Visual Studio designer.
        /// </summary>
        public override bool AllowResize
        {
            get
            {
                // The preview keeps its rendered size, so resize handles are not offered.
                return false;
            }
        }
    }
}
