<%@ Page Language="C#" AutoEventWireup="false" Inherits="LicenseKeyViolation" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite</title></head>
<body>
    <form id="form1" runat="server">
        <dt:Window ID="UserPermissionsWindow" runat="server" Title="Permission" VisibleOnLoad="true">
            <asp:Label ID="lblPermission" runat="server" Text="Your license key does not allow this: the number of employees or devices is over its limit, or it has expired. Please update your license key." />
        </dt:Window>
    </form>
</body>
</html>
