using System.Web.UI;

// The files that Show.Render loads by name through GetWebResourceUrl (Resources/).
[assembly: WebResource("DrameTec.Show.Resources.oboutShow.js", "text/javascript")]
[assembly: WebResource("DrameTec.Show.Resources.pixel.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.play.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.pause.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.arrow_left.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.arrow_right.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.arrow_top.gif", "image/gif")]
[assembly: WebResource("DrameTec.Show.Resources.arrow_bottom.gif", "image/gif")]
