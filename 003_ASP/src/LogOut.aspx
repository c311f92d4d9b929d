<%@ Page Language="C#" AutoEventWireup="false" Inherits="LogOut" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>eTimeTrackLite - Logged out</title>
    <script type="text/javascript">
        function DisableHistory() { window.history.forward(); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <p>You have been logged out. <a href="Default.aspx">Log in again</a></p>
    </form>
</body>
</html>
