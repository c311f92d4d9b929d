/*
 * Routes script, hidden-field and script-block registration for one control, either to an Ajax
 * script manager found in the page's Items (through reflection) or to the page's ClientScript
 * manager. The constructor does all detection once. It records whether the control has a page,
 * looks for the script manager entry, reads that manager's IsInAsyncPostBack value and checks
 * whether an ancestor is an update panel. Every Register method then branches on those stored
 * flags, and does nothing if the control had no page at construction. LocateControl is a shared
 * recursive search that the hidden-field path and ScriptManagerHelperAJAXPage use to avoid adding
 * duplicates.
 */
using System.Reflection;
using System.Web.UI;

namespace DrameTec.AlraRo
{
    class ScriptManagerHelper
    {

        /// <summary>
        /// Set to true whenever the control has a page at construction, whether or not a script
        /// manager is found; it guards every ClientScript fallback.
        /// </summary>
        bool haveSM = false;
        /// <summary>
        /// The reflection lookups use this type, which may be the base type of the stored manager
        /// rather than its own type.
        /// </summary>
        System.Type smType;
        object AjaxSM;
        bool isAjax = false;
        bool inUpdatePanel = false;
        Control control;
        bool isInAsyncPostBack = false;

        public bool IsAjax
        {
            get { return isAjax; }
        }

        public bool InUpdatePanel
        {
            get { return inUpdatePanel; }
        }
        public bool IsInAsyncPostBack
        {
            get { return isInAsyncPostBack; }
        }

        public ScriptManagerHelper(Control control)
        {

            this.control = control;

            if (control.Page == null)
            {
                return;
            }
            else
            {
                haveSM = true;
            }

            // Keys are matched by substring, so any key whose text contains either type name
            // counts; only the first matching entry is used.
            foreach (System.Collections.DictionaryEntry c in control.Page.Items)
            {
                if (c.Key.ToString().IndexOf("Microsoft.Web.UI.ScriptManager") >= 0 || c.Key.ToString().IndexOf("System.Web.UI.ScriptManager") >= 0)
                {
                    isAjax = true;
                    AjaxSM = c.Value;
                    smType = AjaxSM.GetType();

                    // For this manager the lookups go to its base type, so the GetMethod calls
                    // with exact parameter lists resolve against the base class.
                    if(smType.FullName == "AjaxControlToolkit.ToolkitScriptManager")
                    {
                        smType = smType.BaseType;
                    }

                    BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;

                    // The value is read through reflection, so no compile-time reference to an
                    // Ajax assembly is needed; if the property is missing, the flag stays false.
                    PropertyInfo IsInAsyncPostBack = smType.GetProperty("IsInAsyncPostBack", flags);
                    if (IsInAsyncPostBack != null)
                    {
                        this.isInAsyncPostBack = (bool)IsInAsyncPostBack.GetValue(AjaxSM, null);
                    }

                    // Walks the ancestors up to the page and matches any type name that contains
                    // updatepanel in lower case, so a derived panel type also counts.
                    for (Control p = control.Parent; p != control.Page; p = p.Parent)
                    {
                        string t = p.GetType().ToString().ToLower();
                        if (t.IndexOf("updatepanel") >= 0)
                        {
                            inUpdatePanel = true;
                            // The goto leaves both the ancestor walk and the Items loop at once;
                            // the break below ends the Items loop when no panel ancestor was
                            // found.
                            goto breakit;
                        }
                    }

                    break;
                }
            }
        breakit:
            ;
        }


        public void RegisterClientScriptInclude(string key, string url)
        {
            if (isAjax)
            {
                // Each Ajax call passes the control and its runtime type, so keys are scoped to
                // the control's type, as in the ClientScript fallback.
                smType.GetMethod("RegisterClientScriptInclude", new System.Type[4] { typeof(Control), typeof(System.Type), typeof(string), typeof(string) }).Invoke(AjaxSM, new object[4] { control, control.GetType(), key, url });
                return;
            }
            if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptInclude(key, url);
            }
        }


