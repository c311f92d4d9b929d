/*
 * Shows a fixed placeholder message on the design surface instead of a rendered preview, and a
 * different placeholder message when rendering throws.
 */
using System;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;

namespace DrameTec.Show.Design
{
    public class ShowDesigner : ControlDesigner
    {
        public override string GetDesignTimeHtml()
        {
            return CreatePlaceHolderDesignTimeHtml("Use HTML view to populate.");
        }

        protected override string GetErrorDesignTimeHtml(Exception e)
        {
            return CreatePlaceHolderDesignTimeHtml("There was an error rendering the control.");
        }
    }
}
