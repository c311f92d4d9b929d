using System.Web.UI;

// The client script that SuperButton loads by name through GetWebResourceUrl (Resources/ClientSide.js).
[assembly: WebResource("DrameTec.AlraRo.Resources.obfus.ClientSide.js", "text/javascript")]
