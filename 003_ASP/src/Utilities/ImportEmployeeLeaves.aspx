<%@ Page Language="C#" AutoEventWireup="false" Inherits="Utilities_ImportEmployeeLeaves" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="DrameTec.Flyout2" Namespace="DrameTec.Flyout2" TagPrefix="fly" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - Import Employee Leaves</title></head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="wnd_AddUpdate" runat="server" VisibleOnLoad="true">
            <p>An Excel workbook (.xlsx) whose first sheet has the columns Employee Code, Leave Type Code, Leave Duration
                (Full Day, Half Day, Quarter Day, Three Fourth Day), From Date, To Date, Is Approved (true or false),
                Approved By and Remarks. <asp:LinkButton ID="lnk_FileFormat" runat="server" Text="File format" /></p>
            <asp:FileUpload ID="fleup_Employee" runat="server" />
            <asp:Button ID="btn_OK" runat="server" Text="Import" />
            <input type="button" id="btnDisplayError" runat="server" value="Display Error" style="display:none"
                onclick="document.getElementById('Flyout1').style.display = 'block';" />
            <p><asp:Label ID="lbl_Error" runat="server" /></p>
        </dt:Window>
        <fly:Flyout ID="Flyout1" runat="server">
            <asp:TextBox ID="lbl_DisplayError" runat="server" TextMode="MultiLine" Rows="10" Columns="100" ReadOnly="true" />
        </fly:Flyout>
    </form>
</body>
</html>
