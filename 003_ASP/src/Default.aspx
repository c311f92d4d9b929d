<%@ Page Language="C#" AutoEventWireup="false" Inherits="_Default" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Login</title>
    <script type="text/javascript">
        function DisableHistory() { window.history.forward(); }
        function OpenPopUpWindow() { window.open('ForgotPassword.aspx', 'ForgotPassword', 'width=480,height=240'); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <dt:Dialog ID="StaffloginDialog" runat="server" Title="Administrator Login" VisibleOnLoad="true">
            <asp:Label ID="Label1" runat="server" Text="Login Name" AssociatedControlID="txt_LoginName" />
            <asp:TextBox ID="txt_LoginName" runat="server" /><br />
            <asp:Label ID="Label2" runat="server" Text="Password" AssociatedControlID="Txt_Password" />
            <asp:TextBox ID="Txt_Password" runat="server" TextMode="Password" /><br />
            <asp:Button ID="Btn_Ok" runat="server" Text="Login" />
            <asp:LinkButton ID="lnkForgotPasswprd" runat="server" Text="Forgot Password?" /><br />
            <asp:Label ID="lbl_InValidError" runat="server" ForeColor="Red" />
        </dt:Dialog>
        <dt:Dialog ID="wnd_UpdateLicesnseMessageWindow" runat="server" Title="License" Visible="false">
            <asp:Label ID="lbl_DelError" runat="server" Text="Your license key is not valid. Do you want to update your license key?" /><br />
            <asp:Button ID="Btn_LicenseYes" runat="server" Text="Yes" />
        </dt:Dialog>
        <dt:Dialog ID="wnd_EvalutionPeriodMessageWindow" runat="server" Title="Cloud hosting" Visible="false">
            <asp:Label ID="Label3" runat="server" Text="Message" /><br />
            <asp:Label ID="lbl_Evalution" runat="server" /><br />
            <asp:Button ID="btn_EvalutionOk" runat="server" Text="OK" />
        </dt:Dialog>
    </form>
</body>
</html>
