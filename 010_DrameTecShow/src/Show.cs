/*
 * Renders a server control that shows its panels one at a time: inner HTML, an iframe for a URL,
 * or an image. Optional changer buttons and panel numbers can be shown, and timing and transition
 * settings are handed to a client-side script object through one constructor call. Settings live
 * in ViewState through property getters, most of which write their default on first read. The
 * changer is also round-tripped as an XML string through SaveViewState and LoadViewState.
 * OnPreRender turns StyleFolder into CSSPath and links it in the page header. Render then resolves
 * CSS class names, may collect image panels from a server folder, writes the script include and
 * constructor call, and builds the container table, using RenderPanelWithChanger and
 * RenderChangerPanel, which share the changerWidth, changerHeight and changerAlign fields.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using System.Xml;
using DrameTec;

namespace DrameTec.Show
{
	/// <summary>
	/// A naming container, so child controls get IDs scoped under it. With ParseChildren(true) and
	/// PersistChildren(false), inner markup such as Panels, Changer and NoJavaScript is parsed into
	/// properties rather than added to Controls. Most settings below are stored in ViewState, so
	/// values set in markup or code are kept across postbacks without separate fields.
	/// </summary>
	[ParseChildren(true)]
	[ToolboxData("<{0}:Show runat=\"server\">\n</{0}:Show>")]
	[DefaultProperty("Panels")]
	[PersistChildren(false)]
	[System.ComponentModel.Designer("DrameTec.Show.Design.ShowDesigner")]
	[ToolboxBitmap(typeof(Show), "Show.bmp")]
	public class Show : System.Web.UI.Control, INamingContainer, ISerializable
	{
		/// <summary>
		/// Path to the folder with the show style
		/// </summary>
		[
		DefaultValue(""),
		Bindable(true),
		Category("Show appearance"),
		Description("Path to folder with show style.")
		]
		public string StyleFolder
		{
			// Returns the stored folder, or an empty string when unset. A non-empty value makes
			// OnPreRender build CSSPath from it, and makes Render swap every custom CSSShow class
			// for the built-in class names.
			get
			{
				String css_path = (String)ViewState["StyleFolder"];
				if (css_path != null)
					return css_path;
				else
					return "";
			}
			set { ViewState["StyleFolder"] = value; }
		}

		/// <summary>
		/// Full CSS path
		/// </summary>
		[
		DefaultValue(""),
		Bindable(true),
		Category("Show appearance"),
		Description("Full path to CSS file.")
		]
		public string CSSPath
		{
			// Empty when unset. Render treats an empty CSSPath as the signal to write an embedded
			// style block. Any other value is emitted as a stylesheet link, either into the page
			// header by OnPreRender or inline by Render when the page has no header.
			get
			{
				String css_path = (String)ViewState["CSSPath"];
				if (css_path != null)
					return css_path;
				else
					return string.Empty;
			}
			set { ViewState["CSSPath"] = value; }
		}


		/// <summary>
		/// This field and the other underscore CSS fields below hold the class names resolved at
		/// the start of Render. Each is first copied from its property, then overwritten with a
		/// built-in name when StyleFolder is set or CSSPath is empty. The render helpers read these
		/// fields, so their values only mean something while Render runs.
		/// </summary>
		private string _cssShowPanelsHolder = string.Empty;
		/// <summary>
		/// Primary Css of the panels holder
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels holder.")]
		public string CSSShowPanelsHolder
		{
			// Like each CSS class property here, this reads ViewState and turns a missing entry
			// into an empty string, so callers never get null. Render only honours the value when
			// StyleFolder is empty and CSSPath is set. Otherwise the built-in name replaces it.
			get
			{
				string strName = (string)ViewState["CSSShowPanelsHolder"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowPanelsHolder"] = value;
			}
		}


		private string _cssShowPanel = string.Empty;
		/// <summary>
		/// Primary Css of the panel
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panel.")]
		public string CSSShowPanel
		{
			// Applied to every panel div written by RenderPanels, whatever the panel's type, so it
			// styles HTML, URL and image panels alike.
			get
			{
				string strName = (string)ViewState["CSSShowPanel"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowPanel"] = value;
			}
		}

		private string _cssShowChanger = string.Empty;
		/// <summary>
		/// Css of the panels changer
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer.")]
		public string CSSShowChanger
		{
			// Put on the outer div that RenderChangerPanel writes around the buttons and numbers.
			// That div exists only when ManualChanger is true.
			get
			{
				string strName = (string)ViewState["CSSShowChanger"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChanger"] = value;
			}
		}

		private string _cssShowChangerPlay = string.Empty;
		/// <summary>
		/// Css of the panels changer play button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer play button.")]
		public string CSSShowChangerPlay
		{
			// The play image is written hidden with this class. Its onmouseover and onmouseout
			// handlers switch between this class and CSSShowChangerPlayOver by assigning className
			// directly.
			get
			{
				string strName = (string)ViewState["CSSShowChangerPlay"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerPlay"] = value;
			}
		}

		private string _cssShowChangerPlayOver = string.Empty;
		/// <summary>
		/// Css of the panels changer play button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer play button when mouse is over.")]
		public string CSSShowChangerPlayOver
		{
			// Besides the hover swap, the resolved value is also put on one of the hidden images
			// written near the end of Render.
			get
			{
				string strName = (string)ViewState["CSSShowChangerPlayOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerPlayOver"] = value;
			}
		}

		private string _cssShowChangerPause = string.Empty;
		/// <summary>
		/// Css of the panels changer pause button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer pause button.")]
		public string CSSShowChangerPause
		{
			// The pause image is the visible half of the pause/play pair. Like the play image, it
			// is written only when ShowType is Show.
			get
			{
				string strName = (string)ViewState["CSSShowChangerPause"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerPause"] = value;
			}
		}

		private string _cssShowChangerPauseOver = string.Empty;
		/// <summary>
		/// Css of the panels changer pause button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer pause button when mouse is over.")]
		public string CSSShowChangerPauseOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerPauseOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerPauseOver"] = value;
			}
		}

		private string _cssShowChangerLeft = string.Empty;
		/// <summary>
		/// Css of the panels changer left simple arrow button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer left.")]
		public string CSSShowChangerLeft
		{
			// Class of the backward arrow when the changer sits above or below the panels. A
			// changer on the left or right uses CSSShowChangerTop for the same MoveBackward button
			// instead.
			get
			{
				string strName = (string)ViewState["CSSShowChangerLeft"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerLeft"] = value;
			}
		}

		private string _cssShowChangerLeftOver = string.Empty;
		/// <summary>
		/// Css of the panels changer left simple arrow button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer left when mouse is over.")]
		public string CSSShowChangerLeftOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerLeftOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerLeftOver"] = value;
			}
		}

		private string _cssShowChangerRight = string.Empty;
		/// <summary>
		/// Css of the panels changer right simple arrow button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer right.")]
		public string CSSShowChangerRight
		{
			// Class of the forward arrow in a horizontal changer. A vertical changer uses
			// CSSShowChangerBottom for the MoveForward button.
			get
			{
				string strName = (string)ViewState["CSSShowChangerRight"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerRight"] = value;
			}
		}

		private string _cssShowChangerRightOver = string.Empty;
		/// <summary>
		/// Css of the panels changer right simple arrow button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer right when mouse is over.")]
		public string CSSShowChangerRightOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerRightOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerRightOver"] = value;
			}
		}

		private string _cssShowChangerTop = string.Empty;
		/// <summary>
		/// Css of the panels changer top simple arrow button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer top.")]
		public string CSSShowChangerTop
		{
			// Class of the backward arrow in a changer placed left or right. That image also gets
			// display:block in every vertical layout except the BothSides one, so the forward
			// arrow lands below it.
			get
			{
				string strName = (string)ViewState["CSSShowChangerTop"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerTop"] = value;
			}
		}

		private string _cssShowChangerTopOver = string.Empty;
		/// <summary>
		/// Css of the panels changer top simple arrow button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer top when mouse is over.")]
		public string CSSShowChangerTopOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerTopOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerTopOver"] = value;
			}
		}

		private string _cssShowChangerBottom = string.Empty;
		/// <summary>
		/// Css of the panels changer bottom simple arrow button
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer bottom.")]
		public string CSSShowChangerBottom
		{
			// Class of the forward arrow in a changer placed left or right, always written after
			// the backward arrow.
			get
			{
				string strName = (string)ViewState["CSSShowChangerBottom"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerBottom"] = value;
			}
		}

		private string _cssShowChangerBottomOver = string.Empty;
		/// <summary>
		/// Css of the panels changer bottom simple arrow button on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer bottom when mouse is over.")]
		public string CSSShowChangerBottomOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerBottomOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerBottomOver"] = value;
			}
		}

		private string _cssShowChangerNumber = string.Empty;
		/// <summary>
		/// Css of the panels changer number
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer number.")]
		public string CSSShowChangerNumber
		{
			// Number cells are written without a class attribute. This name, together with the
			// Over and Selected variants, reaches the client only inside the cssClassInfo object
			// built in Render, apart from the hidden hover image.
			get
			{
				string strName = (string)ViewState["CSSShowChangerNumber"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerNumber"] = value;
			}
		}

		private string _cssShowChangerNumberOver = string.Empty;
		/// <summary>
		/// Css of the panels changer number on mouse over
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer number over.")]
		public string CSSShowChangerNumberOver
		{
			get
			{
				string strName = (string)ViewState["CSSShowChangerNumberOver"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerNumberOver"] = value;
			}
		}

		private string _cssShowChangerNumberSelected = string.Empty;
		/// <summary>
		/// Css of the panels changer number selected
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(""),
		Description("CSS class name for panels changer number when is selected.")]
		public string CSSShowChangerNumberSelected
		{
			get
			{
				// Only passed to the client through cssClassInfo. The server never marks a number
				// as selected in the markup it writes.
				string strName = (string)ViewState["CSSShowChangerNumberSelected"];
				if (strName != null)
				{
					return strName;
				}
				return string.Empty;
			}
			set
			{
				ViewState["CSSShowChangerNumberSelected"] = value;
			}
		}

		/// <summary>
		/// Type of the show
		/// Default value is Show
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("ShowType.Show"),
		Description("show type")
		]
		public ShowType ShowType
		{
			// When unset, the getter assigns ShowType.Show through the setter before reading, so
			// the default is stored in ViewState and the cast below never meets null. The later
			// value-type getters follow the same pattern. Only ShowType.Show adds the pause and
			// play images to the changer.
			get
			{
				if (ViewState["ShowType"] == null)
				{
					this.ShowType = ShowType.Show;
				}
				return (ShowType)ViewState["ShowType"];
			}
			set { ViewState["ShowType"] = value; }
		}

		/// <summary>
		/// Amount of time between each panel
		/// Default value is 2000 (2 seconds)
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("2000"),
		Description("Amount of time between each panel(1000 = 1 second)")
		]
		public int TimeBetweenPanels
		{
			// Milliseconds, with 2000 stored on first read. It is written as a bare number into
			// the client constructor call, so any int, including zero or a negative value, reaches
			// the script unchanged.
			get
			{
				if (ViewState["TimeBetweenPanels"] == null)
				{
					this.TimeBetweenPanels = 2000;
				}
				return (int)ViewState["TimeBetweenPanels"];
			}
			set { ViewState["TimeBetweenPanels"] = value; }
		}

		/// <summary>
		/// Amount of time on first panel load
		/// If not specified, value of TimeBetweenPanels will be taken
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("-1"),
		Description("Amount of time on first panel load (1000 = 1 second)")
		]
		public int StartTimeDelay
		{
			// When unset, it takes whatever TimeBetweenPanels returns at that moment and stores
			// it. Example: a first read while TimeBetweenPanels is 3000 stores 3000, and a later
			// change of TimeBetweenPanels to 5000 leaves this at 3000. The DefaultValue attribute
			// of -1 is never produced by this getter.
			get
			{
				if (ViewState["StartTimeDelay"] == null)
				{
					this.StartTimeDelay = TimeBetweenPanels;
				}
				return (int)ViewState["StartTimeDelay"];
			}
			set { ViewState["StartTimeDelay"] = value; }
		}

		/// <summary>
		/// Panels transition type
		/// Default value is None
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("TransitionType.None"),
		Description("panels transitionn type")
		]
		public TransitionType TransitionType
		{
			// Sent to the client as the enum member name in quotes. Renaming a member changes the
			// string the client script receives.
			get
			{
				if (ViewState["TransitionType"] == null)
				{
					this.TransitionType = TransitionType.None;
				}
				return (TransitionType)ViewState["TransitionType"];
			}
			set { ViewState["TransitionType"] = value; }
		}

		/// <summary>
		/// Scroll direction for the scroll transition type
		/// Default value is left.
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("ScrollDirection.Left"),
		Description("set scroll direction for the scroll transition type")
		]
		public ScrollDirection ScrollDirection
		{
			// Also sent by member name in quotes. It is passed whatever TransitionType is chosen.
			get
			{
				if (ViewState["ScrollDirection"] == null)
				{
					this.ScrollDirection = ScrollDirection.Left;
				}
				return (ScrollDirection)ViewState["ScrollDirection"];
			}
			set { ViewState["ScrollDirection"] = value; }
		}

		/// <summary>
		/// Allow scrolling only in the first defined direction
		/// Default value is false
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(false),
		Description("allow scrolling only in the first defined direction")
		]
		public bool FixedScrolling
		{
			// Booleans go to the script as the literals true or false, written by a conditional.
			// This is needed because bool.ToString gives True and False, which JavaScript would
			// read as undefined names.
			get
			{
				if (ViewState["FixedScrolling"] == null)
				{
					FixedScrolling = false;
				}
				return (bool)ViewState["FixedScrolling"];
			}
			set { ViewState["FixedScrolling"] = value; }
		}

		/// <summary>
		/// If true, stop scrolling when mouse is over the Show
		/// Default value is false
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(false),
		Description("if true, stop scrolling when mouse is over the Show (available when ShowType = Show)")
		]
		public bool StopScrolling
		{
			// Stored false on first read and sent to the client as a literal. The server itself
			// never checks it against ShowType.
			get
			{
				if (ViewState["StopScrolling"] == null)
				{
					StopScrolling = false;
				}
				return (bool)ViewState["StopScrolling"];
			}
			set { ViewState["StopScrolling"] = value; }
		}

		/// <summary>
		/// If true, stop fading when mouse is over the Show
		/// Default value is false
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(false),
		Description("if true, stop fading when mouse is over the Show")
		]
		public bool StopFading
		{
			get
			{
				if (ViewState["StopFading"] == null)
				{
					StopFading = false;
				}
				return (bool)ViewState["StopFading"];
			}
			set { ViewState["StopFading"] = value; }
		}

		/// <summary>
		/// If true, begin by fadeing into the first panel
		/// Default value is false
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(false),
		Description("if true, begin by fading into the first panel (available when TransitionType = Fading)")
		]
		public bool FadeFirstPanel
		{
			// Defaults to false like the other flags. It is only forwarded to the client, and the
			// server writes no different markup for it.
			get
			{
				if (ViewState["FadeFirstPanel"] == null)
				{
					FadeFirstPanel = false;
				}
				return (bool)ViewState["FadeFirstPanel"];
			}
			set { ViewState["FadeFirstPanel"] = value; }
		}



		/// <summary>
		/// Scrolling speed
		/// Default value is 100
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(100),
		Description("speed of scrolling(lower value = slower)")
		]
		public int ScrollingSpeed
		{
			// Default 100, stored on first read. The server applies no range check, so the client
			// receives exactly the stored number.
			get
			{
				if (ViewState["ScrollingSpeed"] == null)
				{
					this.ScrollingSpeed = 100;
				}
				return (int)ViewState["ScrollingSpeed"];
			}
			set { ViewState["ScrollingSpeed"] = value; }
		}




		/// <summary>
		/// Scrolling step
		/// Default value is 5
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(5),
		Description("step of scrolling(lower value = slower)")
		]
		public int ScrollingStep
		{
			// Default 5, forwarded unchanged next to ScrollingSpeed in the constructor arguments.
			get
			{
				if (ViewState["ScrollingStep"] == null)
				{
					this.ScrollingStep = 5;
				}
				return (int)ViewState["ScrollingStep"];
			}
			set { ViewState["ScrollingStep"] = value; }
		}


		/// <summary>
		/// Fading speed
		/// Default value is 1000
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(1000),
		Description("speed of fading(lower value = slower)")
		]
		public int FadingSpeed
		{
			// Default 1000, forwarded unchanged, followed by FadingStep in the argument list.
			get
			{
				if (ViewState["FadingSpeed"] == null)
				{
					this.FadingSpeed = 1000;
				}
				return (int)ViewState["FadingSpeed"];
			}
			set { ViewState["FadingSpeed"] = value; }
		}

		/// <summary>
		/// Fading step
		/// Default value is 3
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(3),
		Description("step of fading(lower value = slower)")
		]
		public int FadingStep
		{
			// Default 3. Like the other speed and step values it is not validated here.
			get
			{
				if (ViewState["FadingStep"] == null)
				{
					this.FadingStep = 3;
				}
				return (int)ViewState["FadingStep"];
			}
			set { ViewState["FadingStep"] = value; }
		}

		/// <summary>
		/// In case of using UrlPanel, if set to true url source will be refreshed every time is visible
		/// Default value is true
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(true),
		Description("If true, in case of URL panel is used, every time is visible it will be refreshed.")
		]
		public bool RefreshOnLoad
		{
			// Defaults to true. It reads back through ToString and Boolean.Parse rather than a
			// cast. For a stored bool this gives the same result, since "True" parses to true.
			get
			{
				if (ViewState["RefreshOnLoad"] == null)
				{
					this.RefreshOnLoad = true;
				}
				return Boolean.Parse(ViewState["RefreshOnLoad"].ToString());
			}
			set { ViewState["RefreshOnLoad"] = value; }
		}

		/// <summary>
		/// The name of the client event for the panel change start.
		/// </summary>
		[Bindable(true),
		Category("Show settings"),
		DefaultValue("ob_show_OnPanelChangeStart"),
		Description("The name of the client event for the panel change start.")
		]
		public string OnPanelChangeStartEvent
		{
			// Falls back to a fixed handler name when unset. The name is placed inside single
			// quotes in the actionEvents object, so the client receives a string rather than a
			// function reference.
			get
			{
				String onrowclick = (String)ViewState["OnPanelChangeStartEvent"];
				if (onrowclick != null)
					return onrowclick;
				else
					return "ob_show_OnPanelChangeStart";
			}
			set { ViewState["OnPanelChangeStartEvent"] = value; }
		}

		/// <summary>
		/// The name of the client event for the panel change end.
		/// </summary>
		[Bindable(true),
		Category("Show settings"),
		DefaultValue("ob_show_OnPanelChangeEnd"),
		Description("The name of the client event for the panel change end.")
		]
		public string OnPanelChangeEndEvent
		{
			// Same pattern as the start event, with its own fixed fallback name. It is sent as the
			// second entry of actionEvents.
			get
			{
				String onrowclick = (String)ViewState["OnPanelChangeEndEvent"];
				if (onrowclick != null)
					return onrowclick;
				else
					return "ob_show_OnPanelChangeEnd";
			}
			set { ViewState["OnPanelChangeEndEvent"] = value; }
		}

		/// <summary>
		/// Path to the images to be used in the show
		/// All imaages from the specified folder that match the ImagesShowPattern will be used.
		/// Default value is empty string
		/// </summary>
		[Bindable(true),
		Category("Show settings"),
		DefaultValue(""),
		Description("Path to folder with images to be used in show.")
		]
		public string ImagesShowPath
		{
			// When non-empty, Render lists the mapped folder and appends an image panel for each
			// matching file. Render also rewrites this property, adding a trailing slash and
			// expanding a leading ~, so the stored value changes after the first render.
			get
			{
				String css_path = (String)ViewState["ImagesShowPath"];
				if (css_path != null)
					return css_path;
				else
					return "";
			}
			set { ViewState["ImagesShowPath"] = value; }
		}

		/// <summary>
		/// If true, the images will fit the available show size.
		/// Default value is false
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue(false),
		Description("If true, the images will fit the available show size.")
		]
		public bool ImagesFitAvailableSize
		{
			// Defaults to false and only travels to the client. The server writes image panels the
			// same way either way.
			get
			{
				if (ViewState["ImagesFitAvailableSize"] == null)
				{
					ImagesFitAvailableSize = false;
				}
				return (bool)ViewState["ImagesFitAvailableSize"];
			}
			set { ViewState["ImagesFitAvailableSize"] = value; }
		}



		/// <summary>
		/// The pattern of the images to be used in the show
		/// All imaages from the specified folder that match the specified Regular Exppression will be used.
		/// The default value is .* to match any string
		///  The value has to be a Regex Pattern:  http://www.codeproject.com/dotnet/regextutorial.asp#intro
		/// </summary>
		[Bindable(true),
		Category("Show settings"),
		DefaultValue(".*"),
		Description("The pattern for the images to be used in show. The default is .* to match any string.")
		]
		public string ImagesShowPattern
		{
			// Used in Render as a case-insensitive Regex on file names. IsMatch is not anchored,
			// so the pattern may match anywhere in a name: "thumb" accepts both thumb1.jpg and
			// mythumb.png. The default .* accepts every name, leaving only the extension check.
			get
			{
				String css_path = (String)ViewState["ImagesShowPattern"];
				if (css_path != null)
					return css_path;
				else
					return ".*";
			}
			set { ViewState["ImagesShowPattern"] = value; }
		}

		/// <summary>
		/// Width of the Show
		/// Default value is 400px
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("400px"),
		Description("width of the show container")
		]
		public string Width
		{
			// An unset width goes through the setter, which stores 400px before it is returned.
			get
			{
				if (ViewState["Width"] == null)
				{
					this.Width = "400px";
				}
				return (string)ViewState["Width"];
			}
			set
			{
				// Normalises the value with unanchored regex checks. "250px" and "50%" are stored
				// as given, "250" has no unit and becomes "250px", and a value without any digit,
				// such as "auto", falls back to 400px. A null value throws from Regex.IsMatch.
				System.Text.RegularExpressions.Regex pxRegex = new System.Text.RegularExpressions.Regex("(\\d)+px");
				System.Text.RegularExpressions.Regex percentageRegex = new System.Text.RegularExpressions.Regex("(\\d)+%");

				if (pxRegex.IsMatch(value) || percentageRegex.IsMatch(value))
				{
					ViewState["Width"] = value;
				}
				else if (new System.Text.RegularExpressions.Regex("(\\d)+").IsMatch(value))
				{
					ViewState["Width"] = value + "px";
				}
				else
					ViewState["Width"] = "400px"; //set to default value

			}
		}

		/// <summary>
		/// Height of the Show
		/// Default value is 300px
		/// </summary>
		[Bindable(true),
		Category("Show appearance"),
		DefaultValue("300px"),
		Description("height of the show container")
		]
		public string Height
		{
			// An unset height is stored as 300px through the setter before being returned.
			get
			{
				if (ViewState["Height"] == null)
				{
					this.Height = "300px";
				}
				return (string)ViewState["Height"];
			}
			set
			{
				// Same rules as Width with 300px as the fallback. Example: "180" becomes "180px"
				// and "full" becomes "300px".
				System.Text.RegularExpressions.Regex pxRegex = new System.Text.RegularExpressions.Regex("(\\d)+px");
				System.Text.RegularExpressions.Regex percentageRegex = new System.Text.RegularExpressions.Regex("(\\d)+%");
				if (pxRegex.IsMatch(value) || percentageRegex.IsMatch(value))
				{
					ViewState["Height"] = value;
				}
				else if (new System.Text.RegularExpressions.Regex("(\\d)+").IsMatch(value))
				{
					ViewState["Height"] = value + "px";
				}
				else
					ViewState["Height"] = "300px"; //set to default value
			}
		}


		/// <summary>
		/// The panels collection
		/// </summary>
		[
		Editor(typeof(PanelCollectionEditor), typeof(UITypeEditor)),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		NotifyParentProperty(true),
		Category("Data"),
		Description("The panels collection")
		]
		public PanelBaseCollection Panels
		{
			// Created on first access and kept in ViewState, so panels from markup and panels
			// added by code are saved with the other settings. There is no setter, so the
			// collection is changed through the methods below or directly.
			get
			{
				if (ViewState["Panels"] == null)
				{
					ViewState["Panels"] = new PanelBaseCollection();
				}
				return (PanelBaseCollection)ViewState["Panels"];
			}
		}


		/// <summary>
		/// The panels changer
		/// </summary>
		[PersistenceMode(PersistenceMode.InnerProperty),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Category("Behavior"),
		Description("The panels changer")]
		public Changer Changer
		{
			// Created on first access in ViewState like Panels. The changer is also written as XML
			// under a separate key by serializeChanger, and that copy replaces this entry on load
			// through deserializeChanger.
			get
			{
				if (ViewState["Changer"] == null)
				{
					ViewState["Changer"] = new Changer();
				}
				return (Changer)ViewState["Changer"];
			}
			set { ViewState["Changer"] = value; }
		}



		/// <summary>
		/// Content shown when JavaScript is disabled
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		Category("Behavior"),
		Description("Content shown when JavaScript is disabled")]
		public NoJavaScript NoJavaScript
		{
			// Created on demand and kept in ViewState. Render writes it last, after the container
			// and the hidden images.
			get
			{
				if (ViewState["NoJavaScript"] == null)
				{
					ViewState["NoJavaScript"] = new NoJavaScript();
				}
				return (NoJavaScript)ViewState["NoJavaScript"];
			}
			set { ViewState["NoJavaScript"] = value; }
		}




		/// <summary>
		/// If true, a manual changer is rendered
		/// </summary>
		[Bindable(true),
		DefaultValue(false),
		Category("Show appearance"),
		Description("if true, manual changer exists")
		]
		public bool ManualChanger
		{
			// When false, Render writes only the panels row, and the Changer's size, type and
			// alignment do not affect the markup. Changer.Position is still sent to the client
			// script in every case.
			get
			{
				if (ViewState["ManualChanger"] == null)
				{
					this.ManualChanger = false;
				}
				return (bool)ViewState["ManualChanger"];
			}
			set { ViewState["ManualChanger"] = value; }
		}



		/// <summary>
		/// Return the version of the component
		/// </summary>
		public string ComponentVersion
		{
			// The same value is written into the HTML comments that open and close the rendered
			// output.
			get
			{
				return Constants.myVersion;
			}
		}

		#region Methods

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
		}

		/// <summary>
		/// Serializes the changer to the ViewState
		/// </summary>
		private void serializeChanger()
		{
			// Builds a document whose root is a Changer element holding one child named after ID,
			// or Changer when ID is null. Changer.Serialize fills that child, and the whole
			// document is stored as text under Show_Changer.
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("Changer");

			// The element name comes from ID when one is set, so this relies on ID being a valid XML name.
			XmlElement elem = doc.CreateElement(this.ID ?? "Changer");

			// Serialize takes the element by ref, so it may replace it. The element appended next
			// is whatever the variable holds after the call.
			Changer.Serialize(ref elem);

			root.AppendChild(elem);

			doc.AppendChild(root);

			// Stored as a string so it travels inside the saved view state. deserializeChanger
			// reads this key back after the next postback.
			ViewState["Show_Changer"] = doc.OuterXml;
		}

		/// <summary>
		/// Deserializes the changer from the view state
		/// </summary>
		private void deserializeChanger()
		{
			// On a first request, or when no changer XML was saved, nothing is restored and the
			// current Changer stays.
			if (ViewState["Show_Changer"] == null)
				return;

			XmlDocument doc = new XmlDocument();
			// A null resolver stops LoadXml from fetching external DTDs or entities referenced by
			// the stored XML.
			doc.XmlResolver = null;
			XmlNodeList list;
			Changer changer = new Changer();

			doc.LoadXml((string)ViewState["Show_Changer"]);

			// Only the first child of the root is read, matching the single element
			// serializeChanger writes. A root without children leaves Changer untouched.
			if (doc.DocumentElement.HasChildNodes)
			{
				list = doc.DocumentElement.ChildNodes;

				changer.Deserialize((XmlElement)list[0]);

				// Replaces the ViewState entry with the freshly built changer, so later reads of
				// Changer return it.
				this.Changer = changer;
			}

		}

		/// <summary>
		/// Restores the view state and the changer
		/// </summary>
		protected override void LoadViewState(object savedState)
		{
			// base.LoadViewState must run first. The Show_Changer string that deserializeChanger
			// reads exists in ViewState only after the saved state has been restored.
			base.LoadViewState(savedState);
			deserializeChanger();
		}

		/// <summary>
		/// Stores the changer and saves the view state
		/// </summary>
		protected override object SaveViewState()
		{
			// The changer XML is put into ViewState before base.SaveViewState captures the state.
			// In the reverse order this request's saved state would lack the current changer.
			serializeChanger();
			return base.SaveViewState();
		}

		/// <summary>
		/// Builds an image panel with an explicit title, size strings and selection, then appends
		/// it. It returns whatever Panels.Add gives for the new item. Width and height are written
		/// out unchanged as the imagewidth and imageheight attributes in RenderPanels.
		/// </summary>
		public int AddImagePanel(string imagePath, string imageTitle, string imageWidth, string imageHeight, bool selected)
		{
			Panel imagePanel = new Panel(imagePath, imageTitle, selected, PanelType.ImagePath);
			imagePanel.ImageWidth = imageWidth;
			imagePanel.ImageHeight = imageHeight;
			return Panels.Add(imagePanel);
		}


		/// <summary>
		/// Path-only form. The panel's title, size and selection keep whatever the Panel
		/// constructor assigns.
		/// </summary>
		public int AddImagePanel(string imagePath)
		{
			Panel imagePanel = new Panel(imagePath, PanelType.ImagePath);
			return Panels.Add(imagePanel);
		}

		/// <summary>
		/// Inserts at index and shifts later panels. Rendered ids and changer numbers are
		/// positional, so every panel after index gets a new id and number.
		/// </summary>
		public void AddImagePanelAt(int index, string imagePath, string imageTitle, string imageWidth, string imageHeight, bool selected)
		{
			Panel imagePanel = new Panel(imagePath, imageTitle, selected, PanelType.ImagePath);
			imagePanel.ImageWidth = imageWidth;
			imagePanel.ImageHeight = imageHeight;
			Panels.Insert(index, imagePanel);
		}

		/// <summary>
		/// Path-only insert. Same index rules as the fuller overload.
		/// </summary>
		public void AddImagePanelAt(int index, string imagePath)
		{
			Panel imagePanel = new Panel(imagePath, PanelType.ImagePath);
			Panels.Insert(index, imagePanel);
		}

		/// <summary>
		/// A URL panel is rendered as an iframe whose src is this value, written as given.
		/// </summary>
		public int AddUrlPanel(string Url, bool selected)
		{
			Panel urlPanel = new Panel(Url, selected, PanelType.Url);
			return Panels.Add(urlPanel);
		}

		public int AddUrlPanel(string Url)
		{
			Panel urlPanel = new Panel(Url, PanelType.Url);
			return Panels.Add(urlPanel);
		}

		/// <summary>
		/// Inserts a URL panel at index and shifts later panels, which changes their rendered ids.
		/// </summary>
		public void AddUrlPanelAt(int index, string Url, bool selected)
		{
			Panel urlPanel = new Panel(Url, selected, PanelType.Url);
			Panels.Insert(index, urlPanel);
		}

		public void AddUrlPanelAt(int index, string Url)
		{
			Panel urlPanel = new Panel(Url, PanelType.Url);
			Panels.Insert(index, urlPanel);
		}

		/// <summary>
		/// An InnerHtml panel is written by the panel's own RenderControl inside an absolutely
		/// positioned div.
		/// </summary>
		public int AddHtmlPanel(string InnerHtml, bool selected)
		{
			Panel htmlPanel = new Panel(InnerHtml, selected, PanelType.InnerHtml);
			return Panels.Add(htmlPanel);
		}

		public int AddHtmlPanel(string InnerHtml)
		{
			Panel htmlPanel = new Panel(InnerHtml, PanelType.InnerHtml);
			return Panels.Add(htmlPanel);
		}

		public void AddHtmlPanelAt(int index, string InnerHtml, bool selected)
		{
			Panel htmlPanel = new Panel(InnerHtml, selected, PanelType.InnerHtml);
			Panels.Insert(index, htmlPanel);
		}

		public void AddHtmlPanelAt(int index, string InnerHtml)
		{
			Panel htmlPanel = new Panel(InnerHtml, PanelType.InnerHtml);
			Panels.Insert(index, htmlPanel);
		}

		/// <summary>
		/// Accepts a panel of any type. Its PanelType picks the branch of RenderPanels that writes
		/// it, and a type none of the branches handles produces no markup.
		/// </summary>
		public int AddPanel(Panel panel)
		{
			return Panels.Add(panel);
		}

		public void AddPanelAt(int index, Panel panel)
		{
			Panels.Insert(index, panel);
		}

		/// <summary>
		/// Removal shifts later panels down, so their ids and numbers in the next render move down
		/// by one.
		/// </summary>
		public void RemovePanel(Panel panel)
		{
			Panels.Remove(panel);
		}

		/// <summary>
		/// Index-based removal with the same shifting effect on later panels.
		/// </summary>
		public void RemovePanelAt(int index)
		{
			Panels.RemoveAt(index);
		}

		private int InternalAddPanel(Panel panel)
		{
			return Panels.Add(panel);
		}

		/// <summary>
		/// Index of the selected panel
		/// </summary>
		public int SelectedPanel
		{
			// An explicitly stored value wins. Otherwise the getter returns the zero-based index
			// of the first panel marked Selected, or 0 when none is marked or the collection is
			// empty. Example: panels with Selected false, true, true give 1.
			get
			{
				if (ViewState["SelectedPanel"] != null)
				{
					return (int)ViewState["SelectedPanel"];
				}
				//loop the panels and search for the selected one
				int inc = 0;
				if (Panels != null && Panels.Count > 0)
				{
					foreach (Panel p in Panels)
					{
						if (p.Selected)
							return inc;
						inc++;
					}
				}
				return 0;
			}
			set { ViewState["SelectedPanel"] = value - 1; }
		}


		/// <summary>
		/// Builds size characters, each from Convert.ToInt32(26 * NextDouble() + 65), and
		/// lower-cases the result. A new Random is created on each call. Render uses eight of these
		/// as the id of its notice element.
		/// </summary>
		private string RandomString(int size)
		{
			StringBuilder builder = new StringBuilder();
			Random random = new Random();
			char ch;
			for (int i = 0; i < size; i++)
			{
				ch = Convert.ToChar(Convert.ToInt32(26 * random.NextDouble() + 65));
				builder.Append(ch);
			}
			return builder.ToString().ToLower();
		}
		#endregion


		// system properties
		public override string ClientID
		{
			// Computed once and cached in _ClientID: the plain ID when one is set, otherwise Show_
			// plus the framework's ClientID. The ID is used without a container prefix and also
			// names the script variable, so it has to be unique on the page and a valid JavaScript
			// identifier. Changing ID after the first read has no effect.
			get
			{
				if (_ClientID == string.Empty)
				{
					if (this.ID == null)
					{
						_ClientID = "Show_" + base.ClientID;
					}
					else
					{
						_ClientID = this.ID;
					}
				}
				return _ClientID;
			}
		}

		/// <summary>
		/// Cache for ClientID. An empty string means it has not been computed yet.
		/// </summary>
		private string _ClientID = string.Empty;
		public override string UniqueID
		{
			get
			{
				return base.UniqueID;
			}
		}

		/// <summary>
		/// Expands a leading ~ to the application path and collapses double slashes. Example:
		/// "~/pics/" gives "/app/pics/" under /app, and "//pics/" becomes "/pics/" under the root
		/// application. Any other URL is returned unchanged.
		/// </summary>
		private string FixupUrl(string Url)
		{
			if (Url.StartsWith("~"))
			{
				return (Page.Request.ApplicationPath + Url.Substring(1)).Replace("//", "/");
			}
			return Url;
		}



		#region Events
		protected override void OnInit(System.EventArgs e)
		{
			base.OnInit(e);
		}

		protected override void OnPreRender(System.EventArgs e)
		{
			// A StyleFolder overrides any CSSPath. The path becomes StyleFolder plus style.css,
			// with backslashes from Path.Combine turned into slashes, then resolved against the
			// control. Example: "~/styles/blue" gives "~/styles/blue/style.css" and, under an
			// application at /app, "/app/styles/blue/style.css".
			if (!string.IsNullOrEmpty(this.StyleFolder))
			{
				this.CSSPath = System.IO.Path.Combine(this.StyleFolder, "style.css");
				CSSPath = CSSPath.Replace("\\", "/");
				CSSPath = this.ResolveUrl(CSSPath);
			}

			//attach the "link" control to the page header if a CSS path is set
			if (CSSPath != string.Empty)
			{
				// The link is added as a literal to the page header here because the header is
				// rendered before this control's body markup. When the page has no header, Render
				// writes the same link inline instead.
				string strLink = "<link rel=\"stylesheet\" href=\"" + CSSPath + "\" media=\"screen\" type=\"text/css\"></link>";

				if (Page.Header != null)
				{
					System.Web.UI.WebControls.Literal l = new System.Web.UI.WebControls.Literal();
					l.Text = strLink;
					Page.Header.Controls.Add(l);
				}
			}

			base.OnPreRender(e);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// Render writes everything in a fixed order: optional folder scan, script include, CSS
			// resolution, the client constructor call, the container table with panels and
			// changer, an optional notice, hidden hover images, and the NoJavaScript content.
			bool expired = false;
			string RandomIdentifier = "";

			// True once the current time reaches the date held in Constants. It has an effect only
			// together with Constants.isTrial further down.
			if (DateTime.Compare(DateTime.Now, Constants.expirationDate) >= 0)
			{
				expired = true;
			}

			// A random id for the notice element, so that element does not depend on ClientID.
			RandomIdentifier = RandomString(8);

			//chech if the show will use automatic images
			if (this.ImagesShowPath != string.Empty)
			{

				// Adds a trailing slash so file names can be appended directly, then expands a
				// leading ~. Both assignments go through the property and so change the
				// ImagesShowPath stored in ViewState.
				if (!this.ImagesShowPath.EndsWith("/"))
					this.ImagesShowPath += "/";

				this.ImagesShowPath = FixupUrl(ImagesShowPath);
				// Any exception from mapping or listing the folder, or from an invalid
				// ImagesShowPattern, is caught and ignored. Panels appended before the failure
				// stay in the collection.
				try
				{
					//get the directory info.
					DirectoryInfo dir = new DirectoryInfo(this.Page.MapPath(this.ImagesShowPath));

					//loop through all the images in that directory
					foreach (FileInfo image in dir.GetFiles())
					{
						//check if the extension is an allowed one
						if (Enum.IsDefined(typeof(ImagesType), image.Extension.ToLower().Replace(".", "")))
						{
							//check if it matches the pattern.
							Regex imageRegex = new Regex(this.ImagesShowPattern, RegexOptions.IgnoreCase);
							// Reached only for files whose extension, lower-cased and without its
							// dot, names a member of ImagesType. Those that also match the pattern
							// are appended as unselected image panels with empty title and size,
							// in the order GetFiles returns them.
							if (imageRegex.IsMatch(image.Name))
							{
								// The panel path is the URL form of the folder plus the file name,
								// not the mapped disk path.
								string imagePath = this.ImagesShowPath + image.Name;
								this.AddImagePanel(imagePath, "", "", "", false);
							}
						}
					}
				}
				catch
				{
				}
			}

			// The same comment is written again at the end, so it brackets the control's markup.
			writer.Write("\n\n<!--   drametec Show version " + Constants.myVersion + "  http://www.showcomponents.example   -->\n\n");
			writer.Write("<span style=\"display:none\">&nbsp;</span>");

			// The resource URL is escaped because it goes into a src attribute, and web resource
			// URLs carry & between query parameters.
			string scriptSrc = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.oboutShow.js");
			scriptSrc = scriptSrc.Replace("&", "&amp;");

			ScriptManagerHelper sm = new ScriptManagerHelper(this);
			// During an asynchronous callback the include is registered through
			// ScriptManagerHelper. Otherwise a plain script tag is written inline, ahead of the
			// constructor call that needs it.
			if (sm.IsAjax && sm.IsInAsyncCallback)
			{
				sm.RegisterClientScriptResource(this, "DrameTec.Show.Resources.oboutShow.js");
			}
			else
			{
				writer.Write("<script type=\"text/javascript\" src=\"" + scriptSrc + "\"></script>");
			}

			// Every changer image and hover image uses this one escaped resource URL. They differ
			// only in class, id and event handlers.
			pixelSrc = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.pixel.gif");
			pixelSrc = pixelSrc.Replace("&", "&amp;");

			// get the css classes
			_cssShowPanelsHolder = this.CSSShowPanelsHolder == string.Empty ? "" : this.CSSShowPanelsHolder;
			_cssShowPanel = this.CSSShowPanel == string.Empty ? "" : this.CSSShowPanel;

			_cssShowChanger = this.CSSShowChanger == string.Empty ? "" : this.CSSShowChanger;
			_cssShowChangerPlay = this.CSSShowChangerPlay == string.Empty ? "" : this.CSSShowChangerPlay;
			_cssShowChangerPlayOver = this.CSSShowChangerPlayOver == string.Empty ? "" : this.CSSShowChangerPlayOver;
			_cssShowChangerPause = this.CSSShowChangerPause == string.Empty ? "" : this.CSSShowChangerPause;
			_cssShowChangerPauseOver = this.CSSShowChangerPauseOver == string.Empty ? "" : this.CSSShowChangerPauseOver;
			_cssShowChangerLeft = this.CSSShowChangerLeft == string.Empty ? "" : this.CSSShowChangerLeft;
			_cssShowChangerLeftOver = this.CSSShowChangerLeftOver == string.Empty ? "" : this.CSSShowChangerLeftOver;
			_cssShowChangerRight = this.CSSShowChangerRight == string.Empty ? "" : this.CSSShowChangerRight;
			_cssShowChangerRightOver = this.CSSShowChangerRightOver == string.Empty ? "" : this.CSSShowChangerRightOver;
			_cssShowChangerTop = this.CSSShowChangerTop == string.Empty ? "" : this.CSSShowChangerTop;
			_cssShowChangerTopOver = this.CSSShowChangerTopOver == string.Empty ? "" : this.CSSShowChangerTopOver;
			_cssShowChangerBottom = this.CSSShowChangerBottom == string.Empty ? "" : this.CSSShowChangerBottom;
			_cssShowChangerBottomOver = this.CSSShowChangerBottomOver == string.Empty ? "" : this.CSSShowChangerBottomOver;
			_cssShowChangerNumber = this.CSSShowChangerNumber == string.Empty ? "" : this.CSSShowChangerNumber;
			_cssShowChangerNumberOver = this.CSSShowChangerNumberOver == string.Empty ? "" : this.CSSShowChangerNumberOver;
			_cssShowChangerNumberSelected = this.CSSShowChangerNumberSelected == string.Empty ? "" : this.CSSShowChangerNumberSelected;

			//if default style, ignore the custom css classes
			if (this.StyleFolder != string.Empty)
			{
				// With a StyleFolder, every custom class is replaced by the built-in names,
				// whatever the CSSShow properties hold.
				_cssShowPanelsHolder = "ob_show_panelsholder";
				_cssShowPanel = "ob_show_panel";
				_cssShowChanger = "ob_show_changer";
				_cssShowChangerPlay = "ob_show_changerplay";
				_cssShowChangerPlayOver = "ob_show_changerplay_over";
				_cssShowChangerPause = "ob_show_changerpause";
				_cssShowChangerPauseOver = "ob_show_changerpause_over";
				_cssShowChangerLeft = "ob_show_changerleft";
				_cssShowChangerLeftOver = "ob_show_changerleft_over";
				_cssShowChangerRight = "ob_show_changerright";
				_cssShowChangerRightOver = "ob_show_changerright_over";
				_cssShowChangerTop = "ob_show_changertop";
				_cssShowChangerTopOver = "ob_show_changertop_over";
				_cssShowChangerBottom = "ob_show_changerbottom";
				_cssShowChangerBottomOver = "ob_show_changerbottom_over";
				_cssShowChangerNumber = "ob_show_changernumber";
				_cssShowChangerNumberOver = "ob_show_changernumber_over";
				_cssShowChangerNumberSelected = "ob_show_changernumber_selected";
			}
			#region If CSSPath is passed
			if (CSSPath == string.Empty)
			{
				// With no CSSPath the built-in names are used as well, and their rules come from
				// the embedded style block written below. Custom CSSShow classes therefore apply
				// only when CSSPath is set and StyleFolder is empty.
				_cssShowPanelsHolder = "ob_show_panelsholder";
				_cssShowPanel = "ob_show_panel";
				_cssShowChanger = "ob_show_changer";
				_cssShowChangerPlay = "ob_show_changerplay";
				_cssShowChangerPlayOver = "ob_show_changerplay_over";
				_cssShowChangerPause = "ob_show_changerpause";
				_cssShowChangerPauseOver = "ob_show_changerpause_over";
				_cssShowChangerLeft = "ob_show_changerleft";
				_cssShowChangerLeftOver = "ob_show_changerleft_over";
				_cssShowChangerRight = "ob_show_changerright";
				_cssShowChangerRightOver = "ob_show_changerright_over";
				_cssShowChangerTop = "ob_show_changertop";
				_cssShowChangerTopOver = "ob_show_changertop_over";
				_cssShowChangerBottom = "ob_show_changerbottom";
				_cssShowChangerBottomOver = "ob_show_changerbottom_over";
				_cssShowChangerNumber = "ob_show_changernumber";
				_cssShowChangerNumberOver = "ob_show_changernumber_over";
				_cssShowChangerNumberSelected = "ob_show_changernumber_selected";

				writer.Write("<style type=\"text/css\">");

				//urls rewritten because of embedded styles
				Style.play = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.play.gif");
				Style.play = Style.play.Replace("&", "&amp;");

				Style.pause = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.pause.gif");
				Style.pause = Style.pause.Replace("&", "&amp;");

				Style.arrow_left = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.arrow_left.gif");
				Style.arrow_left = Style.arrow_left.Replace("&", "&amp;");

				Style.arrow_right = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.arrow_right.gif");
				Style.arrow_right = Style.arrow_right.Replace("&", "&amp;");

				Style.arrow_top = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.arrow_top.gif");
				Style.arrow_top = Style.arrow_top.Replace("&", "&amp;");

				Style.arrow_bottom = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.Show.Resources.arrow_bottom.gif");
				Style.arrow_bottom = Style.arrow_bottom.Replace("&", "&amp;");

				writer.Write(Style.GetStyle);
				writer.Write("</style>");
			}
			else
			{
				// A CSSPath was given, so no embedded styles are written and the stylesheet is
				// linked instead.
				string strLink = "<link rel=\"stylesheet\" href=\"" + this.CSSPath + "\" media=\"screen\" type=\"text/css\"></link>";

				//attach the "link" only if no Header
				if (Page.Header == null)
				{
					// The link is written inline only when the page has no header. With a header,
					// OnPreRender has already added it there.
					writer.Write(strLink);
				}

			}
			#endregion

			// A JavaScript object literal with the three number classes in single-quoted strings.
			// Class names used here must not contain a single quote.
			string cssClassInfo = "{'CSSShowChangerNumber':'" + this._cssShowChangerNumber +
				"', 'CSSShowChangerNumberOver':'" + this._cssShowChangerNumberOver +
				"', 'CSSShowChangerNumberSelected':'" + this._cssShowChangerNumberSelected + "'}";

			// Same literal format for the two client event handler names, passed as strings. The
			// names must not contain a single quote.
			string actionEvents = "{'OnPanelChangeStartEvent':'" + this.OnPanelChangeStartEvent +
				"', 'OnPanelChangeEndEvent':'" + this.OnPanelChangeEndEvent + "'}";

			// The constructor call is built here and written again below with the same arguments
			// in the same order. Both sequences must stay identical and must match the client
			// constructor's parameter order. Only the AJAX path uses this builder.
			StringBuilder sb = new StringBuilder();
			sb.Append("<script type=\"text/javascript\">");
			// ClientID serves as the global variable name and as the first argument. The container
			// div later gets the same id.
			sb.Append("var " + this.ClientID + " = new obout_Show(\"" + this.ClientID + "\"");
			sb.Append(", ");
			sb.Append(this.Panels.Count);
			sb.Append(", ");
			sb.Append("\"" + this.Width + "\"");
			sb.Append(", ");
			sb.Append("\"" + this.Height + "\"");
			sb.Append(", ");
			// Enum values go through ToString, so the client gets member names in double quotes,
			// while numbers are written bare.
			sb.Append("\"" + this.ShowType + "\"");
			sb.Append(", ");
			sb.Append(this.TimeBetweenPanels);
			sb.Append(", ");
			sb.Append(this.StartTimeDelay);
			sb.Append(", ");
			sb.Append("\"" + this.TransitionType + "\"");
			sb.Append(", ");
			sb.Append("\"" + this.ScrollDirection + "\"");
			sb.Append(", ");
			sb.Append((this.FixedScrolling ? "true" : "false"));
			sb.Append(", ");
			sb.Append((this.StopScrolling ? "true" : "false"));
			sb.Append(", ");
			sb.Append((this.StopFading ? "true" : "false"));
			sb.Append(", ");
			sb.Append((this.ImagesFitAvailableSize ? "true" : "false"));
			sb.Append(", ");
			sb.Append(this.RefreshOnLoad ? "true" : "false");
			sb.Append(", ");
			sb.Append(this.FadeFirstPanel ? "true" : "false");
			sb.Append(", ");
			// The position is sent whether or not ManualChanger is true.
			sb.Append("\"" + Changer.Position + "\"");
			sb.Append(", ");
			sb.Append(this.FadingSpeed);
			sb.Append(", ");
			sb.Append(this.FadingStep);
			sb.Append(", ");
			sb.Append(this.ScrollingSpeed);
			sb.Append(", ");
			sb.Append(this.ScrollingStep);
			sb.Append(", ");
			// Zero-based, as returned by SelectedPanel.
			sb.Append(this.SelectedPanel);
			sb.Append(", ");
			sb.Append(cssClassInfo);
			sb.Append(", ");
			sb.Append(actionEvents);

			// A trailing true is added only when the helper reports AJAX. The inline version below
			// never includes it.
			if (sm.IsAjax)
			{
				sb.Append(", ");
				sb.Append("true");
			}

			sb.Append(")");
			sb.Append("</script>");

			// Without AJAX the call is written straight into the markup, after the script include
			// written earlier, so the constructor already exists when it runs.
			if (!sm.IsAjax)
			{
				writer.Write("<script type=\"text/javascript\">");
				writer.Write("var " + this.ClientID + " = new obout_Show(\"" + this.ClientID + "\"");
				writer.Write(", ");
				writer.Write(this.Panels.Count);
				writer.Write(", ");
				writer.Write("\"" + this.Width + "\"");
				writer.Write(", ");
				writer.Write("\"" + this.Height + "\"");
				writer.Write(", ");
				writer.Write("\"" + this.ShowType + "\"");
				writer.Write(", ");
				writer.Write(this.TimeBetweenPanels);
				writer.Write(", ");
				writer.Write(this.StartTimeDelay);
				writer.Write(", ");
				writer.Write("\"" + this.TransitionType + "\"");
				writer.Write(", ");
				writer.Write("\"" + this.ScrollDirection + "\"");
				writer.Write(", ");
				writer.Write(this.FixedScrolling ? "true" : "false");
				writer.Write(", ");
				writer.Write(this.StopScrolling ? "true" : "false");
				writer.Write(", ");
				writer.Write(this.StopFading ? "true" : "false");
				writer.Write(", ");
				writer.Write(this.ImagesFitAvailableSize ? "true" : "false");
				writer.Write(", ");
				writer.Write(this.RefreshOnLoad ? "true" : "false");
				writer.Write(", ");
				writer.Write(this.FadeFirstPanel ? "true" : "false");
				writer.Write(", ");
				writer.Write("\"" + Changer.Position + "\"");
				writer.Write(", ");
				writer.Write(this.FadingSpeed);
				writer.Write(", ");
				writer.Write(this.FadingStep);
				writer.Write(", ");
				writer.Write(this.ScrollingSpeed);
				writer.Write(", ");
				writer.Write(this.ScrollingStep);
				writer.Write(", ");
				writer.Write(this.SelectedPanel);
				writer.Write(", ");
				writer.Write(cssClassInfo);
				writer.Write(", ");
				writer.Write(actionEvents);
				writer.Write(")");
				writer.Write("</script>");
			}
			else
			{
				// Registered as a startup script under a key built from ID. The false argument
				// means the string already carries its own script tags.
				sm.RegisterStartupScript(this, "ShowScript" + this.ID, sb.ToString(), false);
			}

			string strWidth = this.Width;
			string strHeight = this.Height;

			// The container starts with display:none, is fixed to the normalised Width and Height,
			// and clips overflow. Its id is ClientID, the same name the script variable uses.
			writer.Write("<div class=\"" + _cssShowPanelsHolder + "\" style=\"display:none;overflow:hidden;position:relative;width:" + strWidth + ";height:" + strHeight + "\" id=\"" + this.ClientID + "\">");
			writer.Write("<table border='0' width='100%' class=\"changerTable\" cellpadding=\"0\" cellspacing=\"0\">");

			// Panels always fill the cell they sit in. RenderPanels reads these two fields.
			panelHeight = panelWidth = "100%";

			// if manual changer exist
			if (ManualChanger)
			{
				// render changer type
				RenderPanelWithChanger(writer);
			}
			else
			{
				// Without a manual changer, the table has one full-size row that holds only the
				// panels.
				writer.Write("<tr>");
				writer.Write("<td style='width:100%;height:100%'>");
				RenderPanels(writer);
				writer.Write("</td>");
				writer.Write("</tr>");
			}
			writer.Write("</table>");
			writer.Write("</div>");

			// Written only when both the date check and Constants.isTrial hold. The inline script
			// places the notice over the container using getLeft and getTop on the client object,
			// so it relies on the constructor call above having already created that object.
			if (expired && Constants.isTrial)
			{
				writer.Write("<div id=\"" + RandomIdentifier + "\" style=\"position:absolute; top:0px; left:0px; border:1px solid gray; background-color:white; padding:5px; color:gray; font:11px Verdana; text-align:center;\">");
				writer.Write("obout Show has expired.<br />");
				writer.Write("<a href=\"http://www.showcomponents.example\">showcomponents.example</a>");
				writer.Write("</div>");
				writer.Write("<script language=\"javascript\">");
				writer.Write("document.getElementById(\"" + RandomIdentifier + "\").style.left=" + this.ClientID + ".getLeft(document.getElementById(\"" + this.ClientID + "\"))+\"px\";");
				writer.Write("document.getElementById(\"" + RandomIdentifier + "\").style.top=" + this.ClientID + ".getTop(document.getElementById(\"" + this.ClientID + "\"))+\"px\";");
				writer.Write("</script>");
			}

			//rollover images
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerNumberOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			// Seven hidden images in all, each carrying one hover class and the pixel source.
			// Every resolved hover class is thus present on an element in the page, whether or not
			// a changer is rendered.
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerPauseOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerPlayOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerLeftOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerRightOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerTopOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");
			writer.Write("<img alt=\"\" class=\"" + _cssShowChangerBottomOver + "\" src=\"" + pixelSrc + "\" border=\"0\" style=\"display:none\" />");

			// NoJavaScript renders its own content after the container, outside the hidden div.
			this.NoJavaScript.RenderControl(writer);

			writer.Write("\n\n<!--   drametec Show version " + Constants.myVersion + "  http://www.showcomponents.example   -->\n\n");
		}
		/// <summary>
		/// Layout fields shared by the render helpers. The panel size is set in Render, and the
		/// changer size and alignment in RenderPanelWithChanger just before RenderChangerPanel
		/// reads them. pixelSrc is set in Render.
		/// </summary>
		private string panelWidth = string.Empty;
		private string panelHeight = string.Empty;
		private string changerWidth = string.Empty;
		private string changerHeight = string.Empty;
		private string changerAlign = string.Empty;
		private string pixelSrc = string.Empty;

		private void RenderPanels(HtmlTextWriter writer)
		{
			// Writes a clipping wrapper sized by panelWidth and panelHeight, relatively positioned
			// unless Changer.AllowAbsolutePosition is set. Inside it goes one absolutely
			// positioned div per panel, all at the same spot. Each div's id is ClientID, an
			// underscore and the panel's index, for example show1_0 and show1_1.
			writer.Write("<div style=\"" + (this.Changer.AllowAbsolutePosition ? "" : "position:relative;") +
				"overflow:hidden;width:" + panelWidth + ";height:" + panelHeight + "\">");

			// An empty or missing collection leaves only the wrapper div.
			if ((Panels != null) && (Panels.Count > 0))
			{
				// loop the panels collection
				int panelInc = 0;
				foreach (Panel myPanel in Panels)
				{
					// panelInc advances for every panel, including one whose type none of the
					// cases handles, so ids always equal the panel's index in Panels.
					switch (myPanel.PanelType)
					{
						case PanelType.InnerHtml:
							writer.Write("<div class=\"" + _cssShowPanel + "\" " +
								"id=\"" + this.ClientID + "_" + panelInc + "\" " +
								"style=\"position:absolute;" +
								"width:" + panelWidth + ";height:" + panelHeight + ";\">");

							// The panel writes its own content between the opening and closing
							// div.
							myPanel.RenderControl(writer);

							writer.Write("</div>");
							break;

						case PanelType.Url:
							writer.Write("<div class=\"" + _cssShowPanel + "\" " +
								"id=\"" + this.ClientID + "_" + panelInc + "\" " +
								"style=\"position:absolute;" +
								"width:" + panelWidth + ";height:" + panelHeight + ";\">");

							string strOnLoad = string.Empty;
							// The onload attribute is added only when the panel supplies a script.
							// The iframe's id is iframe_ followed by the panel div's id.
							if (myPanel.URLPanel_OnLoadScript != string.Empty)
								strOnLoad = string.Format("onload=\"{0}\"", myPanel.URLPanel_OnLoadScript);

							writer.Write("<iframe " + strOnLoad + " id=\"iframe_" + this.ClientID + "_" + panelInc + "\" src=\"" + myPanel.Url + "\" " +
								"style=\"width:100%;height:100%;border:0px;\" frameBorder=\"0\"></iframe>");

							writer.Write("</div>");
							break;

						case PanelType.ImagePath:
							// Image panels get no img element here. Path, title and size are
							// stored as attributes on an empty div, written as given.
							writer.Write("<div " +
								"imagepath=\"" + myPanel.ImagePath + "\" " +
												"imagetitle=\"" + myPanel.ImageTitle + "\" " +
												"imagewidth=\"" + myPanel.ImageWidth + "\" " +
												"imageheight=\"" + myPanel.ImageHeight + "\" " +
								"class=\"" + _cssShowPanel + "\" " +
								"id=\"" + this.ClientID + "_" + panelInc + "\" " +
								"style=\"position:absolute;" +
								"width:" + panelWidth + ";height:" + panelHeight + ";\">");
							writer.Write("</div>");
							break;
					}
					panelInc++;
				}
			}
			writer.Write("</div>");
		}

		private void RenderPanelWithChanger(HtmlTextWriter writer)
		{
			// Picks the row layout from Changer.Position and sets changerWidth, changerHeight and
			// changerAlign before each call to RenderChangerPanel, which reads them. A position
			// matching none of the four cases writes no rows into the table.
			switch (Changer.Position)
			{
				case ChangerPosition.Bottom:
					// Horizontal changer: full width, height from Changer.Height in pixels (30
					// becomes 30px), and alignment from the HorizontalAlign name, lower-cased for
					// the div's align attribute.
					changerWidth = "100%";
					changerHeight = this.Changer.Height + "px";
					changerAlign = this.Changer.HorizontalAlign.ToString().ToLower();
					writer.Write("<tr>");
					writer.Write("<td style='width:100%;height:100%'>");
					RenderPanels(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					writer.Write("<tr>");
					// In the bottom layout the cell drops position:relative when
					// AllowAbsolutePosition is set. The top layout writes no position style for
					// its changer cell.
					writer.Write("<td style=\"text-align:" + this.Changer.HorizontalAlign +
						";vertical-align:middle;" +
						(this.Changer.AllowAbsolutePosition ? "" : "position:relative;") +
						"width:" + changerWidth + ";height:" + changerHeight + ";\">");
					RenderChangerPanel(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					break;

				case ChangerPosition.Top:
					// Top layout: same sizing as bottom, with the changer row written before the
					// panels row.
					changerWidth = "100%";
					changerHeight = this.Changer.Height + "px";
					changerAlign = this.Changer.HorizontalAlign.ToString().ToLower();
					writer.Write("<tr>");
					writer.Write("<td style=\"text-align:" + this.Changer.HorizontalAlign +
						";vertical-align:middle;width:" + changerWidth + ";height:" + changerHeight + ";\">");
					RenderChangerPanel(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					writer.Write("<tr>");
					writer.Write("<td style='width:100%;height:100%'>");
					RenderPanels(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					break;

				case ChangerPosition.Left:
					// Vertical changer: width from Changer.Width in pixels, full height, and
					// alignment from the VerticalAlign name, lower-cased. The changer cell comes
					// before the panels cell.
					changerWidth = this.Changer.Width + "px";
					changerHeight = "100%";
					changerAlign = this.Changer.VerticalAlign.ToString().ToLower();
					writer.Write("<tr>");
					writer.Write("<td style=\"text-align:center;vertical-align:" + this.Changer.VerticalAlign +
				";width:" + changerWidth + ";height:" + changerHeight + ";\">");
					RenderChangerPanel(writer);
					writer.Write("</td>");
					writer.Write("<td style='width:100%;height:100%'>");
					RenderPanels(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					break;

				case ChangerPosition.Right:
					// Same sizing as the left layout, but the panels cell comes first and the
					// changer cell second.
					changerWidth = this.Changer.Width + "px";
					changerHeight = "100%";
					changerAlign = this.Changer.VerticalAlign.ToString().ToLower();
					writer.Write("<tr>");
					writer.Write("<td style='width:100%;height:100%'>");
					RenderPanels(writer);
					writer.Write("</td>");
					writer.Write("<td style=\"text-align:center;vertical-align:" + this.Changer.VerticalAlign +
				";width:" + changerWidth + ";height:" + changerHeight + ";\">");
					RenderChangerPanel(writer);
					writer.Write("</td>");
					writer.Write("</tr>");
					break;
			}
		}

		private void RenderChangerPanel(HtmlTextWriter writer)
		{
			// Wraps the changer in a div carrying the changer class and the size fields.
			// Horizontal changers use changerAlign for the div's align, while vertical ones are
			// centred and pass changerAlign to the inner cell's vertical-align instead.
			if (Changer.Position == ChangerPosition.Top || Changer.Position == ChangerPosition.Bottom)
			{
				writer.Write("<div align=\"" + changerAlign + "\" class=\"" + _cssShowChanger + "\" style=\"width:" + changerWidth + ";height:" + changerHeight + ";\">");
			}
			else
			{
				writer.Write("<div align=\"center\" class=\"" + _cssShowChanger + "\" style=\"width:" + changerWidth + ";height:" + changerHeight + ";\">");
			}

			// Vertical changers use a full-width one-cell table so that cell can align its content
			// vertically. Horizontal ones use a table sized by its content, centred by the div's
			// align.
			if (this.Changer.Position == ChangerPosition.Left || this.Changer.Position == ChangerPosition.Right)
			{
				string l = "vertical-align:" + changerAlign;
				writer.Write("<table cellpadding=\"0\" cellspacing=\"0\" width=\"100%\">");
				writer.Write("<tr>");
				writer.Write("<td style=\"" + l + ";width:100%;height:100%;\">");
			}
			else
			{
				string t = "vertical-align:middle";
				writer.Write("<table cellpadding=\"0\" cellspacing=\"0\">");
				writer.Write("<tr>");
				writer.Write("<td style=\"" + t + ";width:100%;height:100%;\">");
			}

			// Each changer type handles horizontal and vertical positions separately. In every
			// layout the pause and play images are written only for ShowType.Show, with play
			// hidden at first, and the arrows call MoveBackward and MoveForward on the client
			// object named by ClientID.
			switch (this.Changer.Type)
			{
				case ChangerType.Arrow:
					// if changer positioned on left, right, it is required to be in a vertical row.
					//simple left right type
					if (Changer.Position == ChangerPosition.Bottom ||
						Changer.Position == ChangerPosition.Top)
					{
						if (this.ShowType == ShowType.Show)
						{
							// The pause and play images share one slot, with ids
							// ClientID_autoplaypause and ClientID_autoplaystart. The pause image
							// is the visible one at first.
							writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
								"alt=\"" + this.Changer.PauseTitle + "\" " +
								"title=\"" + this.Changer.PauseTitle + "\" " +
								"onclick=\"" + this.ClientID + ".PauseShow();\" " +
												"class=\"" + _cssShowChangerPause + "\" " +
								"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
								"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
								"src=\"" + pixelSrc + "\" " +
								"border=\"0\" />");

							writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
												"style=\"display:none\" " +
								"alt=\"" + this.Changer.StartTitle + "\" " +
								"title=\"" + this.Changer.StartTitle + "\" " +
								"onclick=\"" + this.ClientID + ".PlayShow();\" " +
												"class=\"" + _cssShowChangerPlay + "\" " +
								"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
								"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
								"src=\"" + pixelSrc + "\" " +
								"border=\"0\" />");

							writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
									"title=\"" + this.Changer.MoveLeftTitle + "\" " +
									"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
									"class=\"" + _cssShowChangerLeft + "\" " +
									"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
									"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
									"src=\"" + pixelSrc + "\" border=\"0\" />");

							writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
									"title=\"" + this.Changer.MoveRightTitle + "\" " +
									"onclick=\"" + this.ClientID + ".MoveForward();\" " +
									"class=\"" + _cssShowChangerRight + "\" " +
									"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
									"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
									"src=\"" + pixelSrc + "\" border=\"0\" />");
						}
						else
						{
							// Without ShowType.Show only the backward and forward arrows are
							// written.
							writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
									"title=\"" + this.Changer.MoveLeftTitle + "\" " +
									"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
									"class=\"" + _cssShowChangerLeft + "\" " +
									"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
									"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
									"src=\"" + pixelSrc + "\" border=\"0\" />");

							writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
									"title=\"" + this.Changer.MoveRightTitle + "\" " +
									"onclick=\"" + this.ClientID + ".MoveForward();\" " +
									"class=\"" + _cssShowChangerRight + "\" " +
									"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
									"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
									"src=\"" + pixelSrc + "\" border=\"0\" />");
						}
					}

					if (this.Changer.Position == ChangerPosition.Left ||
						this.Changer.Position == ChangerPosition.Right)
					{
						// Vertical arrow changer: a centred div with Top and Bottom classes. The
						// backward arrow is display:block, so the forward arrow sits beneath it.
						writer.Write("<div align=\"center\">");
						if (this.ShowType == ShowType.Show)
						{
							writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

							writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

							writer.Write("<img " +
											"alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");

							writer.Write("<img " +
										"alt=\"" + this.Changer.MoveRightTitle + "\" " +
										"title=\"" + this.Changer.MoveRightTitle + "\" " +
										"onclick=\"" + this.ClientID + ".MoveForward();\" " +
										"class=\"" + _cssShowChangerBottom + "\" " +
										"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
										"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
										"src=\"" + pixelSrc + "\" border=\"0\" />");
						}
						else
						{
							writer.Write("<img " +
											"alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");

							writer.Write("<img " +
											"alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerBottom + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
						}
						writer.Write("</div>");
					}
					break;

				// One cell per panel. The cell id uses the zero-based index, while the click
				// passes the one-based number shown. For three panels, ids end in _panelnumber_0
				// to _panelnumber_2 and clicks call MoveToPanel(1) to MoveToPanel(3).
				case ChangerType.Number:
					// simple numbers changer type
					if (Changer.Position == ChangerPosition.Bottom ||
						Changer.Position == ChangerPosition.Top)
					{
						writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
						for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
						{
							// Horizontal numbers: each number sits in its own nested table inside
							// one shared row.
							writer.Write("<td style=\"vertical-align:middle;text-align:center\"><table cellpadding=\"0\" cellspacing=\"0\"><tr>");
							writer.Write("<td " +
											"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
											"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
												")\" style=\"vertical-align:middle;text-align:center\">");
							writer.Write((panelNumberInc + 1));
							writer.Write("</td>");
							writer.Write("</tr></table></td>");
						}
						writer.Write("</tr></table>");
					}

					if (this.Changer.Position == ChangerPosition.Left ||
						this.Changer.Position == ChangerPosition.Right)
					{
						// Vertical numbers: one small table per number inside a centred div, so
						// they stack top to bottom.
						writer.Write("<div align=\"center\">");
						for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
						{
							writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
							writer.Write("<td " +
											"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
											"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
												")\" style=\"vertical-align:middle;text-align:center\">");
							writer.Write((panelNumberInc + 1));
							writer.Write("</td>");
							writer.Write("</tr></table>");
						}
						writer.Write("</div>");
					}
					break;

				// Arrows plus numbers, with Changer.ArrowType deciding the order. Side1 puts the
				// controls before the numbers, Side2 after them, and BothSides puts pause/play and
				// backward before the numbers and forward after. An ArrowType matching none of
				// these writes nothing for this type.
				case ChangerType.Both:
					// if changer positioned on left, right, it is required to be in a vertical row.
					if (Changer.Position == ChangerPosition.Bottom ||
						Changer.Position == ChangerPosition.Top)
					{
						// Arrow type, one side change + numbers
						if (this.Changer.ArrowType == ArrowType.Side1)
						{
							// Side1, horizontal: a single row with the control cells first, then
							// one cell per number.
							writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");

							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<td style='vertical-align:middle'>");
								writer.Write("<img alt=\"" + this.Changer.PauseTitle + "\" " +
												"title=\"" + this.Changer.PauseTitle + "\" " +
												"onclick=\"" + this.ClientID + ".PauseShow();\" " +
												"class=\"" + _cssShowChangerPause + "\" " +
												"id=\"" + this.ClientID + "_autoplaypause\" " +
												"   onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
												"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
												"src=\"" + pixelSrc + "\" border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
												"style=\"display:none\" " +
												"alt=\"" + this.Changer.StartTitle + "\" " +
												"title=\"" + this.Changer.StartTitle + "\" " +
												"onclick=\"" + this.ClientID + ".PlayShow();\" " +
												"class=\"" + _cssShowChangerPlay + "\" " +
												"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
												"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
												"src=\"" + pixelSrc + "\" " +
												"border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td style='vertical-align:middle'>");
								writer.Write("<img " +
													"alt=\"" + this.Changer.MoveLeftTitle + "\" " +
													"title=\"" + this.Changer.MoveLeftTitle + "\" " +
													"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
													"class=\"" + _cssShowChangerLeft + "\" " +
													"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
													"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
													"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td style='vertical-align:middle'>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
													"title=\"" + this.Changer.MoveRightTitle + "\" " +
													"onclick=\"" + this.ClientID + ".MoveForward();\" " +
													"class=\"" + _cssShowChangerRight + "\" " +
													"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
													"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
													"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}
							else
							{
								writer.Write("<td>");
								writer.Write("<img " +
													"alt=\"" + this.Changer.MoveLeftTitle + "\" " +
													"title=\"" + this.Changer.MoveLeftTitle + "\" " +
													"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
													"class=\"" + _cssShowChangerLeft + "\" " +
													"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
													"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
													"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
													"title=\"" + this.Changer.MoveRightTitle + "\" " +
													"onclick=\"" + this.ClientID + ".MoveForward();\" " +
													"class=\"" + _cssShowChangerRight + "\" " +
													"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
													"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
													"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}

							// Number cells use the same id and click rules as the Number changer
							// type.
							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<td style=\"vertical-align:middle;text-align:center\"><table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
												"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
												"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
													")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table></td>");
							}
							writer.Write("</tr></table>");
						}

						if (this.Changer.ArrowType == ArrowType.Side2)
						{
							// Side2, horizontal: number cells first, then the pause/play cell when
							// ShowType is Show, then backward and forward.
							writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<td style=\"vertical-align:middle;text-align:center\"><table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
												"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
												"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
													")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table></td>");
							}
							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<td>");
								writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerLeft + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerRight + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}
							else
							{
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerLeft + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerRight + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}
							writer.Write("</tr></table>");
						}

						//Arrow type, both sides change + numbers
						if (this.Changer.ArrowType == ArrowType.BothSides)
						{
							// BothSides, horizontal: pause/play and backward come first, then the
							// numbers, and the forward arrow closes the row.
							writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<td>");
								writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");
								writer.Write("</td>");
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerLeft + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}
							else
							{
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerLeft + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerLeftOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerLeft + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}

							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<td style=\"vertical-align:middle;text-align:center\"><table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
												"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
												"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
													")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table></td>");
							}

							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerRight + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}
							else
							{
								writer.Write("<td>");
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerRight + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerRightOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerRight + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
								writer.Write("</td>");
							}

							writer.Write("</tr></table>");
						}
					}
					// if changer positioned on left, right, it is required to be in a vertical row.

					if (this.Changer.Position == ChangerPosition.Left ||
						this.Changer.Position == ChangerPosition.Right)
					{
						if (this.Changer.ArrowType == ArrowType.Side1)
						{
							// Side1, vertical: pause/play, backward and forward are stacked in a
							// centred div above the stacked numbers.
							writer.Write("<div align=\"center\">");
							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");

								writer.Write("<img " +
											"alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerBottom + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}
							else
							{
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");

								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerBottom + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}

							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
											"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
											"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
												")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table>");
							}
							writer.Write("</div>");
						}

						if (this.Changer.ArrowType == ArrowType.Side2)
						{
							// Side2, vertical: the stacked numbers come first, followed by
							// pause/play and the Top and Bottom arrows.
							writer.Write("<div align=\"center\">");
							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
											"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
											"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
												")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table>");
							}

							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");

								writer.Write("<img " +
											"alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerBottom + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}
							else
							{
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" style=\"display:block\" />");
								writer.Write("<img " +
											"alt=\"" + this.Changer.MoveRightTitle + "\" " +
											"title=\"" + this.Changer.MoveRightTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveForward();\" " +
											"class=\"" + _cssShowChangerBottom + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}

							writer.Write("</div>");
						}
						if (this.Changer.ArrowType == ArrowType.BothSides)
						{
							// BothSides, vertical: the backward arrow here has no display:block.
							// It comes before the numbers and the forward arrow after them.
							writer.Write("<div align=\"center\">");
							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<img id=\"" + this.ClientID + "_autoplaypause\" " +
											"alt=\"" + this.Changer.PauseTitle + "\" " +
											"title=\"" + this.Changer.PauseTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PauseShow();\" " +
											"class=\"" + _cssShowChangerPause + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPauseOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPause + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");

								writer.Write("<img id=\"" + this.ClientID + "_autoplaystart\" " +
											"style=\"display:none\" " +
											"alt=\"" + this.Changer.StartTitle + "\" " +
											"title=\"" + this.Changer.StartTitle + "\" " +
											"onclick=\"" + this.ClientID + ".PlayShow();\" " +
											"class=\"" + _cssShowChangerPlay + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerPlayOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerPlay + "'\" " +
											"src=\"" + pixelSrc + "\" " +
											"border=\"0\" />");

								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}
							else
							{
								writer.Write("<img alt=\"" + this.Changer.MoveLeftTitle + "\" " +
											"title=\"" + this.Changer.MoveLeftTitle + "\" " +
											"onclick=\"" + this.ClientID + ".MoveBackward();\" " +
											"class=\"" + _cssShowChangerTop + "\" " +
											"onmouseover=\"this.className='" + _cssShowChangerTopOver + "'\" " +
											"onmouseout=\"this.className='" + _cssShowChangerTop + "'\" " +
											"src=\"" + pixelSrc + "\" border=\"0\" />");
							}

							for (int panelNumberInc = 0; panelNumberInc < Panels.Count; panelNumberInc++)
							{
								writer.Write("<table cellpadding=\"0\" cellspacing=\"0\"><tr>");
								writer.Write("<td " +
											"id=\"" + this.ClientID + "_panelnumber_" + panelNumberInc + "\" " +
											"onclick=\"" + this.ClientID + ".MoveToPanel(" + (panelNumberInc + 1) +
											")\" style=\"vertical-align:middle;text-align:center\">");
								writer.Write((panelNumberInc + 1));
								writer.Write("</td>");
								writer.Write("</tr></table>");
							}

							if (this.ShowType == ShowType.Show)
							{
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
										"title=\"" + this.Changer.MoveRightTitle + "\" " +
										"onclick=\"" + this.ClientID + ".MoveForward();\" " +
										"class=\"" + _cssShowChangerBottom + "\" " +
										"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
										"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
										"src=\"" + pixelSrc + "\" border=\"0\" />");
							}
							else
							{
								writer.Write("<img alt=\"" + this.Changer.MoveRightTitle + "\" " +
										"title=\"" + this.Changer.MoveRightTitle + "\" " +
										"onclick=\"" + this.ClientID + ".MoveForward();\" " +
										"class=\"" + _cssShowChangerBottom + "\" " +
										"onmouseover=\"this.className='" + _cssShowChangerBottomOver + "'\" " +
										"onmouseout=\"this.className='" + _cssShowChangerBottom + "'\" " +
										"src=\"" + pixelSrc + "\" border=\"0\" />");
							}

							writer.Write("</div>");
						}
					}
					break;
			}

			// Both branches close the one-cell table opened before the switch.
			if (this.Changer.Position == ChangerPosition.Left || this.Changer.Position == ChangerPosition.Right)
			{
				writer.Write("</td>");
				writer.Write("</tr>");
				writer.Write("</table>");
			}
			else
			{
				writer.Write("</td>");
				writer.Write("</tr>");
				writer.Write("</table>");
			}

			// Closes the changer div opened at the start of RenderChangerPanel.
			writer.Write("</div>");

		}
		#endregion

	}
}
