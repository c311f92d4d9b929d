<%@ Page Language="C#" AutoEventWireup="false" Inherits="UploadPhotoToAndroidDevice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Upload Photos To Android Device</title></head>
<body>
    <form id="form1" runat="server">
        <h2>Upload Photos To Android Device</h2>
        <p>Folder on the server (its .jpg, .jpeg, .png and .gif photos, each named by the employee's code in the device)
            <asp:TextBox ID="txt_Path" runat="server" Columns="50" /></p>
        <p>Device Id <asp:TextBox ID="txt_DeviceId" runat="server" Columns="6" />
            <asp:Button ID="btn_Upload" runat="server" Text="Upload" /></p>
        <p><asp:Label ID="lbl_Error" runat="server" /></p>
    </form>
</body>
</html>
