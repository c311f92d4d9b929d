using System;
using System.Collections;
using System.Web;
using System.Web.UI;

namespace DrameTec.EasyMenu_Pro
{
    /// <summary>
    /// The items of one EasyMenu. Adding an item also gives its type a CSSClasses entry in the
    /// menu's class collection when it has none. Add replaces an item that has the same ID, so the
    /// items restored from ViewState on a postback take the place of the ones the markup declares
    /// again, instead of doubling them.
    /// </summary>
    public class MenuItemBaseCollection : CollectionBase
    {
        private readonly CSSClassesCollection classes;

        public MenuItemBaseCollection(CSSClassesCollection classes)
        {
            this.classes = classes;
        }

        public int Add(ItemBase item)
        {
            for (int i = 0; i < List.Count; i++)
            {
                if (item.ID != null && item.ID == ((ItemBase)List[i]).ID)
                {
                    List[i] = item;
                    return i;
                }
            }
            return List.Add(item);
        }

        /// <summary>The page parser (Mono's CollectionBuilder) needs an int indexer to take markup items.</summary>
        public ItemBase this[int index]
        {
            get { return (ItemBase)List[index]; }
        }

        public int AddAt(ItemBase item, int index)
        {
            List.Insert(index, item);
            return index;
        }

        public void Remove(ItemBase item)
        {
            List.Remove(item);
        }

        protected override void OnValidate(object value)
        {
            if (!(value is ItemBase))
                throw new ArgumentException("EasyMenu components must be ItemBase objects.");
        }

        // Also reached when the page parser adds markup items through IList.Add.
        protected override void OnInsertComplete(int index, object value)
        {
            EnsureClasses((ItemBase)value);
        }

        protected override void OnSetComplete(int index, object oldValue, object newValue)
        {
            EnsureClasses((ItemBase)newValue);
        }

        private void EnsureClasses(ItemBase item)
        {
            if (classes[item.GetType()] == null)
                classes.Add(new CSSClasses(item.GetType()));
        }
    }

    /// <summary>
    /// The CSS class sets of one EasyMenu, at most one per item type. Render writes them as the
    /// JavaScript object that ob_EasyMenu takes: { 'MenuItem': { item: [normal, over],
    /// lrc: [...], i: [...], c: [...], m: [...], rrc: [...] }, ... }, keyed by the emType that
    /// EasyMenu writes on each cell.
    /// </summary>
    public class CSSClassesCollection : CollectionBase
    {
        /// <summary>Adds a class set, replacing the one for the same item type.</summary>
        public int Add(CSSClasses classes)
        {
            for (int i = 0; i < List.Count; i++)
            {
                if (((CSSClasses)List[i]).ComponentType == classes.ComponentType)
                {
                    List[i] = classes;
                    return i;
                }
            }
            return List.Add(classes);
        }

        /// <summary>The class set for exactly this item type, or null.</summary>
        public CSSClasses this[Type componentType]
        {
            get
            {
                foreach (CSSClasses c in List)
                    if (c.ComponentType == componentType)
                        return c;
                return null;
            }
        }

        public void Render(HtmlTextWriter writer)
        {
            writer.Write("{");
            for (int i = 0; i < List.Count; i++)
            {
                CSSClasses c = (CSSClasses)List[i];
                if (i > 0)
                    writer.Write(",");
                writer.Write("'" + HttpUtility.JavaScriptStringEncode(c.ComponentType.Name) + "':{");
                writer.Write("item:" + Pair(c.Component, c.ComponentOver));
                writer.Write(",lrc:" + Pair(c.ComponentLeftRoundCornerCell, c.ComponentLeftRoundCornerCellOver));
                writer.Write(",i:" + Pair(c.ComponentIconCell, c.ComponentIconCellOver));
                writer.Write(",c:" + Pair(c.ComponentContentCell, c.ComponentContentCellOver));
                writer.Write(",m:" + Pair(c.ComponentSubMenuCell, c.ComponentSubMenuCellOver));
                writer.Write(",rrc:" + Pair(c.ComponentRightRoundCornerCell, c.ComponentRightRoundCornerCellOver));
                writer.Write("}");
            }
            writer.Write("}");
        }

        private static string Pair(string normal, string over)
        {
            return "['" + HttpUtility.JavaScriptStringEncode(normal) + "','" + HttpUtility.JavaScriptStringEncode(over) + "']";
        }
    }

    /// <summary>
    /// The EasyMenus of the current page, kept in Session["ob_em_easyMenus"] between PreRender and
    /// Render so that the first menu to render writes the shared script for all of them.
    /// </summary>
    [Serializable]
    public class EasyMenusCollection : CollectionBase
    {
        public int Add(EasyMenu menu)
        {
            return List.Add(menu);
        }

        public EasyMenu this[int index]
        {
            get { return (EasyMenu)List[index]; }
        }
    }
}
