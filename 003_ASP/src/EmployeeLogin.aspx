<%@ Page Language="C#" AutoEventWireup="false" Inherits="EmployeeLogin" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="WebControlCaptcha" Namespace="WebControlCaptcha" TagPrefix="cc" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Employee Login</title></head>
<body>
    <form id="form1" runat="server">
        <dt:Dialog ID="StaffloginDialog" runat="server" Title="Employee Login" VisibleOnLoad="true">
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
            <asp:Label ID="Label1" runat="server" Text="Login Name" AssociatedControlID="txt_LoginName" />
            <asp:TextBox ID="txt_LoginName" runat="server" /><br />
            <asp:Label ID="Label2" runat="server" Text="Password" AssociatedControlID="Txt_Password" />
            <asp:TextBox ID="Txt_Password" runat="server" TextMode="Password" /><br />
            <cc:CaptchaControl ID="CaptchaControl1" runat="server" /><br />
            <asp:Button ID="Btn_Ok" runat="server" Text="Login" /><br />
            <asp:Label ID="lbl_InValidError" runat="server" ForeColor="Red" />
        </dt:Dialog>
    </form>
</body>
</html>
