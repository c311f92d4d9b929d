using System.Web.UI;

// The two files that EasyMenu.Render loads by name through GetWebResourceUrl.
[assembly: WebResource("DrameTec.EasyMenu_Pro.Resources.easy_menu_script.js", "text/javascript")]
[assembly: WebResource("DrameTec.EasyMenu_Pro.Resources.style.css", "text/css")]
