<%@ Page Language="C#" AutoEventWireup="false" Inherits="PunchMonitor" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Punch Monitor</title></head>
<body>
    <form id="form1" runat="server">
        <h2>Punch Monitor</h2>
    </form>
</body>
</html>
