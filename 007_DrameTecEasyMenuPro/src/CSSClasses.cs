using System;
using System.Xml;

namespace DrameTec.EasyMenu_Pro
{
    /// <summary>
    /// The CSS class names used for one item type. The names are made from the type's name:
    /// "easy" + name, then "Over" for the hover look and a suffix per cell, for example
    /// easyMenuItem, easyMenuItemOver, easyMenuItemContentCell, easyMenuSeparatorContentCellOver.
    /// The embedded style.css defines them for MenuItem, MenuSeparator and ItemBase.
    /// </summary>
    public class CSSClasses
    {
        private Type componentType;

        public CSSClasses() : this(typeof(ItemBase))
        {
        }

        public CSSClasses(Type componentType)
        {
            this.componentType = componentType;
        }

        /// <summary>The item type these classes are for.</summary>
        internal Type ComponentType
        {
            get { return componentType; }
        }

        private string Prefix
        {
            get { return "easy" + componentType.Name; }
        }

        public string Component { get { return Prefix; } }
        public string ComponentOver { get { return Prefix + "Over"; } }
        public string ComponentLeftRoundCornerCell { get { return Prefix + "LeftRoundCornerCell"; } }
        public string ComponentLeftRoundCornerCellOver { get { return Prefix + "LeftRoundCornerCellOver"; } }
        public string ComponentIconCell { get { return Prefix + "IconCell"; } }
        public string ComponentIconCellOver { get { return Prefix + "IconCellOver"; } }
        public string ComponentContentCell { get { return Prefix + "ContentCell"; } }
        public string ComponentContentCellOver { get { return Prefix + "ContentCellOver"; } }
        public string ComponentSubMenuCell { get { return Prefix + "SubMenuCell"; } }
        public string ComponentSubMenuCellOver { get { return Prefix + "SubMenuCellOver"; } }
        public string ComponentRightRoundCornerCell { get { return Prefix + "RightRoundCornerCell"; } }
        public string ComponentRightRoundCornerCellOver { get { return Prefix + "RightRoundCornerCellOver"; } }

        public void Serialize(ref XmlElement element)
        {
            element.SetAttribute("type", componentType.FullName);
        }

        /// <summary>Reads back the item type that Serialize wrote (a type of this assembly).</summary>
        public void Deserialize(XmlElement element)
        {
            Type t = typeof(CSSClasses).Assembly.GetType(element.GetAttribute("type"));
            if (t != null)
                componentType = t;
        }
    }
}
