<%@ Page Language="C#" AutoEventWireup="false" Inherits="Admin_ResetPassword" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Reset Password</title></head>
<body>
    <form id="form1" runat="server">
        New Password: <asp:TextBox ID="txt_NewPassword" runat="server" TextMode="Password" /><br />
        Confirm Password: <asp:TextBox ID="txt_ConfirmPassword" runat="server" TextMode="Password" /><br />
        <asp:Button ID="btnSave" runat="server" Text="Submit" /><br />
        <asp:Label ID="lblError" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
