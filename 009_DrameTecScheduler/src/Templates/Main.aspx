<%@ Page Language="C#" AutoEventWireup="true" Inherits="DrameTec.Scheduler.Templates.Main" %>
<%-- The script sits in a PlaceHolder so that the page's own Controls hold no code block:
     ShowExpireMessage adds a Label to Page.Controls. --%>
<!DOCTYPE html>
<html>
<head><title>Scheduler</title></head>
<body>
<asp:PlaceHolder runat="server"><%= EmbededScript %></asp:PlaceHolder>
</body>
</html>
