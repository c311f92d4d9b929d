/*
 * Detects whether the control's page derives from a specific page class. If it does, script and
 * style registration is forwarded to that page through reflection, or script tag controls are
 * added to the control tree. The constructor walks the page's type chain once and stores the page
 * object and its runtime type. The other methods test IsAJAXPage before acting, and the
 * script-file methods use ScriptManagerHelper.LocateControl to skip keys that are already present.
 */
using System;
using System.Reflection;
using System.Web.UI;
using System.Text.RegularExpressions;

namespace DrameTec.AlraRo
{
    /// <summary>
    /// Detects a page deriving from DrameTec.oboutAJAXPage and forwards script and style
    /// registration to it through reflection. On any other page, every method does nothing.
    /// </summary>
    class ScriptManagerHelperAJAXPage
    {
        System.Type smType;
        object AJAXSM;
        bool isAJAXPage = false;
        bool isCallback = false;
        public bool IsAJAXPage
        {
            get { return isAJAXPage; }
        }

        public bool IsCallback
        {
            get { return isCallback; }
        }


        public ScriptManagerHelperAJAXPage(Control control)
        {

            if (control.Page == null)
            {
                return;
            }


            smType = control.Page.GetType();

            // The walk stops at System.Web.UI.Page, so a page that doesn't derive from the named
            // class leaves isAJAXPage false and smType pointing at Page.
            while (smType.FullName != "System.Web.UI.Page")
            {

                if (smType.FullName == "DrameTec.oboutAJAXPage")
                {
                    isAJAXPage = true;
                    AJAXSM = control.Page;
                    // smType is reset to the page's runtime type so that later GetMethod calls
                    // also find members declared on the derived page class.
                    smType = AJAXSM.GetType();
                    BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;

                    PropertyInfo isCallback = smType.GetProperty("IsCallback", flags);
                    if (isCallback != null)
                    {
                        // Any exception from the getter is swallowed, which leaves IsCallback
                        // false.
                        try
                        {
                            this.isCallback = (bool)isCallback.GetValue(AJAXSM, null);
                        }
                        catch { }
                    }

                    break;
                }
                smType = smType.BaseType;

            }


        }
        public void RegisterScript(Control control, string ScriptKey, string Script)
        {

            // Opening and closing script tags are removed case-insensitively before forwarding, so
            // <script type="text/javascript">f();</script> becomes f();. The stripping runs even
            // when nothing is forwarded.
            string script = Regex.Replace(Script, "<[/]*script([^>])*>", "", RegexOptions.IgnoreCase);

            if (IsAJAXPage)
            {
                smType.GetMethod("RegisterScript", new System.Type[2] { typeof(string), typeof(string) }).Invoke(AJAXSM, new object[2] { ScriptKey, script });

            }

        }


        public void RegisterScriptFile(Control control, string ScriptFileKey, string ScriptFilePath, bool header)
        {

            if (IsAJAXPage)
            {
                Control whereToChek;

                // Without header, the duplicate check covers the whole page tree and the tag goes
                // under this control; with header, the check covers only the head.
                if (!header)
                {
                    whereToChek = control.Page;
                }
                else
                {
                    whereToChek = control.Page.Header;
                }

                if (ScriptManagerHelper.LocateControl(whereToChek, ScriptFileKey) == null)
                {
                    myScriptTag st = new myScriptTag();
                    st.Src = ScriptFilePath;
                    // Setting Src also sets ID to the path, so ID has to be assigned after Src for
                    // the key to become the ID that the duplicate check looks up.
                    st.ID = ScriptFileKey;
                    if (!header)
                    {
                        control.Controls.Add(st);
                    }
                    else
                    {
                        control.Page.Header.Controls.Add(st);
                    }
                }

            }
        }

        public bool IsScriptFile(Control control, string ScriptFileKey)
        {
            if (IsAJAXPage)
            {
                if ((ScriptManagerHelper.LocateControl(control.Page.Header, ScriptFileKey) != null)
                     || (ScriptManagerHelper.LocateControl(control.Page, ScriptFileKey) != null))
                {
                    return true;
                }
            }
            return false;
        }



        public void RegisterStyleFile(Control control, string StyleFileKey, string StyleFilePath)
        {
            if (IsAJAXPage)
            {
                smType.GetMethod("RegisterStyleFile", new System.Type[2] { typeof(string), typeof(string) }).Invoke(AJAXSM, new object[2] { StyleFileKey, StyleFilePath });

            }

        }
    }
}
