/*
 * Renders a hidden input whose name attribute is the raw Name, while its id is the ClientID, which
 * may carry a naming-container prefix.
 */
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace DrameTec.AlraRo
{
    class myHiddenInput : HtmlControl
    {

        string _Name;
        string _Value;

        public string Name
        {
            get { return _Name; }
            // Setting Name also sets the server ID, so LocateControl can find the input by that
            // name.
            set { this.ID = _Name = value; }
        }

        public string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        protected override void Render(HtmlTextWriter output)
        {


            output.WriteBeginTag("input");
            output.WriteAttribute("name", Name);
            output.WriteAttribute("id", ClientID);
            output.WriteAttribute("value", Value);
            output.WriteAttribute("type", "hidden");
            output.Write('>');
        }
    }
}
