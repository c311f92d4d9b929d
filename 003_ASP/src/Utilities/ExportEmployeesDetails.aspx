<%@ Page Language="C#" AutoEventWireup="false" Inherits="Utilities_ExportEmployeesDetails" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Export Employees</title></head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="wnd_AddUpdate" runat="server" Title="Export Employees" VisibleOnLoad="true">
            <p><a href="ExportEmployeesDetails.aspx?Id=1">Basic details</a> | <a href="ExportEmployeesDetails.aspx?Id=2">Other details</a></p>
            <asp:RadioButton ID="rdo_Csv" runat="server" GroupName="Format" Text="CSV" Checked="true" />
            <asp:RadioButton ID="rdo_Excel" runat="server" GroupName="Format" Text="Excel (.xlsx)" />
            <asp:Button ID="btn_OK" runat="server" Text="Export" />
            <p><asp:Label ID="lbl_Error" runat="server" /></p>
        </dt:Window>
    </form>
</body>
</html>
