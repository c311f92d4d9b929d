/*
 * Declares the option enums used by the panels and the changer, plus a helper that assembles the
 * control's CSS text. PanelType starts at 1 and Panel.Serialize stores it as its integer, so
 * changing those numbers changes how saved XML is read back. The changer's enums are stored by
 * name in Changer.Serialize, so renaming one of their members stops earlier saved values from
 * parsing.
 */
using System;

namespace DrameTec.Show
{
    /// <summary>
    /// Arrows position.
    /// </summary>
    public enum ArrowType { Side1, Side2, BothSides }

    /// <summary>
    /// Changer horizontal align.
    /// </summary>
    public enum ChangerHorizontalAlign { Left, Right, Center }

    /// <summary>
    /// Changer position.
    /// </summary>
    public enum ChangerPosition { Top, Bottom, Left, Right }

    /// <summary>
    /// Type of Changer.
    /// </summary>
    public enum ChangerType { Arrow, Number, Both }

    /// <summary>
    /// Changer vertical align.
    /// </summary>
    public enum ChangerVerticalAlign { Top, Bottom, Middle }

    /// <summary>
    /// Image types.
    /// </summary>
    public enum ImagesType { jpg, jpeg, gif, png }

    /// <summary>
    /// Panel type.
    /// </summary>
    public enum PanelType { InnerHtml = 1, ImagePath = 2, Url = 3 }

    /// <summary>
    /// Slide direction.
    /// </summary>
    public enum ScrollDirection { Left, Right, Top, Bottom }

    /// <summary>
    /// Type of show.
    /// </summary>
    public enum ShowType { Show, Manual }

    /// <summary>
    /// Type of transition.
    /// </summary>
    public enum TransitionType { None, Fading, Scrolling, QuickScroll }

    /// <summary>
    /// Builds CSS rules for the panel, the changer buttons and the changer table from image URLs
    /// held in static fields.
    /// </summary>
    internal class Style
    {
        /// <summary>
        /// The string is rebuilt on every read, so it reflects the image fields at that moment;
        /// they must be assigned before the style is read, and a null field concatenates as empty
        /// text, leaving url() empty.
        /// </summary>
        public static string GetStyle
        {
            get
            {
                // All button classes share a 16px box, a centred background image and no border.
                // Each _over class for play, pause and the four arrows repeats its base rule
                // exactly; only the number classes differ, with red text on hover and bold,
                // non-underlined text when selected.
                return " .ob_show_panel{overflow:auto;}" +
                    " .ob_show_changer{overflow:auto;}" +
                    " .ob_show_changernumber{font-family:Tahoma;font-size:11px;text-decoration:underline;cursor:pointer;width:16px;height:16px;}" +
                    " .ob_show_changernumber_over{color:Red;font-family:Tahoma;font-size:11px;cursor:pointer;width:16px;height:16px;}" +
                    " .ob_show_changernumber_selected{font-family:Tahoma;font-size:11px;font-weight:bold;text-decoration:none;cursor:none;width:16px;height:16px;}" +
                    " .ob_show_changerplay{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + play + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerplay_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + play + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerpause{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + pause + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerpause_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + pause + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerleft{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_left + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerleft_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_left + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerright{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_right + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerright_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_right + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changertop{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_top + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changertop_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_top + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerbottom{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_bottom + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .ob_show_changerbottom_over{width:16px;height:16px;cursor:pointer;text-align:center;background-image:url(" + arrow_bottom + ");background-repeat:no-repeat;background-position:center center;border:0px;}" +
                    " .changerTable{border-padding: expression(cellPadding=0); height:100%; border-padding: 0px;}" +
                    " .changerTable td{vertical-align:top;}";
            }

        }

        /// <summary>
        /// Image URLs spliced into GetStyle; being static, one assignment is shared by every caller
        /// in the application domain.
        /// </summary>
        public static string play;
        public static string pause;
        public static string arrow_left;
        public static string arrow_right;
        public static string arrow_top;
        public static string arrow_bottom;
    }
}
