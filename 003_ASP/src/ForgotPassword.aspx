<%@ Page Language="C#" AutoEventWireup="false" Inherits="Admin_ForgotPassword" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Forgot Password</title></head>
<body>
    <form id="form1" runat="server">
        Email Id: <asp:TextBox ID="txt_EmailId" runat="server" />
        <asp:Button ID="btnSave" runat="server" Text="Submit" /><br />
        <asp:Label ID="lblError" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
