namespace DrameTec.EasyMenu_Pro
{
    // The names of MenuAlign, Corner and MenuShowEvent values are written into the client script
    // by ToString(), and easy_menu_script.js reads them by name.

    /// <summary>Side of the item on which icons are drawn.</summary>
    public enum MenuIconsPosition { Left, Right }

    /// <summary>Where a pop-up menu opens: at the cursor, or against its target element.</summary>
    public enum MenuAlign { Cursor, Above, Under, Left, Advanced }

    /// <summary>Whether the items are laid out in a column or a row.</summary>
    public enum MenuPosition { Vertical, Horizontal }

    /// <summary>A corner of the menu or of its target element, used to place the menu.</summary>
    public enum Corner { TopLeft, TopRight, BottomLeft }

    /// <summary>ContextMenu: opens on a right click on a target. Always: drawn in place.</summary>
    public enum MenuShowEvent { ContextMenu, Always }
}
