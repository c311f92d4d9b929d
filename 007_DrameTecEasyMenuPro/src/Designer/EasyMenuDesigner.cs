using System;
using System.ComponentModel.Design;
using System.Web.UI.Design;

namespace DrameTec.EasyMenu_Pro.Designer
{
    // Design-time only: the types that EasyMenu's [Designer] and [Editor] attributes name.

    /// <summary>Visual Studio designer for EasyMenu: the stock control designer.</summary>
    public class EasyMenuDesigner : ControlDesigner
    {
    }

    /// <summary>Collection editor for EasyMenu.Components.</summary>
    public class EasyMenuItemsEditor : CollectionEditor
    {
        public EasyMenuItemsEditor(Type type) : base(type)
        {
        }
    }

    /// <summary>Collection editor for EasyMenu.CSSClassesCollection.</summary>
    public class MenuComponentsCSSClassesCollectionEditor : CollectionEditor
    {
        public MenuComponentsCSSClassesCollectionEditor(Type type) : base(type)
        {
        }
    }
}
