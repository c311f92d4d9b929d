<%@ Page Language="C#" AutoEventWireup="false" Inherits="Utilities_ImportEmployeeBioPhoto" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="DrameTec.Flyout2" Namespace="DrameTec.Flyout2" TagPrefix="fly" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - Import Employee Bio Photos</title></head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="wnd_EmployeeBioPhoto" runat="server" Title="Import Employee Bio Photos" VisibleOnLoad="true">
            <p>Choose the photos (.bmp, .gif, .jpg, .jpeg, .jpe, .png, under 1000 KB), each named by its employee's code, e.g. E1001.jpg.</p>
            <asp:FileUpload ID="fileup_Employee" runat="server" />
            <asp:Button ID="btn_OK" runat="server" Text="Import" />
            <input type="button" id="btnDisplayError" runat="server" value="Display Error" style="display:none"
                onclick="document.getElementById('Flyout1').style.display = 'block';" />
        </dt:Window>
        <fly:Flyout ID="Flyout1" runat="server">
            <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="true" />
        </fly:Flyout>
    </form>
</body>
</html>
