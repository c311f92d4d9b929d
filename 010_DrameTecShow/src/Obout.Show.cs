/*
 * Defines the pieces of a control that switches between panels. Panel holds one panel's content,
 * Changer holds the navigation settings, NoJavaScript supplies fallback markup, and
 * PanelCollectionEditor lets the designer edit lists of panels. Every property keeps its value in
 * ViewState and stores its default there on first read. Panel's content setters also set
 * PanelType, so the last content property assigned decides the type unless PanelType is set
 * afterwards. Panel and Changer each write their settings as attributes onto a given XmlElement
 * and rebuild them from the same attributes, throwing when a parsed attribute is missing or
 * malformed.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Runtime.Serialization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;

namespace DrameTec.Show
{
    /// <summary>
    /// Design-time collection editor for panel lists; every item it creates is a Panel.
    /// </summary>
    public class PanelCollectionEditor : CollectionEditor
    {
        public PanelCollectionEditor(Type type) : base(type) { }
        /// <summary>
        /// Returning false limits the editor's item list to one selection at a time, so properties
        /// are edited for a single Panel.
        /// </summary>
        protected override bool CanSelectMultipleInstances()
        {
            return false;
        }
        /// <summary>
        /// New items added in the editor are created as Panel instances.
        /// </summary>
        protected override Type CreateCollectionItemType()
        {
            return typeof(Panel);
        }
    }

    /// <summary>
    /// A single panel of the show.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [ToolboxItem(false)]
    public class Panel : Control, INamingContainer , ISerializable
    {
        /// <summary>
        /// Empty InnerHtml, not selected, PanelType.InnerHtml; with InnerHtml empty, Render falls
        /// through to the child controls.
        /// </summary>
        public Panel()
            : this(String.Empty, false, PanelType.InnerHtml) { }
        /// <summary>
        /// Leaves the panel unselected and sends the content to the property chosen by the type,
        /// e.g. new Panel("a.jpg", PanelType.ImagePath) stores ImagePath "a.jpg".
        /// </summary>
        public Panel(string content, PanelType _panelType)
            : this(content, false, _panelType) { }
        /// <summary>
        /// Runs the main constructor first, then stores the title; the title is stored for every
        /// panel type.
        /// </summary>
        public Panel(string content, string _imageTitle, bool _selected, PanelType _panelType)
            : this(content, _selected, _panelType)
        {
            ImageTitle = _imageTitle;
        }
        /// <summary>
        /// Main constructor; the other overloads chain into it.
        /// </summary>
        public Panel(string content, bool _selected, PanelType _panelType)
        {
            // Each content setter below also sets PanelType, so for the three known values the
            // type is already set here; a value outside them (a cast integer) stores no content at
            // all.
            switch (_panelType)
            {
                case PanelType.InnerHtml:
                    InnerHtml = content;
                    break;
                case PanelType.ImagePath:
                    ImagePath = content;
                    break;
                case PanelType.Url:
                    Url = content;
                    break;
            }
            Selected = _selected;
            // Assigned last so the stored type always equals the argument, even when no case
            // matched above.
            PanelType = _panelType;
        }

        #region Rendering methods
        /// <summary>
        /// Renders the content
        /// </summary>
        /// <param name="writer">HtmlTextWriter</param>
        protected override void Render(HtmlTextWriter writer)
        {
            //if the InnerHtml property is set Show will use the content in it...
            if (InnerHtml != String.Empty)
            {
                // Non-empty InnerHtml is written as is and child controls are skipped. PanelType
                // is not consulted here, so a Url or ImagePath panel with empty InnerHtml renders
                // its children, or nothing.
                writer.Write(InnerHtml);
            }
            else//otherwise will show the children controls
            {
                base.Render(writer);
            }
        }
        #endregion

        #region External properties of the panel
        /// <summary>
        /// Gets or sets an html string that is to shown inside of this panel
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Inner Html")]
        public String InnerHtml
        {
            // Reading stores "" when the key is missing, so the getter never returns null; once
            // view state tracking has started, that stored default is saved with the page's view
            // state like any assigned value.
            get
            {
                if (ViewState["InnerHtml"] == null)
                    ViewState["InnerHtml"] = "";
                return (String)ViewState["InnerHtml"];
            }
            set
            {
                ViewState["InnerHtml"] = value;
                // Choosing this content switches the panel to InnerHtml; earlier Url or ImagePath
                // values stay in ViewState but no longer decide the type. Example: Url = "x" then
                // InnerHtml = "<b>hi</b>" leaves PanelType.InnerHtml with Url still "x".
                PanelType = PanelType.InnerHtml;
            }
        }

        [Category("Settings")]
        [DefaultValue("PanelType.InnerHtml")]
        [Description("Panel Type")]
        public PanelType PanelType
        {
            // Defaults to InnerHtml when unset, matching the parameterless constructor; the enum
            // value itself is stored and cast back on read.
            get
            {
                if (ViewState["PanelType"] == null)
                    ViewState["PanelType"] = PanelType.InnerHtml;
                return (PanelType)ViewState["PanelType"];
            }
            set
            {
                ViewState["PanelType"] = value;
            }
        }

        /// <summary>
        /// Gets or sets an url that is to be shown inside of this panel
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Url")]
        public String Url
        {
            get
            {
                if (ViewState["url"] == null)
                    ViewState["url"] = "";
                return (String)ViewState["url"];
            }
            set
            {
                ViewState["url"] = value;
                // Setting a URL makes this a Url panel, following the same last-setter-wins rule
                // as InnerHtml.
                PanelType = PanelType.Url;
            }
        }

        /// <summary>
        /// Gets or sets an image path that is to be shown inside of this panel
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Image Path")]
        public String ImagePath
        {
            get
            {
                if (ViewState["ImagePath"] == null)
                    ViewState["ImagePath"] = "";
                return (String)ViewState["ImagePath"];
            }
            set
            {
                ViewState["ImagePath"] = value;
                // Setting an image path makes this an ImagePath panel.
                PanelType = PanelType.ImagePath;
            }
        }

        /// <summary>
        /// Gets or sets the image title
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("ImageTitle")]
        public String ImageTitle
        {
            get
            {
                if (ViewState["ImageTitle"] == null)
                    ViewState["ImageTitle"] = "";
                return (String)ViewState["ImageTitle"];
            }
            set
            {
                // Unlike the content properties, setting the title leaves PanelType unchanged.
                ViewState["ImageTitle"] = value;
            }
        }
        /// <summary>
        /// Gets or sets the image width
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Image Width")]
        public String ImageWidth
        {
            // ImageWidth and ImageHeight are free-form strings defaulting to ""; they live only in
            // ViewState, and Serialize writes neither.
            get
            {
                if (ViewState["ImageWidth"] == null)
                    ViewState["ImageWidth"] = "";
                return (String)ViewState["ImageWidth"];
            }
            set
            {
                ViewState["ImageWidth"] = value;
            }
        }
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Image Height")]
        public String ImageHeight
        {
            get
            {
                if (ViewState["ImageHeight"] == null)
                    ViewState["ImageHeight"] = "";
                return (String)ViewState["ImageHeight"];
            }
            set
            {
                ViewState["ImageHeight"] = value;
            }
        }

        /// <summary>
        /// Gets or sets the client script to trigger when the URL is loaded.
        /// </summary>
        [DefaultValue("")]
        [Category("Settings")]
        [Description("Client script to trigger when the URL is loaded.")]
        public String URLPanel_OnLoadScript
        {
            get
            {
                if (ViewState["URLPanel_OnLoadScript"] == null)
                    ViewState["URLPanel_OnLoadScript"] = string.Empty;
                return (String)ViewState["URLPanel_OnLoadScript"];
            }
            set
            {
                ViewState["URLPanel_OnLoadScript"] = value;
            }
        }

        /// <summary>
        /// Gets or sets whether this panel is selected
        /// </summary>
        [DefaultValue(false)]
        [Category("Behavior")]
        [Description("Selected Panel")]
        public bool Selected
        {
            // The boxed bool default is cast back on read; Serialize writes the value as "True" or
            // "False".
            get
            {
                if (ViewState["selected"] == null)
                    ViewState["selected"] = false;
                return (bool)ViewState["selected"];
            }
            set
            {
                ViewState["selected"] = value;
            }
        }
        #endregion
        #region Serialization / Deserialization
        protected Panel(SerializationInfo info, StreamingContext context) {}

        /// <summary>
        /// Writes six attributes onto the element passed in, which is modified but never
        /// reassigned. PanelType goes out as its integer, e.g. ImagePath becomes "2", and all three
        /// content strings are written whatever the type, so unused ones appear as "" or as their
        /// last value.
        /// </summary>
        public void Serialize(ref XmlElement parentNode)
        {
            parentNode.SetAttribute("PanelType", ((int)PanelType).ToString());
            parentNode.SetAttribute("InnerHtml", InnerHtml);
            parentNode.SetAttribute("ImagePath", ImagePath);
            parentNode.SetAttribute("Url", Url);
            parentNode.SetAttribute("Selected", Selected.ToString());
            parentNode.SetAttribute("ImageTitle", ImageTitle);
        }

        /// <summary>
        /// Reads back what Serialize writes. PanelType must be set first because the checks below
        /// use it to pick the single content attribute to load.
        /// </summary>
        public void Deserialize(XmlElement parentNode)
        {
            // Enum.Parse accepts the numeric text Serialize writes as well as a name such as
            // "Url"; a missing attribute comes back as "" and makes it throw, and an unlisted
            // number such as "7" parses but then loads no content.
            PanelType = (PanelType)Enum.Parse(typeof(PanelType), parentNode.GetAttribute("PanelType"));
            // Only the content matching the type is loaded; its setter assigns the same PanelType
            // again, so the type stays as parsed.
            if (PanelType == PanelType.InnerHtml)
            {
                InnerHtml = parentNode.GetAttribute("InnerHtml");
            }
            if (PanelType == PanelType.ImagePath)
            {
                ImagePath = parentNode.GetAttribute("ImagePath");
            }
            if (PanelType == PanelType.Url)
            {
                Url = parentNode.GetAttribute("Url");
            }
            // bool.Parse accepts "True" or "False" in any letter case; an empty or other value
            // throws FormatException after the type and content have already been applied.
            Selected = bool.Parse(parentNode.GetAttribute("Selected"));
            // The title is read for every type, matching Serialize.
            ImageTitle = parentNode.GetAttribute("ImageTitle");
        }

        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context){}
        #endregion
    }

    /// <summary>
    /// Changer used to move between the panels of the show.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [ToolboxItem(false)]
    public class Changer : Control, INamingContainer, ISerializable
    {
        /// <summary>
        /// All state lives in ViewState-backed properties, so there is nothing to initialise.
        /// </summary>
        public Changer()
        {

        }

        #region External Changer Properties
        /// <summary>
        /// gets or sets the changer type
        /// </summary>
        [Category("Show Changer Appearance")]
        [DefaultValue("ChangerType.Arrow"), Description("changer type"), Bindable(true)]
        public ChangerType Type
        {
            get
            {
                // Defaults to Arrow. The view-state key here, like the other keys in this class,
                // differs from the property name, and values held under the old key are no longer
                // found if it is renamed.
                if (ViewState["ChangerType"] == null)
                    ViewState["ChangerType"] = ChangerType.Arrow;
                return (ChangerType)ViewState["ChangerType"];
            }
            set
            {
                ViewState["ChangerType"] = value;
            }
        }

        /// <summary>
        /// gets or sets the position of the arrows (when reported to the numbers)
        /// </summary>
        [Category("Show Changer Appearance")]
        [DefaultValue("ArrowType.Side1"), Description("position of the arrows reported to the numbers"), Bindable(true)]
        public ArrowType ArrowType
        {
            get
            {
                if (ViewState["ArrowType"] == null)
                    ViewState["ArrowType"] = ArrowType.Side1;
                return (ArrowType)ViewState["ArrowType"];
            }
            set
            {
                ViewState["ArrowType"] = value;
            }
        }

        /// <summary>
        /// gets or sets the postion of the panels changer
        /// </summary>
        [Category("Show Changer Appearance")]
        [DefaultValue("ChangerPosition.Bottom"), Description("position of the panels changer"), Bindable(true)]
        public ChangerPosition Position
        {
            get
            {
                if (ViewState["ChangerPosition"] == null)
                    ViewState["ChangerPosition"] = ChangerPosition.Bottom;
                return (ChangerPosition)ViewState["ChangerPosition"];
            }
            set
            {
                ViewState["ChangerPosition"] = value;
            }
        }

        /// <summary>
        /// gets or sets the vertical aligning of the changer content
        /// </summary>
        [Category("Show Changer Appearance")]
        [DefaultValue("ChangerVerticalAlign.Middle"), Description("vertical aligning of the changer content"), Bindable(true)]
        public ChangerVerticalAlign VerticalAlign
        {
            get
            {
                if (ViewState["VerticalAlign"] == null)
                    ViewState["VerticalAlign"] = ChangerVerticalAlign.Middle;
                return (ChangerVerticalAlign)ViewState["VerticalAlign"];
            }
            set
            {
                ViewState["VerticalAlign"] = value;
            }
        }

        /// <summary>
        /// gets or sets the horizontal aligning of the changer content
        /// </summary>
        [Category("Show Changer Appearance")]
        [DefaultValue("ChangerHorizontalAlign.Center"), Description("horizontal aligning of the changer content"), Bindable(true)]
        public ChangerHorizontalAlign HorizontalAlign
        {
            get
            {
                if (ViewState["HorizontalAlign"] == null)
                    ViewState["HorizontalAlign"] = ChangerHorizontalAlign.Center;
                return (ChangerHorizontalAlign)ViewState["HorizontalAlign"];
            }
            set
            {
                ViewState["HorizontalAlign"] = value;
            }
        }
        /// <summary>
        /// Gets or sets whether changer can be positioned at absolute position using css.
        /// </summary>
        [Category("Show appearance")]
        [Description("If true, changer can be positioned at absolute position using css.")]
        [DefaultValue(false)]
        [Bindable(true)]
        public bool AllowAbsolutePosition
        {
            get
            {
                if (ViewState["AllowAbsolutePosition"] == null)
                    ViewState["AllowAbsolutePosition"] = false;
                // Converts through text rather than casting, so either a stored bool or a stored
                // string such as "true" reads back; any other text throws FormatException.
                return bool.Parse(ViewState["AllowAbsolutePosition"].ToString());
            }
            set
            {
                ViewState["AllowAbsolutePosition"] = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of the show panels changer.
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(50), Description("width of the show panels changer")]
        [Bindable(true)]
        public int Width
        {
            get
            {
                // Defaults to 50 and is cast straight back to int, so only an int may be placed
                // under this key; Height follows the same pattern.
                if (ViewState["ChangerWidth"] == null)
                    ViewState["ChangerWidth"] = 50;
                return (int)ViewState["ChangerWidth"];
            }
            set
            {
                ViewState["ChangerWidth"] = value;
            }
        }

        /// <summary>
        /// gets or sets the height of the show panels changer
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(50), Description("height of the show panels changer")]
        [Bindable(true)]
        public int Height
        {
            get
            {
                if (ViewState["ChangerHeight"] == null)
                    ViewState["ChangerHeight"] = 50;
                return (int)ViewState["ChangerHeight"];
            }
            set
            {
                ViewState["ChangerHeight"] = value;
            }
        }

        /// <summary>
        /// gets or sets the title of the MoveLeft image
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(""), Description("Title of the MoveLeft image.")]
        [Bindable(true)]
        public string MoveLeftTitle
        {
            // The four title strings default to "" and are kept only in ViewState; Serialize and
            // Deserialize do not carry them.
            get
            {
                if (ViewState["MoveLeftTitle"] == null)
                    ViewState["MoveLeftTitle"] = "";
                return (string)ViewState["MoveLeftTitle"];
            }
            set
            {
                ViewState["MoveLeftTitle"] = value;
            }
        }

        /// <summary>
        /// gets or sets the title of the MoveRight image
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(""), Description("Title of the MoveRight image.")]
        [Bindable(true)]
        public string MoveRightTitle
        {
            get
            {
                if (ViewState["MoveRightTitle"] == null)
                    ViewState["MoveRightTitle"] = "";
                return (string)ViewState["MoveRightTitle"];
            }
            set
            {
                ViewState["MoveRightTitle"] = value;
            }
        }

        /// <summary>
        /// gets or sets the title of the Pause image
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(""), Description("Title of the Pause image.")]
        [Bindable(true)]
        public string PauseTitle
        {
            get
            {
                if (ViewState["PauseTitle"] == null)
                    ViewState["PauseTitle"] = "";
                return (string)ViewState["PauseTitle"];
            }
            set
            {
                ViewState["PauseTitle"] = value;
            }
        }

        /// <summary>
        /// gets or sets the title of the Start image
        /// </summary>
        [Category("Show appearance")]
        [DefaultValue(""), Description("Title of the Start image.")]
        [Bindable(true)]
        public string StartTitle
        {
            get
            {
                if (ViewState["StartTitle"] == null)
                    ViewState["StartTitle"] = "";
                return (string)ViewState["StartTitle"];
            }
            set
            {
                ViewState["StartTitle"] = value;
            }
        }
        #endregion
        #region Serialization / Deserialization
        protected Changer(SerializationInfo info, StreamingContext context) {}

        /// <summary>
        /// Writes seven attributes; unlike Panel.Serialize, enums go out by name, e.g. "Arrow" or
        /// "Bottom", and Width and Height as integer text such as "50".
        /// </summary>
        public void Serialize(ref XmlElement parentNode)
        {
            parentNode.SetAttribute("Type", Type.ToString());
            parentNode.SetAttribute("ArrowType", ArrowType.ToString());
            parentNode.SetAttribute("Position", Position.ToString());
            parentNode.SetAttribute("VerticalAlign", VerticalAlign.ToString());
            parentNode.SetAttribute("HorizontalAlign", HorizontalAlign.ToString());
            parentNode.SetAttribute("Width", Width.ToString());
            parentNode.SetAttribute("Height", Height.ToString());
        }

        /// <summary>
        /// Reads the seven attributes in the order Serialize writes them. A missing attribute comes
        /// back as "", which none of these parsers accept, and properties assigned before a failing
        /// parse keep their new values.
        /// </summary>
        public void Deserialize(XmlElement parentNode)
        {
            // Enum.Parse also takes numeric text, so "2" yields ChangerType.Both.
            Type = (ChangerType)Enum.Parse(typeof(ChangerType), parentNode.GetAttribute("Type"));
            ArrowType = (ArrowType)Enum.Parse(typeof(ArrowType), parentNode.GetAttribute("ArrowType"));
            Position = (ChangerPosition)Enum.Parse(typeof(ChangerPosition), parentNode.GetAttribute("Position"));
            VerticalAlign = (ChangerVerticalAlign)Enum.Parse(typeof(ChangerVerticalAlign), parentNode.GetAttribute("VerticalAlign"));
            HorizontalAlign = (ChangerHorizontalAlign)Enum.Parse(typeof(ChangerHorizontalAlign), parentNode.GetAttribute("HorizontalAlign"));
            // int.Parse rejects anything but an integer, e.g. "50px" throws FormatException.
            Width = int.Parse(parentNode.GetAttribute("Width"));
            Height = int.Parse(parentNode.GetAttribute("Height"));
        }

        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context) {}
        #endregion
    }

    /// <summary>
    /// Content shown when JavaScript is disabled.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [ToolboxItem(false)]
    public class NoJavaScript : Control
    {
        /// <summary>
        /// Renders the content
        /// </summary>
        /// <param name="writer">HtmlTextWriter</param>
        protected override void Render(HtmlTextWriter writer)
        {
            // Default text and children all go inside one noscript element, so a browser shows
            // them only when scripting is off.
            writer.Write("<noscript>");
            // The default message is written only when there are no child controls; with children,
            // only they appear.
            if (!HasControls())
            {
                writer.Write("JavaScript is disabled. <br />For customize this text use &lt;NoJavaScript&gt; element.");
            }
            // Renders child controls; with none, nothing is added after the default text.
            base.Render(writer);//show child controls
            writer.Write("</noscript>");

        }
    }
}
