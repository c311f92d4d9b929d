using System.IO;
using System.Web.UI;
using System.Web.UI.Design;
using System.ComponentModel;

namespace DrameTec.ImageZoom
{
    /// <summary>
    /// Provides rendering at design time.
    /// </summary>
    public partial class ImageZoomDesigner : ControlDesigner
    {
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
