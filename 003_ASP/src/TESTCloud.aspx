<%@ Page Language="C#" AutoEventWireup="false" Inherits="TESTCloud" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Cloud sign-up</title></head>
<body>
    <form id="form1" runat="server">
        Product type <asp:DropDownList ID="drp_ProductType" runat="server" /><br />
        Company name <asp:TextBox ID="txt_CompanyName" runat="server" /><br />
        Name <asp:TextBox ID="txt_Name" runat="server" /><br />
        Mobile number <asp:TextBox ID="txt_MobileNumber" runat="server" /><br />
        Email <asp:TextBox ID="txt_EmailId" runat="server" /><br />
        Location <asp:TextBox ID="txt_Location" runat="server" /><br />
        Number of devices <asp:TextBox ID="txt_NumberOfDevice" runat="server" /><br />
        Number of users <asp:TextBox ID="txt_NumberOfUsers" runat="server" /><br />
        Type <asp:DropDownList ID="drp_Type" runat="server" /><br />
        <asp:Label ID="lbl_Captcha" runat="server" /><br />
        <asp:Button ID="Button1" runat="server" Text="Submit" />
    </form>
</body>
</html>
