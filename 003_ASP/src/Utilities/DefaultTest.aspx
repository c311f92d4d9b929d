<%@ Page Language="C#" AutoEventWireup="false" Inherits="Utilities_DefaultTest" %>
<%@ Register Assembly="DrameTec.Flyout2" Namespace="DrameTec.Flyout2" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Test</title></head>
<body>
    <form id="form1" runat="server">
        <dt:Flyout ID="Flyout2" runat="server" />
    </form>
</body>
</html>
