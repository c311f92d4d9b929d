<%@ Page Language="C#" AutoEventWireup="false" Inherits="UserPermissions" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite</title></head>
<body>
    <form id="form1" runat="server">
        <dt:Window ID="UserPermissionsWindow" runat="server" Title="Permission" VisibleOnLoad="true">
            <asp:Label ID="lblPermission" runat="server" Text="You don't have permission to access this page." />
        </dt:Window>
    </form>
</body>
</html>
