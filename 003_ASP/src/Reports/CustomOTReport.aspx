<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_CustomOTReport" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="Microsoft.Reporting.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Custom OT Report</title>
    <script type="text/javascript">
        function SelectAll(id, on) { var l = document.getElementById(id); for (var i = 0; i < l.options.length; i++) l.options[i].selected = on; return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="Header1" runat="server" />
        <dt:Window ID="ReportProtoType" runat="server" Title="Custom OT Report" VisibleOnLoad="true">
            <table>
                <tr><td><asp:Label ID="Label3" runat="server" Text="Work Duration" /></td><td>Transaction code <asp:TextBox ID="txt_WorkDurationCode" runat="server" /></td></tr>
                <tr><td>Normal OT</td><td>Multiply by <asp:TextBox ID="txt_NormalOTValue" runat="server" /> Transaction code <asp:TextBox ID="txt_NormalOTCode" runat="server" /></td></tr>
                <tr><td>Holiday OT</td><td>Multiply by <asp:TextBox ID="txt_HolidayOTValue" runat="server" /> Transaction code <asp:TextBox ID="txt_HolidayCode" runat="server" /></td></tr>
                <tr><td>Weekly Off OT</td><td>Multiply by <asp:TextBox ID="txt_WeeklyOffOTValue" runat="server" /> Transaction code <asp:TextBox ID="txt_WeeklyOffCode" runat="server" /></td></tr>
                <tr>
                    <td id="tdSelectMonth" runat="server">From Date</td>
                    <td id="Td1" runat="server"><asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" />
                        <asp:DropDownList ID="drp_SelectMonth" runat="server" Visible="false" /></td>
                </tr>
                <tr>
                    <td id="tdSelectYear" runat="server">To Date</td>
                    <td id="Td2" runat="server"><asp:DropDownList ID="Drp_ToDateDD" runat="server" /><asp:DropDownList ID="Drp_ToDateMM" runat="server" /><asp:DropDownList ID="Drp_ToDateYYYY" runat="server" />
                        <asp:DropDownList ID="drp_SelectYrear" runat="server" Visible="false" /></td>
                </tr>
                <tr><td><asp:Label ID="Label2" runat="server" Text="Group By" /></td>
                    <td><asp:DropDownList ID="drp_GroupOrder" runat="server">
                        <asp:ListItem>Department Wise</asp:ListItem><asp:ListItem>Company Wise</asp:ListItem><asp:ListItem>Category Wise</asp:ListItem>
                    </asp:DropDownList></td></tr>
                <tr id="Tr1" runat="server"><td id="Td3" runat="server"></td><td id="Td4" runat="server"></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterEmployee" runat="server" Text="Filter Employees" /></td>
                    <td>Code <asp:TextBox ID="txt_EmployeeCode" runat="server" /> <asp:CheckBox ID="chk_Exact" runat="server" Text="Exact" />
                        Name <asp:TextBox ID="txt_EmployeeName" runat="server" /><br />
                        Category <asp:DropDownList ID="drp_EmployeeCategory" runat="server" /> Designation <asp:DropDownList ID="drp_EmployeeDesignation" runat="server" />
                        Location <asp:DropDownList ID="drp_EmployeeLocation" runat="server" /> Employment Type <asp:DropDownList ID="drp_EmployeeType" runat="server" /></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterCompany" runat="server" Text="Filter Companies" /></td>
                    <td><asp:ListBox ID="Lst_FilterCompany" runat="server" SelectionMode="Multiple" />
                        <asp:RadioButton ID="rdo_SelectAllCompany" runat="server" GroupName="Company" Text="All" Checked="true" />
                        <asp:RadioButton ID="rdo_DeselectAllCompany" runat="server" GroupName="Company" Text="Selected" />
                        <asp:LinkButton ID="Lnk_SelectAllCompany" runat="server" Text="Select all" OnClientClick="return SelectAll('Lst_FilterCompany', true);" />
                        <asp:LinkButton ID="Lnk_DeSelectAllCompany" runat="server" Text="Deselect all" OnClientClick="return SelectAll('Lst_FilterCompany', false);" /></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterDepartment" runat="server" Text="Filter Departments" /></td>
                    <td><asp:ListBox ID="Lst_FilterDepartment" runat="server" SelectionMode="Multiple" />
                        <asp:RadioButton ID="rdo_SelectAllDepartment" runat="server" GroupName="Department" Text="All" Checked="true" />
                        <asp:RadioButton ID="rdo_DeselectAllDepartment" runat="server" GroupName="Department" Text="Selected" />
                        <asp:LinkButton ID="Lnk_SelectAllDepartment" runat="server" Text="Select all" OnClientClick="return SelectAll('Lst_FilterDepartment', true);" />
                        <asp:LinkButton ID="Lnk_DeSelectAllDepartment" runat="server" Text="Deselect all" OnClientClick="return SelectAll('Lst_FilterDepartment', false);" /></td></tr>
                <tr><td><asp:Label ID="Label1" runat="server" Text="Format" /></td>
                    <td><asp:RadioButtonList ID="rbtn_FileFormat" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="Excel">Excel</asp:ListItem>
                    </asp:RadioButtonList></td></tr>
                <tr><td></td><td><asp:CheckBox ID="chk_RecalculateAttendance" runat="server" Text="Recalculate" /> <asp:CheckBox ID="chk_ShowCompanyLogo" runat="server" Text="Show Company Logo" /></td></tr>
                <tr><td></td><td><asp:Button ID="btn_GenerateReport" runat="server" Text="Generate" /> <asp:Label ID="lblStatus" runat="server" ForeColor="Red" /></td></tr>
            </table>
        </dt:Window>
        <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
    </form>
</body>
</html>
