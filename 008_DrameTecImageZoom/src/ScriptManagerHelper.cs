/*
 * Sends script and hidden-field registrations either to an AJAX script manager found in the page's
 * Items collection, called through reflection, or to the page's ClientScript manager. The
 * constructor picks the path once: it sets haveSM when the control has a page, then scans
 * Page.Items for a key naming a ScriptManager type and keeps that value and its type. Each
 * Register method and IsInAsyncCallback checks isAjax first, falls back to ClientScript when only
 * a page exists, and does nothing otherwise. A helper built while control.Page is null stays
 * inert.
 */
using System;
using System.Reflection;
using System.Web;
using System.Web.UI;

namespace DrameTec.ImageZoom
{
    /// <summary>
    /// helper class
    /// </summary>
    internal class ScriptManagerHelper
    {
        private Type smType;
        /// <summary>
        /// Set whenever the control has a page, even if no script manager is found; it enables the
        /// ClientScript fallback.
        /// </summary>
        private bool haveSM = false;
        private object AjaxSM = null;
        public bool isAjax = false;
        
        /// <summary>
        /// object constructor
        /// </summary>
        public ScriptManagerHelper(Control control)
        {
            // With no page both flags stay false, so every later call does nothing and
            // IsInAsyncCallback returns false.
            if (control.Page == null)
                return;

            haveSM = true;

            foreach (System.Collections.DictionaryEntry de in control.Page.Items) 
            {
                // Matches on a substring of the key's text, so a ScriptManager from either
                // namespace counts; the break keeps the first match.
                if (de.Key.ToString().IndexOf("Microsoft.Web.UI.ScriptManager") >= 0 || de.Key.ToString().IndexOf("System.Web.UI.ScriptManager") >= 0) 
                {
                    // we have Ajax Toolkit sm, we should wrap everything
                    isAjax = true;
                    AjaxSM = de.Value;
                    smType = AjaxSM.GetType();

                    // For the toolkit subclass, methods are looked up on its base type instead.
                    if (smType.FullName == "AjaxControlToolkit.ToolkitScriptManager")
                        smType = smType.BaseType;

                    break;
                }
            }
        }

        public void RegisterClientScriptInclude(Control control, string key, string url)
        {
            if (isAjax)
            {
                // GetMethod picks the overload by exact parameter types; the control's runtime
                // type is passed as the registering type.
                smType.GetMethod("RegisterClientScriptInclude", new Type[4] { typeof(Control), typeof(Type), typeof(string), typeof(string) }).Invoke(AjaxSM, new object[4] { control, control.GetType(), key, url });
            }
            else if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptInclude(key, url);
            }
        }

        public void RegisterClientScriptResource(Control control, string url)
        {
            if (isAjax)
            {
                smType.GetMethod("RegisterClientScriptResource", new Type[3] { typeof(Control), typeof(Type), typeof(string) }).Invoke(AjaxSM, new object[3] { control, control.GetType(), url });
            }
            else if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptResource(control.GetType(), url);
            }
        }

        public void RegisterStartupScript(Control control, string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {
                smType.GetMethod("RegisterStartupScript", new Type[5] { typeof(Control), typeof(Type), typeof(string), typeof(string), typeof(bool) }).Invoke(AjaxSM, new object[5] { control, control.GetType(), key, script, includeScriptTags });
            }
            else if (haveSM)
            {
                control.Page.ClientScript.RegisterStartupScript(control.GetType(), key, script, includeScriptTags);
            }
        }

        public void RegisterClientScriptBlock(Control control, string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {
                smType.GetMethod("RegisterClientScriptBlock", new Type[5] { typeof(Control), typeof(Type), typeof(string), typeof(string), typeof(bool) }).Invoke(AjaxSM, new object[5] { control, control.GetType(), key, script, includeScriptTags });
            }
            else if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptBlock(control.GetType(), key, script, includeScriptTags);
            }
        }

        public void RegisterHiddenField(Control control, string name, string value)
        {
            if (isAjax)
            {
                // This overload has no Type parameter, unlike the other registrations.
                smType.GetMethod("RegisterHiddenField", new Type[3] { typeof(Control), typeof(string), typeof(string) }).Invoke(AjaxSM, new object[3] { control, name, value });
            }
            else if (haveSM)
            {
                control.Page.ClientScript.RegisterHiddenField(name, value);
            }
        }

        /// <summary>
        /// Whether the page is in an asynchronous postback
        /// </summary>
        public bool IsInAsyncCallback
        {
            get
            {
                if (isAjax)
                {
                    // Reads the property by reflection, turns it into text and parses it back into
                    // a bool.
                    return bool.Parse(smType.GetProperty("IsInAsyncPostBack").GetValue(AjaxSM, null).ToString());
                }

                return false;
            }
        }
    }
}
