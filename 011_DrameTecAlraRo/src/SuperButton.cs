/*
 * Renders an ASP.NET server control that draws a skinnable button as nested HTML tables and starts
 * a client-side script object for it, then turns the client's submit back into server Click and
 * Command events. OnLoad registers the shared client script file and a hidden div once per page,
 * and marks the button as needing post data when isSubmit is set. OnPreRender adds the skin
 * stylesheet and a hidden field, and builds the postback reference. Render writes the markup and a
 * per-button startup script that passes every setting to the client constructor. On a submitting
 * postback, LoadPostData and RaisePostDataChangedEvent (or a fallback check in OnPreRender) raise
 * the events.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Web;
using System.Resources;
using System.Reflection;
using System.Collections.Generic;
using System.Collections.Specialized;
namespace DrameTec.AlraRo {
    [ParseChildren(false)]
    public class SuperButton : Control, INamingContainer, IPostBackEventHandler, IPostBackDataHandler, IButtonControl {
	 #region Members
        /// <summary>
        /// The underscore fields only hold each property's default and mirror the last value set;
        /// the property getters read ViewState. On the first read a getter copies the field into
        /// ViewState, so later reads, and later postbacks, see the stored value.
        /// </summary>
        private string _CommandArgument = string.Empty;
        private string _CommandName = string.Empty;
        private string _ValidationGroup = string.Empty;
        private string _PostBackUrl = string.Empty;
        private string _ImageNormal = "";
        private string _ImageHover = "";
        private string _ImagePressed = "";
        private string _ImageDisabled = "";
        private string _ImageActive = "";
        private string _ImageHeight = "";
        private string _ImageWidth = "";
        private string _PathPrefix = "";
        private string _ImageFolder = "osbImages";
        private string _ScriptFolder = "osbScript";
        private string _Text = "";
        private string _Width = "";
        private string _Height = "";
        private string _SkinFolder = "osbSkins";
        private string _SkinStyle = "normal";
        private string _mouseClick = "";
        private string _onActive = "";
        private string _onUnActive = "";
        private string _Validate = "return true;";
        private string _Title = "";
        private string _groupName = "";
        /// <summary>
        /// Postback script produced in OnPreRender by GetPostBackEventReference; Render wraps it in
        /// a JavaScript function for the client object, so it must be filled before Render runs.
        /// </summary>
        private string callBackString = "";
        /// <summary>
        /// Set by RaisePostDataChangedEvent so that the form check in OnPreRender does not raise
        /// Click and Command a second time in the same request.
        /// </summary>
        private bool eventRaised = false;
        private Dictionary<string, object> _AdditionInfo = null;
        private bool _CommentHeader = true;
        private bool _CausesValidation = false;
        private bool _Disabled = false;
        private bool _Activated = false;
        private bool _CanBeFocused = false;
        private bool _isSubmit = false;
        private bool _RightText = true;
        private bool _UseClientID = true;
        private string _ID = null;
        private bool isAjax = false;
        internal bool isCallBackPanel = false;
	    /// <summary>
	    /// Both helpers are created in OnLoad and re-created in OnPreRender and Render if still
	    /// null, so those phases never dereference a missing helper.
	    /// </summary>
	    internal ScriptManagerHelper ScriptManagerHelper;
        internal ScriptManagerHelperAJAXPage ScriptManagerHelperAJAXPage;
        /// <summary>
        /// True for a script callback on an AJAX page, or for an asynchronous postback otherwise.
        /// OnLoad uses it to decide whether page-level markup must be emitted again.
        /// </summary>
        private bool callback;
        /// <summary>
        /// Hidden field child created in OnPreRender. It is the target of the postback options, so
        /// the generated postback script names this field and not the button itself.
        /// </summary>
        private HiddenField hidden;
        #endregion
	
		#region Public Properties
        private bool Design { get { return Context == null ? true : (Site != null ? Site.DesignMode : false); } }
        /// <summary>
        /// The dictionary is kept in ViewState, so whatever is stored in it is saved with the
        /// page's view state and must be serializable for the save to succeed. The getter creates
        /// an empty dictionary on first use.
        /// </summary>
        [Description("Addition information")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Dictionary<string, object> AdditionInfo { get { if (ViewState["AdditionInfo"] == null) ViewState["AdditionInfo"] = new Dictionary<string, object>(); return (Dictionary<string, object>)ViewState["AdditionInfo"]; } set { ViewState["AdditionInfo"] = value; _AdditionInfo = value; } }
        /// <summary>
        /// When true, Render writes an HTML comment with the assembly version ahead of the button
        /// markup.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        DefaultValue(true),
        Description("Generate or not the comment header for the control")]
        public bool CommentHeader {get {if (ViewState["CommentHeader"] ==null) ViewState["CommentHeader"] = _CommentHeader; return (bool)(ViewState["CommentHeader"]);}set {ViewState["CommentHeader"] = value; _CommentHeader = value;}}
        /// <summary>
        /// Used in two places: the server skips Click and Command when the page is invalid, and the
        /// client postback options run validation for ValidationGroup.
        /// </summary>
        [
        Category("Behavior"),
        Bindable(true),
        DefaultValue(false),
        Description("Causes Validation indication")]
        public bool CausesValidation {get {if (ViewState["CausesValidation"] ==null) ViewState["CausesValidation"] = _CausesValidation; return (bool)(ViewState["CausesValidation"]);}set {ViewState["CausesValidation"] = value; _CausesValidation = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        DefaultValue(""),
        Description("Command argument")]
        public string CommandArgument {get {if (ViewState["CommandArgument"] ==null) ViewState["CommandArgument"] = _CommandArgument; return (string)(ViewState["CommandArgument"]);}set {ViewState["CommandArgument"] = value; _CommandArgument = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        DefaultValue(""),
        Description("Command name")]
        public string CommandName {get {if (ViewState["CommandName"] ==null) ViewState["CommandName"] = _CommandName; return (string)(ViewState["CommandName"]);}set {ViewState["CommandName"] = value; _CommandName = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        DefaultValue(""),
        Description("Validation Group")]
        public string ValidationGroup {get {if (ViewState["ValidationGroup"] ==null) ViewState["ValidationGroup"] = _ValidationGroup; return (string)(ViewState["ValidationGroup"]);}set {ViewState["ValidationGroup"] = value; _ValidationGroup = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        DefaultValue(""),
        Description("PostBack Url")]
        public string PostBackUrl {get {if (ViewState["PostBackUrl"] ==null) ViewState["PostBackUrl"] = _PostBackUrl; return (string)(ViewState["PostBackUrl"]);}set {ViewState["PostBackUrl"] = value; _PostBackUrl = value;}}
        /// <summary>
        /// Disabled takes precedence over Activated in both getSrc and getStatus, so a button that
        /// is both renders with the "disabled" class.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("Initialy disabled")]
        public bool Disabled {get {if (ViewState["Disabled"] ==null) ViewState["Disabled"] = _Disabled; return (bool)(ViewState["Disabled"]);}set {ViewState["Disabled"] = value; _Disabled = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Initialy activated")]
        public bool Activated {get {if (ViewState["Activated"] ==null) ViewState["Activated"] = _Activated; return (bool)(ViewState["Activated"]);}set {ViewState["Activated"] = value; _Activated = value;}}
        /// <summary>
        /// True puts the image before the text, false puts the text first. Render swaps the two
        /// middle cells but keeps their classes tied to content.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("Text position")]
        public bool RightText {get {if (ViewState["RightText"] ==null) ViewState["RightText"] = _RightText; return (bool)(ViewState["RightText"]);}set {ViewState["RightText"] = value; _RightText = value;}}
        /// <summary>
        /// When true, Render wraps the whole table in an anchor so the button can take keyboard
        /// focus.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("Button can be focused")]
        public bool CanBeFocused {get {if (ViewState["CanBeFocused"] ==null) ViewState["CanBeFocused"] = _CanBeFocused; return (bool)(ViewState["CanBeFocused"]);}set {ViewState["CanBeFocused"] = value; _CanBeFocused = value;}}
        /// <summary>
        /// When false and ID is set, getId uses the bare ID for the element id and the hidden-field
        /// name instead of ClientID.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("Button can be focused")]
        public bool UseClientID { get { if (ViewState["UseClientID"] == null) ViewState["UseClientID"] = _UseClientID; return (bool)(ViewState["UseClientID"]); } set { ViewState["UseClientID"] = value; _UseClientID = value; } }
        /// <summary>
        /// ImageNormal decides whether any img element is rendered at all. The other four images
        /// only replace its source, so they have no effect in the markup while this one is empty.
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("The name of button's image file in normal status")]
        public string ImageNormal {get {if (ViewState["ImageNormal"] ==null) ViewState["ImageNormal"] = _ImageNormal; return (string)(ViewState["ImageNormal"]);}set {ViewState["ImageNormal"] = value; _ImageNormal = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The name of hovered button's image file")]
        public string ImageHover {get {if (ViewState["ImageHover"] ==null) ViewState["ImageHover"] = _ImageHover; return (string)(ViewState["ImageHover"]);}set {ViewState["ImageHover"] = value; _ImageHover = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The name of pressed button's image file")]
        public string ImagePressed {get {if (ViewState["ImagePressed"] ==null) ViewState["ImagePressed"] = _ImagePressed; return (string)(ViewState["ImagePressed"]);}set {ViewState["ImagePressed"] = value; _ImagePressed = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The name of disabled button's image file")]
        public string ImageDisabled {get {if (ViewState["ImageDisabled"] ==null) ViewState["ImageDisabled"] = _ImageDisabled; return (string)(ViewState["ImageDisabled"]);}set {ViewState["ImageDisabled"] = value; _ImageDisabled = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The name of active button's image file")]
        public string ImageActive {get {if (ViewState["ImageActive"] ==null) ViewState["ImageActive"] = _ImageActive; return (string)(ViewState["ImageActive"]);}set {ViewState["ImageActive"] = value; _ImageActive = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The Height of image")]
        public string ImageHeight {get {if (ViewState["ImageHeight"] ==null) ViewState["ImageHeight"] = _ImageHeight; return (string)(ViewState["ImageHeight"]);}set {ViewState["ImageHeight"] = value; _ImageHeight = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("The Width of image")]
        public string ImageWidth {get {if (ViewState["ImageWidth"] ==null) ViewState["ImageWidth"] = _ImageWidth; return (string)(ViewState["ImageWidth"]);}set {ViewState["ImageWidth"] = value; _ImageWidth = value;}}
        /// <summary>
        /// Prepended to ImageFolder and SkinFolder with no separator added, so it must end with "/"
        /// itself. For example "res/" gives "res/osbImages/a.png".
        /// </summary>
        [
        Category("Appearance"),
        Bindable(true),
        Description("path prefix.")]
        public string PathPrefix {get {if (ViewState["PathPrefix"] ==null) ViewState["PathPrefix"] = _PathPrefix; return (string)(ViewState["PathPrefix"]);}set {ViewState["PathPrefix"] = value; _PathPrefix = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Path to folder with images")]
        public string ImageFolder {get {if (ViewState["ImageFolder"] ==null) ViewState["ImageFolder"] = _ImageFolder; return (string)(ViewState["ImageFolder"]);}set {ViewState["ImageFolder"] = value; _ImageFolder = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Path to folder with scripts")]
        public string ScriptFolder {get {if (ViewState["ScriptFolder"] ==null) ViewState["ScriptFolder"] = _ScriptFolder; return (string)(ViewState["ScriptFolder"]);}set {ViewState["ScriptFolder"] = value; _ScriptFolder = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Text in button")]
        public string Text {get {if (ViewState["Text"] ==null) ViewState["Text"] = _Text; return (string)(ViewState["Text"]);}set {ViewState["Text"] = value; _Text = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Width of button")]
        public string Width {get {if (ViewState["Width"] ==null) ViewState["Width"] = _Width; return (string)(ViewState["Width"]);}set {ViewState["Width"] = value; _Width = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Height of button")]
        public string Height {get {if (ViewState["Height"] ==null) ViewState["Height"] = _Height; return (string)(ViewState["Height"]);}set {ViewState["Height"] = value; _Height = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Path to folder with button skins' CSS files")]
        public string SkinFolder {get {if (ViewState["SkinFolder"] ==null) ViewState["SkinFolder"] = _SkinFolder; return (string)(ViewState["SkinFolder"]);}set {ViewState["SkinFolder"] = value; _SkinFolder = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Name of predefined skin")]
        public string SkinStyle {get {if (ViewState["SkinStyle"] ==null) ViewState["SkinStyle"] = _SkinStyle; return (string)(ViewState["SkinStyle"]);}set {ViewState["SkinStyle"] = value; _SkinStyle = value;}}
        /// <summary>
        /// mouseClick, onActive, onUnActive and Validate are placed verbatim into JavaScript
        /// function bodies in Render, so each must be valid script statements.
        /// </summary>
        [
        Category("Behavior"),
        Bindable(true),
        Description("JS text evaluated on button click")]
        public string mouseClick {get {if (ViewState["mouseClick"] ==null) ViewState["mouseClick"] = _mouseClick; return (string)(ViewState["mouseClick"]);}set {ViewState["mouseClick"] = value; _mouseClick = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        Description("JS text evaluated when button's status is set as active")]
        public string onActive {get {if (ViewState["onActive"] ==null) ViewState["onActive"] = _onActive; return (string)(ViewState["onActive"]);}set {ViewState["onActive"] = value; _onActive = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        Description("JS text evaluated when button's status is unset as active")]
        public string onUnActive {get {if (ViewState["onUnActive"] ==null) ViewState["onUnActive"] = _onUnActive; return (string)(ViewState["onUnActive"]);}set {ViewState["onUnActive"] = value; _onUnActive = value;}}
        [
        Category("Behavior"),
        Bindable(true),
        Description("JS text evaluated to validate submit")]
        public string Validate {get {if (ViewState["Validate"] ==null) ViewState["Validate"] = _Validate; return (string)(ViewState["Validate"]);}set {ViewState["Validate"] = value; _Validate = value;}}
        /// <summary>
        /// Turns on the server postback path: registration for post data in OnLoad, the
        /// "button_submitted_" hidden field in Render, and the event raising in LoadPostData or
        /// OnPreRender.
        /// </summary>
        [
        Category("Behavior"),
        Bindable(true),
        Description("Form submit indication")]
        public bool isSubmit {get {if (ViewState["isSubmit"] ==null) ViewState["isSubmit"] = _isSubmit; return (bool)(ViewState["isSubmit"]);}set {ViewState["isSubmit"] = value; _isSubmit = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Button's title")]
        public string Title {get {if (ViewState["Title"] ==null) ViewState["Title"] = _Title; return (string)(ViewState["Title"]);}set {ViewState["Title"] = value; _Title = value;}}
        [
        Category("Appearance"),
        Bindable(true),
        Description("Button's group name")]
        public string groupName{get {if (ViewState["groupName"] ==null) ViewState["groupName"] = _groupName; return (string)(ViewState["groupName"]);}set {ViewState["groupName"] = value; _groupName = value;}}
        /// <summary>
        /// Keeping ID in its own field means ID reads null until it is explicitly set. getId and
        /// the client variable name in Render depend on that null to fall back to ClientID.
        /// </summary>
        public override string ID { get { return _ID; } set { _ID = value; base.ID = value; } }
	    #endregion
	
		#region Methods
        /// <summary>
        /// Picks the id used for the table element, the hidden field name and the script names.
        /// UseClientID false with ID "save" gives "save"; otherwise the result is ClientID.
        /// </summary>
        private string getId() { if (!UseClientID) return (ID != null ? ID : ClientID); else return ClientID; }
        /// <summary>
        /// Builds the server-rendered image URL from the current state. With PathPrefix "",
        /// Disabled true, ImageDisabled "", Activated true and ImageActive "on.png", the disabled
        /// branch is skipped and the result is "osbImages/on.png".
        /// </summary>
        private string getSrc() {
            string src = PathPrefix + ImageFolder + "/";
            if (Disabled && ImageDisabled.Length > 0)
                src += ImageDisabled;
            else
                if (Activated && ImageActive.Length > 0)
                    src += ImageActive;
                else
                    src += ImageNormal;
            return src;
        }
        /// <summary>
        /// The returned word becomes the CSS class of the inner div and table, so skins style the
        /// three states through these class names.
        /// </summary>
        private string getStatus() { if (Disabled) return "disabled"; else if (Activated) return "active"; else return "enabled"; }
        internal bool IsAjax { get { return isAjax; } }
        /// <summary>
        /// Walks the control tree depth first from parent and returns true at the first SuperButton
        /// whose ViewState holds true under key. Matching is by full type name. Any exception
        /// during the walk ends it with false, as does an empty tree.
        /// </summary>
        internal static bool LocateViewState(Control parent, string key) {
            try {
                if (parent.Controls != null && parent.Controls.Count > 0) {
                    foreach (Control c in parent.Controls) {
                        bool isExcel = false;
                        if (c.GetType().FullName == "DrameTec.AlraRo.SuperButton") {
                            SuperButton _widget = (SuperButton)c;
                            if (_widget.ViewState[key] != null) isExcel = (bool)_widget.ViewState[key];
                        }
                        if (isExcel) return isExcel;
                        // check in the child controls 
                        bool result = LocateViewState(c, key);
                        if (result) return result;
                    } 
                }
            } catch { }
            return false;
        }        
        /// <summary>
        /// Searches the whole page, so one button can learn that another button already emitted the
        /// shared script or hidden div.
        /// </summary>
        internal bool seekViewState(string key) { return LocateViewState(this.Page, key); }
        /// <summary>
        /// Compares the uppercased browser name reported by the request against "IE". If the
        /// browser information can't be read, the result is false.
        /// </summary>
        internal bool IE() {
            try {
                if (Page.Request.Browser.Browser.ToUpper().IndexOf("IE") > -1) return true; else return false;
            } catch { return false; }
        } 
	    #endregion Methods
	
		 #region Event Handling
        /// <summary>
        /// Handlers are stored in the control's Events list under the static keys declared at the
        /// end of the class, rather than in a delegate field.
        /// </summary>
        public event EventHandler Click { add { Events.AddHandler(EventOnClick, value); } remove { Events.RemoveHandler(EventOnClick, value); } }
        public event CommandEventHandler Command { add { Events.AddHandler(EventOnCommand, value); } remove { Events.RemoveHandler(EventOnCommand, value); } }
	    #endregion Event Handling
    
		#region Event Handlers
        /// <summary>
        /// Page.IsValid is read only when CausesValidation is set. RaisePostDataChangedEvent calls
        /// Page.Validate first, so the result reflects this button's ValidationGroup.
        /// </summary>
        protected virtual void RaiseClick(EventArgs e) { if (CausesValidation && !this.Page.IsValid) return; EventHandler handler = (EventHandler)Events[EventOnClick]; if (handler != null) handler(this, e); }
        /// <summary>
        /// With no Command handler attached, a non-empty CommandName is bubbled to the parent
        /// controls instead. This lets containers such as repeaters receive the command through
        /// their OnBubbleEvent.
        /// </summary>
        protected virtual void RaiseCommand(CommandEventArgs e) {
            if (CausesValidation && !Page.IsValid) return;
            CommandEventHandler handler = (CommandEventHandler)Events[EventOnCommand];
            if (handler != null) handler(this, e); else if (e.CommandName != string.Empty) base.RaiseBubbleEvent(this, e);
        }
        /// <summary>
        /// The framework calls this after LoadPostData returns true. The order is validate, then
        /// Click, then Command. The eventRaised flag stops the fallback in OnPreRender from raising
        /// the events again.
        /// </summary>
        public void RaisePostDataChangedEvent() { eventRaised = true; if (CausesValidation) this.Page.Validate(ValidationGroup); this.RaiseClick(EventArgs.Empty); this.RaiseCommand(new CommandEventArgs(this.CommandName, this.CommandArgument)); }
        public void RaisePostBackEvent(string eventArgument) { }
        /// <summary>
        /// Called because OnLoad registers the control with RegisterRequiresPostBack. It returns
        /// true only when the posted value is exactly "1"; a missing field, an empty value or any
        /// other value returns false and no event is raised.
        /// </summary>
        public bool LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection) { string value = postCollection["button_submitted_" + getId()]; if (value != null && value == "1") return true; return false; }
        /// <summary>
        /// Returning true stops any event raised by a child control from bubbling past this button.
        /// </summary>
        protected override bool OnBubbleEvent(object source, EventArgs args) { return true; }
	    #endregion Event Handlers
   
		#region Life Cycle
        /// <summary>
        /// The order matters here. The helpers and the callback flag must exist before the script
        /// and hidden-div decisions, and RegisterRequiresPostBack must be called during Load so
        /// LoadPostData runs on the next postback.
        /// </summary>
        protected override void OnLoad(EventArgs e) {
		ScriptManagerHelperAJAXPage = new ScriptManagerHelperAJAXPage(this);
            ScriptManagerHelper = new ScriptManagerHelper(this);
            callback = ScriptManagerHelperAJAXPage.IsAJAXPage ? ScriptManagerHelperAJAXPage.IsCallback : ScriptManagerHelper.IsInAsyncPostBack;
            bool registerCorrect = false;
		    if (ScriptManagerHelperAJAXPage.IsAJAXPage) {
                try {
                    // When this registration succeeds, a ViewState flag is set that seekViewState
                    // lets other buttons see. If anything throws, registerCorrect stays false and
                    // the plain script tag below is used instead.
                    if (!seekViewState("SuperButtonJavaScriptFileInPage") && !ScriptManagerHelperAJAXPage.IsScriptFile(this, "alraRo") || (!Page.IsPostBack || !callback)) {
                        ScriptManagerHelperAJAXPage.RegisterScriptFile(this, "alraRo", Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.AlraRo.Resources.obfus.ClientSide.js"), false);
                        ViewState["SuperButtonJavaScriptFileInPage"] = true;
                    }
                    registerCorrect = true;
                } catch { }
            } 
		    // This is the fallback script tag, emitted once per page under the shared "alraRo"
		    // key however many buttons exist.
		    if (!registerCorrect && !ScriptManagerHelper.IsStartupScriptRegistered("alraRo")) {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                sb.Append("<script type=\"text/javascript\" src=\"" + Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.AlraRo.Resources.obfus.ClientSide.js") + "\"></script>");
                ScriptManagerHelper.RegisterStartupScript("alraRo", sb.ToString());
            }
		    // On a first load or a full postback, the hidden div is rendered to a string and
		    // registered once under its key. During a callback or async postback it is added as a
		    // child only if no button flagged it and no control with that ID exists.
		    if (!Page.IsPostBack || !callback) {
                myHiddenDiv hiddenDiv = new myHiddenDiv();
                hiddenDiv.ID = "osb_buttons_hidden_div";
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                StringWriter sw = new StringWriter(sb);
                HtmlTextWriter w = new HtmlTextWriter(sw);
                hiddenDiv.RenderControl(w);
                ScriptManagerHelper.RegisterStartupScript("osb_buttons_hidden_div", sb.ToString(), false);
                ViewState["osb_buttons_hidden_div_InPage"] = true;
                sw.Close();
                sw.Dispose();
             } else
                if (!seekViewState("osb_buttons_hidden_div_InPage"))
                    if (ScriptManagerHelper.LocateControl(this.Page, "osb_buttons_hidden_div") == null) {
                        myHiddenDiv hiddenDiv = new myHiddenDiv();
                        hiddenDiv.ID = "osb_buttons_hidden_div";
                        Controls.Add(hiddenDiv);
                    }
            // Without this registration the framework would not call LoadPostData, since no form
            // field is named after this control's UniqueID.
            if (isSubmit) Page.RegisterRequiresPostBack(this);
          
        }
        protected override void CreateChildControls() { }
        /// <summary>
        /// Runs before Render. It adds the child controls that Render outputs and computes
        /// callBackString, which Render embeds.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            if (ScriptManagerHelperAJAXPage == null)
                ScriptManagerHelperAJAXPage = new ScriptManagerHelperAJAXPage(this);
            if (ScriptManagerHelper == null) ScriptManagerHelper = new ScriptManagerHelper(this);
            bool registerCorrect = false;
            if (ScriptManagerHelperAJAXPage.IsAJAXPage) {
                try {
                    // The stylesheet key includes the skin name, so buttons sharing a skin share
                    // one registration. With the defaults the path is "osbSkins/normal.css".
                    ScriptManagerHelperAJAXPage.RegisterStyleFile(this, "osb_buttons_style_" + SkinStyle, ((PathPrefix.Length > 0) ? PathPrefix : "") + SkinFolder + "/" + SkinStyle + ".css");
                    registerCorrect = true;
                } catch { }
            }
            // Added on each PreRender and given a fixed ID. It is rendered after the table by the
            // child loop in Render.
            hidden = new HiddenField();
            Controls.Add(hidden);
            hidden.ID = "dummy";
		    // Fallback link element, added only when no control with the same skin ID exists on
		    // the page, so several buttons of one skin produce one link.
		    if (!registerCorrect)
                if (ScriptManagerHelper.LocateControl(this.Page, "osb_buttons_style_" + SkinStyle) == null) {
                    myLink link = new myLink();
                    link.ID = "osb_buttons_style_" + SkinStyle;
                    link.Href = ((PathPrefix.Length > 0) ? PathPrefix : "") + SkinFolder + "/" + SkinStyle + ".css";
                    Controls.Add(link);
                }
            // Covers the case where the post data step did not raise the events. The same "1" test
            // on the same form field as LoadPostData decides, and eventRaised prevents a double
            // raise.
            if (Page.IsPostBack && isSubmit && !eventRaised) {
                string val = Page.Request.Form["button_submitted_" + getId()];
                if (val != null && val == "1") {
                    RaisePostDataChangedEvent();
                }
		    }
            ClientScriptManager csm = this.Page.ClientScript;
            // The options carry PostBackUrl, ValidationGroup and CausesValidation into the client
            // postback script. ClientSubmit true makes the reference submit the form itself.
            PostBackOptions postBackOptions = new PostBackOptions(this.hidden);
            postBackOptions.ActionUrl = PostBackUrl;
            postBackOptions.ValidationGroup = ValidationGroup;
            postBackOptions.PerformValidation = CausesValidation;
            postBackOptions.ClientSubmit = true;
            postBackOptions.TrackFocus = false;
            callBackString = csm.GetPostBackEventReference(postBackOptions);
        }
        protected override void Render(HtmlTextWriter output)
        {
            if (ScriptManagerHelperAJAXPage == null)
                ScriptManagerHelperAJAXPage = new ScriptManagerHelperAJAXPage(this);
            if (ScriptManagerHelper == null) ScriptManagerHelper = new ScriptManagerHelper(this);
            // Throws unless the control sits inside a server-side form, which the hidden fields
            // and postback script need.
            Page.VerifyRenderingInServerForm(this);
		    string class_ = "osb_" + SkinStyle;
            string style_ = "display:inline;overflow:visible;";
            if (CommentHeader) output.Write("\n\n<!--  obout SuperButton component  version " + ComponentVersion + "   www.superbutton.example    -->\n\n");            
            // Registered with an empty value on each render. Its name is also passed to the client
            // object, and the server treats a posted value of "1" as a click.
            if (isSubmit) ScriptManagerHelper.RegisterHiddenField("button_submitted_" + getId(), "");
            if (CanBeFocused) output.Write("<a href='JavaScript: void(0);' style='text-decoration: none;'>");
            output.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" id=\"" + getId() + "\" class=\"" + class_ + "\"");
            if (style_.Length > 0) output.Write(" style=\"" + style_ + "\"");
            if (Title.Length > 0) output.Write(" title=\"" + HttpUtility.HtmlAttributeEncode(Title) + "\"");
            // The mouseover handler passes the per-button start function to CheckInitialization;
            // any script error there is swallowed by the try block.
            output.Write(" onMouseOver=\"try{alraRo.CheckInitialization('" + getId() + "',this,window.alraRo_start_" + getId() + ")}catch(ex){}\">");
            output.Write("<tr><td>"); output.Write("<div class=\"" + getStatus() + "\" style=\"overflow:visible;\">"); output.Write("<table class=\"" + getStatus() + "\" border='0' cellspacing='0' cellpadding='0' style=\"overflow:visible;");
            output.Write((Width.Length > 0) ? "width:" + HttpUtility.HtmlAttributeEncode(Width) + ";" : "");
            output.Write((Height.Length > 0) ? "height:" + HttpUtility.HtmlAttributeEncode(Height) + ";" : "");
            output.Write("\">");
            // Skins draw the button from a 3×4 grid of empty cells with classes tr1td1 through
            // tr3td4. The image cell always gets class tr2td2 and the text cell tr2td3, whichever
            // order RightText chooses.
            output.Write("<tr>"); output.Write("<td class='tr1td1'></td>"); output.Write("<td class='tr1td2'></td>"); output.Write("<td class='tr1td3'></td>"); output.Write("<td class='tr1td4'></td>"); output.Write("</tr>"); output.Write("<tr>"); output.Write("<td class='tr2td1'></td>"); output.Write("<td nowrap valign=middle class='tr2td" + ((RightText) ? "2" : "3") + "'");
            // When both image and text are shown, the first cell aligns right and the second
            // aligns left, so they meet in the middle. The 2px padding is always on the image's
            // side facing the text; otherwise each cell is centered.
            if (ImageNormal.Length > 0 && Text.Length > 0) {
                output.Write(" align=\"right\"");
                if (RightText) output.Write(" style=\"padding-right:2px\"");
            }
            else output.Write(" align=\"center\"");
            output.Write(">");
            // The image source here comes from getSrc, so it reflects the Disabled or Activated
            // state at render time. Text is HTML-encoded.
            if (RightText) { if (ImageNormal.Length > 0) { output.Write("<span><img border=\"0\" vspace=\"0\" hspace=\"0\" src=\"" + HttpUtility.HtmlAttributeEncode(getSrc()) + "\""); if (ImageHeight.Length > 0) output.Write(" height=\"" + HttpUtility.HtmlAttributeEncode(ImageHeight) + "\""); if (ImageWidth.Length > 0) output.Write(" width=\"" + HttpUtility.HtmlAttributeEncode(ImageWidth) + "\""); output.Write("></span>"); } } else { if (Text.Length > 0) output.Write("<span>" + HttpUtility.HtmlEncode(Text) + "</span>"); }
            output.Write("</td>");
            output.Write("<td nowrap valign=middle class='tr2td" + ((!RightText) ? "2" : "3") + "'");
            if (ImageNormal.Length > 0 && Text.Length > 0) {
                output.Write(" align=\"left\"");
                if (!RightText) output.Write(" style=\"padding-left:2px\"");
            }
            else output.Write(" align=\"center\"");
            output.Write(">");
            if (!RightText) { if (ImageNormal.Length > 0) { output.Write("<span><img border=\"0\" vspace=\"0\" hspace=\"0\" src=\"" + HttpUtility.HtmlAttributeEncode(getSrc()) + "\""); if (ImageHeight.Length > 0) output.Write(" height=\"" + HttpUtility.HtmlAttributeEncode(ImageHeight) + "\""); if (ImageWidth.Length > 0) output.Write(" width=\"" + HttpUtility.HtmlAttributeEncode(ImageWidth) + "\""); output.Write("></span>"); } } else { if (Text.Length > 0) output.Write("<span>" + HttpUtility.HtmlEncode(Text) + "</span>"); }
            output.Write("</td>"); output.Write("<td class='tr2td4'></td>"); output.Write("</tr>"); output.Write("<tr>"); output.Write("<td class='tr3td1'></td>"); output.Write("<td class='tr3td2'></td>"); output.Write("<td class='tr3td3'></td>"); output.Write("<td class='tr3td4'></td>"); output.Write("</tr>"); output.Write("</table>"); output.Write("</div>"); output.Write("</td></tr></table>");
            if (CanBeFocused) output.Write("</a>");
            // Outputs the children added earlier (the hidden field, and when added, the stylesheet
            // link and the hidden div) after the button table.
            for (int i = 0; i < Controls.Count; i++) Controls[i].RenderControl(output);
            System.Text.StringBuilder jsBuilder = new System.Text.StringBuilder();
            // The start function retries every 100 ms until the alraRo constructor exists, because
            // the script file may load after this startup script runs.
            jsBuilder.Append("window.alraRo_start_" + getId() + " = function(_onHover){");
            jsBuilder.Append("if(typeof alraRo != 'function') ");
            jsBuilder.Append("{window.setTimeout(function(){window.alraRo_start_" + getId() + "(_onHover);},100); return;}");
            // The client variable is named after ID when set, else ClientID. This can differ from
            // getId when UseClientID is true and ID is set.
            jsBuilder.Append("window." + (ID == null ? ClientID : ID) + " = ");
            jsBuilder.Append("new alraRo(\"" + getId() + "\",\"" + ClientID + "\",\"" + this.UniqueID + "\",");
            jsBuilder.Append("[");
            // The five image URLs are sent in a fixed order: normal, hover, pressed, disabled,
            // active. Empty names become null, and JavaScriptStringEncode with true adds the
            // surrounding quotes.
            jsBuilder.Append((ImageNormal.Length > 0) ? HttpUtility.JavaScriptStringEncode(PathPrefix + ImageFolder + "/" + ImageNormal, true) : "null"); jsBuilder.Append(",");
            jsBuilder.Append((ImageHover.Length > 0) ? HttpUtility.JavaScriptStringEncode(PathPrefix + ImageFolder + "/" + ImageHover, true) : "null"); jsBuilder.Append(",");
            jsBuilder.Append((ImagePressed.Length > 0) ? HttpUtility.JavaScriptStringEncode(PathPrefix + ImageFolder + "/" + ImagePressed, true) : "null"); jsBuilder.Append(",");
            jsBuilder.Append((ImageDisabled.Length > 0) ? HttpUtility.JavaScriptStringEncode(PathPrefix + ImageFolder + "/" + ImageDisabled, true) : "null"); jsBuilder.Append(",");
            jsBuilder.Append((ImageActive.Length > 0) ? HttpUtility.JavaScriptStringEncode(PathPrefix + ImageFolder + "/" + ImageActive, true) : "null"); jsBuilder.Append(",");
            jsBuilder.Append((Text.Length > 0) ? HttpUtility.JavaScriptStringEncode(Text, true) : "null");
            // Positional arguments must stay in the order the client constructor expects. Any
            // insertion shifts every later argument.
            jsBuilder.Append("]"); jsBuilder.Append(","); jsBuilder.Append("function(){" + Validate + "}"); jsBuilder.Append(","); jsBuilder.Append("function(event){" + mouseClick + "}"); jsBuilder.Append(","); jsBuilder.Append((groupName.Length > 0) ? HttpUtility.JavaScriptStringEncode(groupName, true) : "null"); jsBuilder.Append(","); jsBuilder.Append("function(event){" + onActive + "}");
            jsBuilder.Append(","); jsBuilder.Append("function(event){" + onUnActive + "}");
            jsBuilder.Append(","); jsBuilder.Append(isSubmit ? "true" : "false");
            jsBuilder.Append(","); jsBuilder.Append((Disabled) ? "true" : "false"); jsBuilder.Append(","); jsBuilder.Append((Activated) ? "true" : "false");
            jsBuilder.Append(","); jsBuilder.Append((Width.Length > 0) ? HttpUtility.JavaScriptStringEncode(Width, true) : "null");
            jsBuilder.Append(","); jsBuilder.Append((Height.Length > 0) ? HttpUtility.JavaScriptStringEncode(Height, true) : "null");
            jsBuilder.Append(","); jsBuilder.Append(RightText ? "true" : "false");
            jsBuilder.Append(","); jsBuilder.Append("_onHover,");
            // bool.ToString gives "True" or "False", so ToLower is needed to produce the
            // JavaScript literals true and false.
            jsBuilder.Append(CausesValidation.ToString().ToLower());
            jsBuilder.Append(",");
            // An empty ValidationGroup or PostBackUrl is still encoded as a quoted empty string,
            // not null, unlike the image and text arguments.
            jsBuilder.Append(HttpUtility.JavaScriptStringEncode(ValidationGroup, true));
            jsBuilder.Append(",");
            jsBuilder.Append(HttpUtility.JavaScriptStringEncode(PostBackUrl, true));
            jsBuilder.Append(",");
            jsBuilder.Append(ScriptManagerHelper.IsAjax.ToString().ToLower());
            jsBuilder.Append(",");
            jsBuilder.Append(ScriptManagerHelper.InUpdatePanel.ToString().ToLower());
            jsBuilder.Append(",");
            jsBuilder.Append("function(){" + this.callBackString + "}");
            jsBuilder.Append(",");
            jsBuilder.Append("\"button_submitted_" + getId() + "\"");
            jsBuilder.Append(");");
            jsBuilder.Append("};");
            // The start function is invoked once right away with false. The mouseover handler can
            // trigger it again through CheckInitialization.
            jsBuilder.Append("window.alraRo_start_" + getId() + "(false);");
            bool registerCorrect = false;
            if (ScriptManagerHelperAJAXPage.IsAJAXPage) {
                try {
                    // The script is keyed by ClientID, so each button registers its own. If the
                    // AJAX registration throws, a plain startup script with script tags is used
                    // instead.
                    ScriptManagerHelperAJAXPage.RegisterScript(this, "Resource_" + this.ClientID, jsBuilder.ToString());
                    registerCorrect = true;
                } catch { }
            }
            if (!registerCorrect) ScriptManagerHelper.RegisterStartupScript("Resource_" + this.ClientID, jsBuilder.ToString(), true);
        }
        #endregion Life Cycle

        #region Event Keys
        /// <summary>
        /// Keys for the Events list. They are compared by object identity, so every instance shares
        /// them and they must not be replaced.
        /// </summary>
        public static readonly object EventOnClick = new object();
        public static readonly object EventOnCommand = new object();
	    #endregion Event Keys
	
		#region Component Version
        /// <summary>
        /// Read once, when the class is first used, from the assembly that contains this class.
        /// Render prints it in the comment header.
        /// </summary>
        public static string ComponentVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
	    #endregion
    }
}
