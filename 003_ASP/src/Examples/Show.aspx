<%@ Page Language="C#" %>
<%@ Register Assembly="DrameTec.Show" Namespace="DrameTec.Show" TagPrefix="obs" %>
<%-- 010 Show: three panels (two images and one of HTML) that scroll by every three seconds; the
     changer below pauses, plays, steps and jumps to a panel. --%>
<script runat="server">
    protected void Page_Load(object sender, EventArgs e)
    {
        if (Show1.Panels.Count == 0)
        {
            Show1.AddImagePanel("images/landscape.svg", "Landscape", "", "", false);
            Show1.AddImagePanel("images/harbour.svg", "Harbour", "", "", false);
            Show1.AddHtmlPanel("<div style='padding:20px;font:14px Verdana'><b>An HTML panel</b><br/>Added on the server at " + DateTime.Now.ToString("HH:mm:ss") + ".</div>");
        }
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>Show example</title>
<script type="text/javascript">
    function ob_show_OnPanelChangeEnd(show, from, to) { document.getElementById('Current').innerHTML = to + 1; }
</script>
</head>
<body>
<form id="form1" runat="server">
<h3>Show</h3>
<obs:Show ID="Show1" runat="server" Width="320px" Height="224px" TimeBetweenPanels="3000"
    TransitionType="Scrolling" ScrollDirection="Left" ManualChanger="true" ImagesFitAvailableSize="true">
    <Changer Type="Both" Position="Bottom" ArrowType="Side1" Height="24" />
</obs:Show>
<p>Panel shown: <span id="Current">1</span></p>
</form>
</body>
</html>
