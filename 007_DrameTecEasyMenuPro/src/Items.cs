using System.Web;
using System.Web.UI;
using System.Xml;

namespace DrameTec.EasyMenu_Pro
{
    /// <summary>
    /// One entry of an EasyMenu. It renders its InnerHtml, which EasyMenu puts in the item's
    /// content cell. Its state travels in EasyMenu's ViewState as one XML element named after the
    /// item's ID; the type is re-created by reflection, so every item type needs a public
    /// parameterless constructor.
    /// </summary>
    public abstract class ItemBase : Control
    {
        private string innerHtml = "";
        private string icon = "";

        public string InnerHtml
        {
            get { return innerHtml; }
            set { innerHtml = value ?? ""; }
        }

        /// <summary>Icon file name, relative to EasyMenu.IconsFolder.</summary>
        public string Icon
        {
            get { return icon; }
            set { icon = value ?? ""; }
        }

        /// <summary>Extra HTML attributes written on the item's cell.</summary>
        public virtual string AddonAttributes
        {
            get { return ""; }
        }

        /// <summary>Whether a click on the item closes the menu.</summary>
        public virtual bool AutoHideMenu
        {
            get { return true; }
        }

        /// <summary>Whether the item has an icon cell of its own.</summary>
        public virtual bool AllowsIcon
        {
            get { return true; }
        }

        public virtual void Serialize(ref XmlElement element)
        {
            element.SetAttribute("innerHtml", InnerHtml);
            element.SetAttribute("icon", Icon);
        }

        /// <summary>Reads back what Serialize wrote; the ID is the element's name.</summary>
        public virtual void Deserialize(XmlElement element)
        {
            ID = element.Name;
            InnerHtml = element.GetAttribute("innerHtml");
            Icon = element.GetAttribute("icon");
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write(InnerHtml);
        }
    }

    /// <summary>
    /// A clickable item: an optional link (Url, UrlTarget) and client script (OnClientClick).
    /// HasSubmenu is set by EasyMenu on each render when another menu is attached to this item.
    /// </summary>
    public class MenuItem : ItemBase
    {
        private string url = "";
        private string urlTarget = "";
        private string onClientClick = "";

        public string Url
        {
            get { return url; }
            set { url = value ?? ""; }
        }

        public string UrlTarget
        {
            get { return urlTarget; }
            set { urlTarget = value ?? ""; }
        }

        public string OnClientClick
        {
            get { return onClientClick; }
            set { onClientClick = value ?? ""; }
        }

        /// <summary>A disabled item has no link, no click script and no hover.</summary>
        public bool Disabled { get; set; }

        public bool HasSubmenu { get; set; }

        public override string AddonAttributes
        {
            get
            {
                if (Disabled)
                    return "disabled=\"true\"";
                if (OnClientClick.Length > 0)
                    return "onclick=\"" + HttpUtility.HtmlAttributeEncode(OnClientClick) + "\"";
                return "";
            }
        }

        public override void Serialize(ref XmlElement element)
        {
            base.Serialize(ref element);
            element.SetAttribute("url", Url);
            element.SetAttribute("urlTarget", UrlTarget);
            element.SetAttribute("onClientClick", OnClientClick);
            element.SetAttribute("disabled", Disabled ? "true" : "false");
        }

        public override void Deserialize(XmlElement element)
        {
            base.Deserialize(element);
            Url = element.GetAttribute("url");
            UrlTarget = element.GetAttribute("urlTarget");
            OnClientClick = element.GetAttribute("onClientClick");
            Disabled = element.GetAttribute("disabled") == "true";
        }
    }

    /// <summary>
    /// A line between items. A click on it leaves the menu open, and it takes no icon, so its
    /// content cell spans the icon's place.
    /// </summary>
    public class MenuSeparator : ItemBase
    {
        public override bool AutoHideMenu
        {
            get { return false; }
        }

        public override bool AllowsIcon
        {
            get { return false; }
        }
    }
}
