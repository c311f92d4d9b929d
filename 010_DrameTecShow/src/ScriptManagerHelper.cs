/*
 * Routes script and hidden-field registration either to an AJAX script manager found on the page,
 * called through reflection, or to the page's ClientScript. The constructor decides once, by
 * scanning Page.Items for a key naming a ScriptManager type, and stores the manager and the type
 * used for method lookups; every Register method then branches on that result. Without a Page
 * nothing is recorded and every Register call does nothing.
 */
using System;
using System.Collections;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Reflection;
using System.ComponentModel.Design;

namespace DrameTec.Show
{
    internal class ScriptManagerHelper
    {
        /// <summary>
        /// Set whenever the control has a Page, whether or not a script manager is found; it gates
        /// the ClientScript fallback.
        /// </summary>
        private bool haveSM = false;
        private Type smType;
        /// <summary>
        /// The manager instance found in Page.Items; every reflection call is invoked on it.
        /// </summary>
        private object AjaxSM = null;
        private bool isAjax = false;

        public ScriptManagerHelper(Control control)
        {
            // With no Page, all fields keep their defaults and each Register method becomes a
            // no-op.
            if (control.Page == null)
                return;
            haveSM = true;

            // Matching is by substring on the key's text, so either manager namespace is detected;
            // the first match wins and the loop stops.
            foreach (DictionaryEntry de in control.Page.Items)
                if (de.Key.ToString().IndexOf("Microsoft.Web.UI.ScriptManager") >= 0 || de.Key.ToString().IndexOf("System.Web.UI.ScriptManager") >= 0)
                {
                    isAjax = true;
                    AjaxSM = de.Value;
                    smType = AjaxSM.GetType();

                    // For this one subclass name, its base type is used for every later GetMethod
                    // and GetProperty lookup.
                    if (smType.FullName == "AjaxControlToolkit.ToolkitScriptManager")
                        smType = smType.BaseType;

                    break;
                }
        }

        public bool IsAjax
        {
            get
            {
                return isAjax;
            }
        }

        public bool IsInAsyncCallback
        {
            get
            {
                // Reads IsInAsyncPostBack by reflection and converts it through text; returns
                // false without a manager, before any reflection runs.
                return isAjax && bool.Parse(smType.GetProperty("IsInAsyncPostBack").GetValue(AjaxSM, null).ToString());
            }
        }

        /// <summary>
        /// In the manager branch keys are scoped by the control's runtime type, so all instances of
        /// one control class share a registration per key; the ClientScript branch uses the
        /// overload that takes no type.
        /// </summary>
        public void RegisterClientScriptInclude(Control control, string key, string url)
        {
            if (isAjax)
            {
                // GetMethod needs the exact parameter types; if none match it returns null and the
                // Invoke below throws NullReferenceException.
                MethodInfo methodInfo = smType.GetMethod("RegisterClientScriptInclude", new Type[] 
                { 
                    typeof(Control),
                    typeof(Type),
                    typeof(string),
                    typeof(string)
                });

                // Exceptions thrown inside the manager arrive wrapped in
                // TargetInvocationException.
                methodInfo.Invoke(AjaxSM, new object[] 
                { 
                    control,
                    control.GetType(),
                    key,
                    url
                });
            }
            else
            {
                if (haveSM)
                    control.Page.ClientScript.RegisterClientScriptInclude(key, url);
            }
        }
        public void RegisterClientScriptResource(Control control, string url)
        {
            if (isAjax)
            {
                MethodInfo methodInfo = smType.GetMethod("RegisterClientScriptResource", new Type[] 
                { 
                    typeof(Control),
                    typeof(Type),
                    typeof(string)
                });

                methodInfo.Invoke(AjaxSM, new object[] 
                { 
                    control,
                    control.GetType(),
                    url
                });
            }
            else
            {
                if (haveSM)
                    control.Page.ClientScript.RegisterClientScriptResource(control.GetType(), url);
            }
            return;
        }
        /// <summary>
        /// Same branching as above; includeScriptTags is passed unchanged to whichever API runs.
        /// </summary>
        public void RegisterStartupScript(Control control, string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {
                MethodInfo methodInfo = smType.GetMethod("RegisterStartupScript", new Type[] 
                { 
                    typeof(Control),
                    typeof(Type),
                    typeof(string),
                    typeof(string),
                    typeof(bool)
                });

                methodInfo.Invoke(AjaxSM, new object[] 
                { 
                    control,
                    control.GetType(),
                    key,
                    script,
                    includeScriptTags
                });
            }
            else
            {
                if (haveSM)
                    control.Page.ClientScript.RegisterStartupScript(control.GetType(), key, script, includeScriptTags);
            }
            return;
        }
        public void RegisterClientScriptBlock(Control control, string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {
                MethodInfo methodInfo = smType.GetMethod("RegisterClientScriptBlock", new Type[] 
                { 
                    typeof(Control),
                    typeof(Type),
                    typeof(string),
                    typeof(string),
                    typeof(bool)
                });

                methodInfo.Invoke(AjaxSM, new object[] 
                { 
                    control,
                    control.GetType(),
                    key,
                    script,
                    includeScriptTags
                });
            }
            else
            {
                if (haveSM)
                    control.Page.ClientScript.RegisterClientScriptBlock(control.GetType(), key, script, includeScriptTags);
            }
            return;
        }
        /// <summary>
        /// Hidden fields are keyed by name only; neither branch passes a type.
        /// </summary>
        public void RegisterHiddenField(Control control, string name, string value)
        {
            if (isAjax)
            {
                MethodInfo methodInfo = smType.GetMethod("RegisterHiddenField", new Type[] 
                { 
                    typeof(Control),
                    typeof(string),
                    typeof(string)
                });

                methodInfo.Invoke(AjaxSM, new object[] 
                { 
                    control,
                    name,
                    value
                });
            }
            else
            {
                if (haveSM)
                    control.Page.ClientScript.RegisterHiddenField(name, value);
            }
            return;
        }
    }
}