        public void RegisterClientScriptResource(string url)
        {
            if (isAjax)
            {
                smType.GetMethod("RegisterClientScriptResource", new System.Type[3] { typeof(Control), typeof(System.Type), typeof(string) }).Invoke(AjaxSM, new object[3] { control, control.GetType(), url });
                return;
            }
            if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptResource(control.GetType(), url);
            }
        }


        public void RegisterStartupScript(string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {

                smType.GetMethod("RegisterStartupScript", new System.Type[5] { typeof(Control), typeof(System.Type), typeof(string), typeof(string), typeof(bool) }).Invoke(AjaxSM, new object[5] { control, control.GetType(), key, script, includeScriptTags });
                return;
            }
            if (haveSM)
            {
                control.Page.ClientScript.RegisterStartupScript(control.GetType(), key, script, includeScriptTags);
            }
        }


        public void RegisterStartupScript(string key, string script)
        {
            RegisterStartupScript(key, script, false);
        }


        public void RegisterClientScriptBlock(string key, string script, bool includeScriptTags)
        {
            if (isAjax)
            {

                smType.GetMethod("RegisterClientScriptBlock", new System.Type[5] { typeof(Control), typeof(System.Type), typeof(string), typeof(string), typeof(bool) }).Invoke(AjaxSM, new object[5] { control, control.GetType(), key, script, includeScriptTags });
                return;
            }
            if (haveSM)
            {
                control.Page.ClientScript.RegisterClientScriptBlock(control.GetType(), key, script, includeScriptTags);
            }
        }


        public void RegisterOnSubmitStatement(string key, string script)
        {
            if (isAjax)
            {

                smType.GetMethod("RegisterOnSubmitStatement", new System.Type[4] { typeof(Control), typeof(System.Type), typeof(string), typeof(string) }).Invoke(AjaxSM, new object[4] { control, control.GetType(), key, script });
                return;
            }
            if (haveSM)
            {
                control.Page.ClientScript.RegisterOnSubmitStatement(control.GetType(), key, script);
            }
        }



        public void RegisterClientScriptBlock(string key, string script)
        {
            RegisterClientScriptBlock(key, script, false);
        }

        /// <summary>
        /// Always false once a script manager was detected, because those registrations are not
        /// checked; also false when the control has no page.
        /// </summary>
        public bool IsClientScriptBlockRegistered(string key)
        {
            if (isAjax) return false;
            return haveSM && control.Page.ClientScript.IsClientScriptBlockRegistered(control.GetType(), key);
        }


        public bool IsStartupScriptRegistered(string key)
        {
            if (isAjax) return false;
            return haveSM && control.Page.ClientScript.IsStartupScriptRegistered(control.GetType(), key);
        }


        public void RegisterHiddenField(string name, string value)
        {
            if (isAjax)
            {
                smType.GetMethod("RegisterHiddenField", new System.Type[3] { typeof(Control), typeof(string), typeof(string) }).Invoke(AjaxSM, new object[3] { control, name, value });
                return;
            }

            if (haveSM)
            {
                // On this path the control must be a SuperButton, or the cast throws
                // InvalidCastException.
                SuperButton sbtn = (SuperButton)control;              
                if (sbtn.ScriptManagerHelperAJAXPage.IsAJAXPage)
                {
                    // The whole page tree is searched for a control whose ID equals the field
                    // name, so a second call with the same name adds nothing. The new input
                    // becomes a child of this control and renders where the control does.
                    if (LocateControl(control.Page, name) == null)
                    {
 
                        myHiddenInput hi = new myHiddenInput();
                        hi.Name = name;
                        hi.Value = value;
                        control.Controls.Add(hi);
                    }
                }
                else {
                    control.Page.ClientScript.RegisterHiddenField(name, value);
                }
            }
        }

        /// <summary>
        /// Depth-first, pre-order search in which each child is tested before its own subtree and
        /// the first match wins. For a page holding form &gt; div with ID a, a search for a tests
        /// form, recurses into form and returns the div. A null parent or no match gives null.
        /// </summary>
        internal static Control LocateControl(Control parent, string id)
        {
            if (parent != null)
            {
                foreach (Control c in parent.Controls)
                {
                    if (c.ID == id)
                    {
                        return c;
                    }

                    Control target = LocateControl(c, id);
                    if (target != null)
                    {
                        return target;
                    }
                }
            }

            return null;
        }
    }
}
