/*
 * Renders an image control that carries a hidden zoom overlay, plus the client script that drives
 * it. Render is the entry point and calls the helpers in a fixed order. _registerCss takes the
 * style name from the last segment of StyleFolder, stores it in _style and adds a "<style>ZoomOut"
 * CSS class. _renderImageZoom then reads "<style>.xml" from that folder, so the CSS step must run
 * first. Render registers three startup scripts: a guarded stylesheet link, a guarded include of
 * the embedded imagezoom.js, and a per-control script that builds the client object and registers
 * any non-empty event handlers.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Xml;

[assembly: System.Web.UI.WebResource("DrameTec.ImageZoom.javascript.imagezoom.js", "text/javascript")]

namespace DrameTec.ImageZoom
{
    /// <summary>
    /// At design time, ImageZoomDesigner supplies the markup shown for this control.
    /// </summary>
    [Designer(typeof(ImageZoomDesigner))]
    public class ImageZoom : Image
    {
        /// <summary>
        /// Written into the HTML comment that Render emits before the control's markup.
        /// </summary>
        private string _Version = "1.2.1.0";
        private string _BigImageUrl = "";
        private string _Description = "";
        /// <summary>
        /// The last path segment names the style, so the folder must hold both "&lt;name&gt;.css"
        /// and "&lt;name&gt;.xml".
        /// </summary>
        private string _StyleFolder = "";
        private bool _ShowLoading = true;        
        private ImageZoomEffects _Effect = ImageZoomEffects.Zooming;
        /// <summary>
        /// Base stacking order; the overlay elements use zIndex through zIndex+4.
        /// </summary>
        private int _zIndex = 1000;
        /// <summary>
        /// Passed to the client constructor; a value of 0 or less also drops the background div
        /// from the markup.
        /// </summary>
        private int _BackgroundOpacity = 25;
        private ImageZoomPositions _Position = ImageZoomPositions.SCREEN_CENTER;
        private int _RelativeLeft = 0;
        private int _RelativeTop = 0;
        private int _ZoomTime = 200;
        private int _NumberOfFrames = 15;
        /// <summary>
        /// Each handler string is pasted unquoted into a registerEvent call as a JavaScript
        /// expression; an empty string means no call is emitted.
        /// </summary>
        private string _OnBeforeZoomIn = "";
        private string _OnBeforeZoomOut = "";
        private string _OnZoomIn = "";
        private string _OnZoomOut = "";
        private string _OnBeforeImageClick = "";
        private string _OnImageClick = "";
        private string _OnBeforeBigImageClick = "";
        private string _OnBigImageClick = "";
        private string _OnBeforeBackgroundClick = "";
        private string _OnBackgroundClick = "";
        private string _OnBeforeCloseButtonClick = "";
        private string _OnCloseButtonClick = "";
        /// <summary>
        /// Set by _registerCss and read by _renderImageZoom and by the wrapper div's class, so it
        /// is only valid after _registerCss has run in the current render.
        /// </summary>
        private string _style;

        /// <summary>
        /// For example, "~/styles/blue" gives the style "blue", the stylesheet "&lt;resolved
        /// folder&gt;/blue.css" and the template "~/styles/blue/blue.xml" mapped on the server.
        /// </summary>
        [Description("Gets or sets style folder")]
        public string StyleFolder
        {
            get { return _StyleFolder; }
            set { _StyleFolder = value; }
        }
        [Description("Gets or sets the big image url")]
        public string BigImageUrl
        {
            get { return _BigImageUrl; }
            set { _BigImageUrl = value; }
        }

        [Description(" Gets or sets image description which will be shown in zooming panel")]
        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }

        [Description(" Gets or sets whether loading will be shown while image is being loaded.")]
        public bool ShowLoading
        {
            get { return _ShowLoading; }
            set { _ShowLoading = value; }
        }

        [Description(" Gets or sets z-index of zoom image")]
        public int zIndex
        {
            get { return _zIndex; }
            set { _zIndex = value; }
        }

        [Description(" Gets or sets effect.")]
        public ImageZoomEffects Effect
        {
            get { return _Effect; }
            set { _Effect = value; }
        }

        [Description(" Gets or sets opacity of background")]
        public int BackgroundOpacity
        {
            get { return _BackgroundOpacity; }
            set { _BackgroundOpacity = value; }
        }

        [Description(" Gets or sets zooming time")]
        public int ZoomTime
        {
            get { return _ZoomTime; }
            set { _ZoomTime = value; }
        }

        [Description(" Gets or sets number of frame render")]
        public int NumberOfFrames
        {
            get { return _NumberOfFrames; }
            set { _NumberOfFrames = value; }
        }

        [Description(" Gets or sets position.")]
        public ImageZoomPositions Position
        {
            get { return _Position; }
            set { _Position = value; }
        }

        [Description(" Gets or sets relative left of imagezoom")]
        public int RelativeLeft
        {
            get { return _RelativeLeft; }
            set { _RelativeLeft = value; }
        }

        [Description(" Gets or sets relative top of imagezoom")]
        public int RelativeTop
        {
            get { return _RelativeTop; }
            set { _RelativeTop = value; }
        }

        /// <summary>
        /// The value is JavaScript, not text: "myHandler" on a control whose ClientID is "Image1"
        /// yields "Image1.registerEvent('OnBeforeZoomIn',myHandler);".
        /// </summary>
        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeZoomIn
        {
            get { return _OnBeforeZoomIn; }
            set { _OnBeforeZoomIn = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeZoomOut
        {
            get { return _OnBeforeZoomOut; }
            set { _OnBeforeZoomOut = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnZoomIn
        {
            get { return _OnZoomIn; }
            set { _OnZoomIn = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnZoomOut
        {
            get { return _OnZoomOut; }
            set { _OnZoomOut = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnImageClick
        {
            get { return _OnImageClick; }
            set { _OnImageClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeImageClick
        {
            get { return _OnBeforeImageClick; }
            set { _OnBeforeImageClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBigImageClick
        {
            get { return _OnBigImageClick; }
            set { _OnBigImageClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeBigImageClick
        {
            get { return _OnBeforeBigImageClick; }
            set { _OnBeforeBigImageClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBackgroundClick
        {
            get { return _OnBackgroundClick; }
            set { _OnBackgroundClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeBackgroundClick
        {
            get { return _OnBeforeBackgroundClick; }
            set { _OnBeforeBackgroundClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnCloseButtonClick
        {
            get { return _OnCloseButtonClick; }
            set { _OnCloseButtonClick = value; }
        }

        [Description(" Gets or sets client-side event handle")]
        public string OnBeforeCloseButtonClick
        {
            get { return _OnBeforeCloseButtonClick; }
            set { _OnBeforeCloseButtonClick = value; }
        }

        #region private
        /// <summary>
        /// Derives the style name, tags the image with "&lt;style&gt;ZoomOut" and returns a script
        /// block that writes the stylesheet link; a trailing '/' in StyleFolder would make the
        /// style name empty.
        /// </summary>
        private string _registerCss()
        {
            string[] p = StyleFolder.Split('/');
            _style = p[p.Length - 1];
            // Appends on every call, and Render calls this once per render, before base.Render
            // writes the class attribute.
            this.CssClass = this.CssClass + " " + _style + "ZoomOut";
            // The global flag __<style>ImageZoom makes the link appear once per style per page,
            // even with several controls; the link tag is held percent-escaped and turned back
            // into markup by unescape.
            string cssTemp = "<script type='text/javascript'>if(typeof __{style}ImageZoom =='undefined'){document.write(unescape(\"%3Clink rel='stylesheet' href='{href}.css' /%3E\"));__{style}ImageZoom=1;}</script>";
            string css = cssTemp.Replace("{style}", _style);
            // With StyleFolder "~/styles/blue" in an application at "/app", href becomes
            // "/app/styles/blue/blue.css".
            css = css.Replace("{href}", this.ResolveUrl(StyleFolder) + "/" + _style);
            return css;
        }
        /// <summary>
        /// Builds a script block that includes the client library; the global _libImageZoom flag
        /// keeps it to one include when several controls share a page.
        /// </summary>
        private string _registerScript()
        {
            string jsTemp = "<script type='text/javascript'>if(typeof _libImageZoom=='undefined'){document.write(unescape(\"%3Cscript type='text/javascript' src='{src}'%3E %3C/script%3E\"));_libImageZoom=1;}</script>";

            // The resource name must match the WebResource attribute at the top of the file, or
            // the URL will not resolve to the script.
            string jsSrc = this.Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.ImageZoom.javascript.imagezoom.js");

            string js = jsTemp.Replace("{src}", jsSrc);
            return js;
        }

        //js object		
        private string _startupScript()
        {
            // The client object is a global variable named after ClientID, and its arguments are
            // positional: quoted placeholders become string literals, the rest become numbers.
            string jsTemp = "var {id} = new ImageZoom('{id}','{BigImageUrl}',{showLoading},{BackgroundOpacity},'{Effect}','{StyleFolder}','{Position}',{RelativeTop},{RelativeLeft},{ZoomTime},{NumberOfFrames});";
            string erTemp = "{id}.registerEvent('{eventname}',{eventhandle});";
            string js = jsTemp.Replace("{id}", this.ClientID);
            // JavaScriptStringEncode escapes quotes and backslashes so the resolved URL stays
            // inside its single-quoted literal.
            js = js.Replace("{BigImageUrl}", HttpUtility.JavaScriptStringEncode(this.ResolveUrl(BigImageUrl)));
            // The boolean is sent as 1 or 0, not true or false.
            js = js.Replace("{showLoading}", ShowLoading ? "1" : "0");
            js = js.Replace("{BackgroundOpacity}", this.BackgroundOpacity.ToString());
            // Enum names go out as text through ToString, for example 'Zooming' and
            // 'SCREEN_CENTER'.
            js = js.Replace("{Effect}", this.Effect.ToString());
            js = js.Replace("{StyleFolder}", HttpUtility.JavaScriptStringEncode(this.ResolveUrl(this.StyleFolder)));
            js = js.Replace("{Position}", this.Position.ToString());
            js = js.Replace("{RelativeTop}", this.RelativeTop.ToString());
            js = js.Replace("{RelativeLeft}", this.RelativeLeft.ToString());
            js = js.Replace("{ZoomTime}", this.ZoomTime.ToString());
            js = js.Replace("{NumberOfFrames}", this.NumberOfFrames.ToString());

            // Each block below appends one registerEvent call only when its handler is non-empty,
            // and the calls are emitted in this fixed order after the constructor.
            string er;
            if (this.OnBeforeZoomIn != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeZoomIn");
                er = er.Replace("{eventhandle}", this.OnBeforeZoomIn);
                js += er;
            }
            if (this.OnBeforeZoomOut != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeZoomOut");
                er = er.Replace("{eventhandle}", this.OnBeforeZoomOut);
                js += er;
            }
            if (this.OnZoomIn != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnZoomIn");
                er = er.Replace("{eventhandle}", this.OnZoomIn);
                js += er;
            }
            if (this.OnZoomOut != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnZoomOut");
                er = er.Replace("{eventhandle}", this.OnZoomOut);
                js += er;
            }
            if (this.OnImageClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnImageClick");
                er = er.Replace("{eventhandle}", this.OnImageClick);
                js += er;
            }
            if (this.OnBeforeImageClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeImageClick");
                er = er.Replace("{eventhandle}", this.OnBeforeImageClick);
                js += er;
            }
            if (this.OnBigImageClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBigImageClick");
                er = er.Replace("{eventhandle}", this.OnBigImageClick);
                js += er;
            }
            if (this.OnBeforeBigImageClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeBigImageClick");
                er = er.Replace("{eventhandle}", this.OnBeforeBigImageClick);
                js += er;
            }
            if (this.OnBackgroundClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBackgroundClick");
                er = er.Replace("{eventhandle}", this.OnBackgroundClick);
                js += er;
            }
            if (this.OnBeforeBackgroundClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeBackgroundClick");
                er = er.Replace("{eventhandle}", this.OnBeforeBackgroundClick);
                js += er;
            }
            if (this.OnCloseButtonClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnCloseButtonClick");
                er = er.Replace("{eventhandle}", this.OnCloseButtonClick);
                js += er;
            }
            if (this.OnBeforeCloseButtonClick != "")
            {
                er = erTemp.Replace("{id}", this.ClientID);
                er = er.Replace("{eventname}", "OnBeforeCloseButtonClick");
                er = er.Replace("{eventhandle}", this.OnBeforeCloseButtonClick);
                js += er;
            }
            return js;
        }

        /// <summary>
        /// Builds the hidden overlay markup that is written right after the img tag. Four optional
        /// fragments come from the style's XML file. For a missing element, the indexer yields null
        /// and InnerXml throws; the catch then keeps the default set above.
        /// </summary>
        private string _renderImageZoom()
        {
            // By default the zoom panel holds only the big image, with no description or buttons.
            string defaultZoomPanel = "{BigImage}";
            string defaultLoading = "Loading...";
            string defaultBackground = "";
            string defaultEffectPanel = "";

            // An inline wrapper whose class carries the style name, for example "blueOIZ", so the
            // stylesheet can scope every part.
            string imagezoomTemp = "<div class='{style}OIZ' style='display:inline;'>{loading}{background}{effectpanel}{effectimage}{zoompanel}</div>";
            string zoompanelTemp = "<div id='{id}.zoompanel' class='oizZoomPanel' style='display:none;z-index:{zIndex};'>{tpl_zoompanel}</div>";
            string loadingTemp = "<div id='{id}.loading' class='oizLoading' style='position:absolute;display:none;z-index:{zIndex};'>{tpl_loading}</div>";
            string backgroundTemp = "<div id='{id}.background' class='oizBackground' style='display:none;z-index:{zIndex};'>{tpl_background}</div>";
            string effectpanelTemp = "<div id='{id}.effectpanel' class='oizEffectPanel' style='display:none;position:absolute;z-index:{zIndex};'>{tpl_effectpanel}</div>";
            string bigimageTemp = "<img id='{id}.bigimage' class='oizBigImage' alt=''/>";
            string effectimageTemp = "<img id='{id}.effectimage' class='oizEffectImage' style='display:none;position:absolute;z-index:{zIndex};' alt=''/>";
            string descriptionTemp = "<span class='oizDescription'>{description}</span>";
            string closebuttonTemp = "<a class='oizCloseButton'> </a>";
            string movebuttonTemp = "<a class='oizMoveButton'> </a>";

            string imagezoom;

            XmlDocument doc = new XmlDocument();
            // With no resolver set, external DTDs or entities referenced by the template are not
            // fetched.
            doc.XmlResolver = null;
            // Load sits outside the try blocks, so a missing or malformed template file throws out
            // of Render.
            doc.Load(this.Page.Server.MapPath(this.StyleFolder + "/" + this._style + ".xml"));
            try
            {
                // InnerXml copies the child markup raw, placeholders included, so templates may
                // contain {BigImage}, {Description}, {CloseButton}, {MoveButton} and {zIndex}.
                defaultZoomPanel = doc.GetElementsByTagName("zoompanel")[0].InnerXml;
            }
            catch (Exception e) { };
            try
            {
                defaultLoading = doc.GetElementsByTagName("loading")[0].InnerXml;
            }
            catch (Exception e) { };
            try
            {
                defaultBackground = doc.GetElementsByTagName("background")[0].InnerXml;
            }
            catch (Exception e) { };
            try
            {
                defaultEffectPanel = doc.GetElementsByTagName("effectpanel")[0].InnerXml;
            }
            catch (Exception e) { };

            // The layers stack upward: loading at zIndex, background +1, effect panel +2, effect
            // image +3 and zoom panel +4. With the default 1000, that is 1000 to 1004.
            string loading = loadingTemp.Replace("{id}", this.ClientID);
            loading = loading.Replace("{tpl_loading}", defaultLoading);
            loading = loading.Replace("{zIndex}", this.zIndex.ToString());

            string background = backgroundTemp.Replace("{id}", this.ClientID);
            background = background.Replace("{tpl_background}", defaultBackground);
            background = background.Replace("{zIndex}", (this.zIndex + 1).ToString());

            string effectpanel = effectpanelTemp.Replace("{id}", this.ClientID);
            effectpanel = effectpanel.Replace("{tpl_effectpanel}", defaultEffectPanel);
            effectpanel = effectpanel.Replace("{zIndex}", (this.zIndex + 2).ToString());

            string effectimage = effectimageTemp.Replace("{id}", this.ClientID);
            effectimage = effectimage.Replace("{zIndex}", (this.zIndex + 3).ToString());

            string bigimage = bigimageTemp.Replace("{id}", this.ClientID);

            string zoompanel = zoompanelTemp.Replace("{id}", this.ClientID);
            zoompanel = zoompanel.Replace("{tpl_zoompanel}", defaultZoomPanel);
            // Substitutes the big image after the template is inserted, so {BigImage} can appear
            // anywhere inside it; a placeholder the template omits simply produces nothing.
            zoompanel = zoompanel.Replace("{BigImage}", bigimage);

            // The description is HTML-encoded as plain text, unlike the template fragments, which
            // are inserted as markup.
            string description = descriptionTemp.Replace("{description}", HttpUtility.HtmlEncode(this.Description));
            zoompanel = zoompanel.Replace("{Description}", description);

            zoompanel = zoompanel.Replace("{CloseButton}", closebuttonTemp);
            zoompanel = zoompanel.Replace("{MoveButton}", movebuttonTemp);
            // Runs last, so both the panel's own style and any {zIndex} inside the template get
            // zIndex+4.
            zoompanel = zoompanel.Replace("{zIndex}", (this.zIndex + 4).ToString());

            imagezoom = imagezoomTemp.Replace("{id}", this.ClientID);
            imagezoom = imagezoom.Replace("{style}", _style);
            imagezoom = imagezoom.Replace("{zoompanel}", zoompanel);
            imagezoom = imagezoom.Replace("{loading}", loading);
            // The background div is dropped entirely when the opacity is 0 or negative.
            imagezoom = imagezoom.Replace("{background}", this.BackgroundOpacity > 0 ? background : "");
            imagezoom = imagezoom.Replace("{effectpanel}", effectpanel);
            imagezoom = imagezoom.Replace("{effectimage}", effectimage);

            return imagezoom;
        }
        #endregion
        /// <summary>
        /// Lets the designer draw just the base image, with no overlay markup or script
        /// registration.
        /// </summary>
        public void RenderInDesign(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        /// <summary>
        /// Order matters here. _registerCss must set _style and CssClass before base.Render writes
        /// the img tag and before _renderImageZoom loads the template. The CSS and library blocks
        /// use their own text as keys, so identical blocks from several controls register once,
        /// while the object script is keyed by ClientID.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            ScriptManagerHelper scriptManager = new ScriptManagerHelper(this);

            writer.Write("\n<!--obout ImageZoom version " + _Version + " - www.obout.example -->\n");

            string css = this._registerCss();
            scriptManager.RegisterStartupScript(this, css, css, false);
            // Turns application-relative paths such as "~/img/a.jpg" into client URLs before the
            // img tag is written.
            this.ImageUrl = this.ResolveUrl(this.ImageUrl);
            base.Render(writer);
            // The overlay is written right after the img tag, inside the same output.
            writer.Write(this._renderImageZoom());


            string js = this._registerScript();
            scriptManager.RegisterStartupScript(this, js, js, false);

            string startupScript = "<script type='text/javascript'>" + _startupScript() + "</script>";
            scriptManager.RegisterStartupScript(this, this.ClientID, startupScript, false);
        }

    }
}
