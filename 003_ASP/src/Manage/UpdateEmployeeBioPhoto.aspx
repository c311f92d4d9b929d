<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_UpdateEmployeeBioPhoto" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - Employee Photo</title></head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <h2>Employee Photo</h2>
        <asp:Label ID="lbl_EmployeeName" runat="server" /><br />
        <asp:Image ID="EmployeeBioPhoto" runat="server" AlternateText="No photo" Width="160" /><br />
        <asp:FileUpload ID="fileUploadImg" runat="server" accept="image/*" />
        <asp:Button ID="btnSave" runat="server" Text="Save" />
        <asp:Button ID="btnClearLogo" runat="server" Text="Clear" />
        <asp:HiddenField ID="EmployeeId" runat="server" />
        <p><asp:Label ID="lblError" runat="server" ForeColor="Red" /></p>
    </form>
</body>
</html>
