<%@ Page Language="C#" %>
<%@ Register Assembly="DrameTec.ImageZoom" Namespace="DrameTec.ImageZoom" TagPrefix="iz" %>
<%-- 008 ImageZoom: click a thumbnail to zoom its big image in; click the big image, the close
     button or the background to zoom it out. --%>
<!DOCTYPE html>
<html>
<head runat="server"><title>ImageZoom example</title></head>
<body>
<form id="form1" runat="server">
<h3>ImageZoom</h3>
<iz:ImageZoom ID="Zoom1" runat="server" ImageUrl="~/Examples/images/landscape.svg" Width="160" Height="100"
    BigImageUrl="~/Examples/images/landscape.svg" StyleFolder="~/Examples/styles/plain"
    Description="A landscape (zooms from the thumbnail to the screen's centre)"
    OnZoomIn="function(z){document.getElementById('State').innerHTML='zoomed in: '+z.id;}"
    OnZoomOut="function(z){document.getElementById('State').innerHTML='zoomed out: '+z.id;}" />
<iz:ImageZoom ID="Zoom2" runat="server" ImageUrl="~/Examples/images/harbour.svg" Width="160" Height="100"
    BigImageUrl="~/Examples/images/harbour.svg" StyleFolder="~/Examples/styles/plain" Effect="Fading"
    Position="IMAGE_CENTER" BackgroundOpacity="0" Description="A harbour (fades in over the thumbnail)"
    OnZoomIn="function(z){document.getElementById('State').innerHTML='zoomed in: '+z.id;}"
    OnZoomOut="function(z){document.getElementById('State').innerHTML='zoomed out: '+z.id;}" />
<p>State: <span id="State"></span></p>
</form>
</body>
</html>
