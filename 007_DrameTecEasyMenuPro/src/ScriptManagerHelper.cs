using System;
using System.Collections;
using System.Reflection;
using System.Web.UI;

namespace DrameTec.EasyMenu_Pro
{
    /// <summary>
    /// Sends script registration to the page's ASP.NET AJAX ScriptManager when it has one (found
    /// in Page.Items, where the ScriptManager keys itself by typeof(ScriptManager), and called by reflection so
    /// that System.Web.Extensions is not referenced), and otherwise to Page.ClientScript.
    /// </summary>
    internal class ScriptManagerHelper
    {
        private readonly object scriptManager;

        public ScriptManagerHelper(Control control)
        {
            if (control.Page == null)
                return;
            foreach (DictionaryEntry de in control.Page.Items)
            {
                if (de.Key.ToString() == "System.Web.UI.ScriptManager")
                {
                    scriptManager = de.Value;
                    break;
                }
            }
        }

        public bool IsAjax
        {
            get { return scriptManager != null; }
        }

        public bool IsInAsyncCallback
        {
            get { return scriptManager != null && (bool)scriptManager.GetType().GetProperty("IsInAsyncPostBack").GetValue(scriptManager, null); }
        }

        public void RegisterClientScriptInclude(Control control, string key, string url)
        {
            if (scriptManager != null)
                Invoke("RegisterClientScriptInclude", new Type[] { typeof(Control), typeof(Type), typeof(string), typeof(string) },
                    new object[] { control, control.GetType(), key, url });
            else if (control.Page != null)
                control.Page.ClientScript.RegisterClientScriptInclude(control.GetType(), key, url);
        }

        public void RegisterStartupScript(Control control, string key, string script, bool addScriptTags)
        {
            if (scriptManager != null)
                Invoke("RegisterStartupScript", new Type[] { typeof(Control), typeof(Type), typeof(string), typeof(string), typeof(bool) },
                    new object[] { control, control.GetType(), key, script, addScriptTags });
            else if (control.Page != null)
                control.Page.ClientScript.RegisterStartupScript(control.GetType(), key, script, addScriptTags);
        }

        // The static ScriptManager overloads taking the calling control.
        private void Invoke(string name, Type[] types, object[] args)
        {
            MethodInfo m = scriptManager.GetType().GetMethod(name, BindingFlags.Public | BindingFlags.Static, null, types, null);
            m.Invoke(null, args);
        }
    }

    /// <summary>
    /// Tells whether the page derives from DrameTec.oboutAJAXPage, found by name so that no
    /// reference to it is needed.
    /// </summary>
    internal class ScriptManagerHelperAJAXPage
    {
        private readonly bool isAJAXPage;

        public ScriptManagerHelperAJAXPage(Control control)
        {
            if (control.Page == null)
                return;
            for (Type t = control.Page.GetType(); t != null; t = t.BaseType)
            {
                if (t.FullName == "DrameTec.oboutAJAXPage")
                {
                    isAJAXPage = true;
                    break;
                }
            }
        }

        public bool IsAJAXPage
        {
            get { return isAJAXPage; }
        }
    }
}
