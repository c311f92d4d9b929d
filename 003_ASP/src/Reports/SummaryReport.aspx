<%@ Page Language="C#" AutoEventWireup="true" Inherits="Reports_SummaryReport" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="Microsoft.Reporting.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Summary Report</title>
    <script type="text/javascript">
        function SelectAll(id, on) { var l = document.getElementById(id); for (var i = 0; i < l.options.length; i++) l.options[i].selected = on; return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <dt:Window ID="ReportProtoType" runat="server" VisibleOnLoad="true">
            <table>
                <tr><td>Year (yearly and leave summary)</td><td><asp:DropDownList ID="drp_YearlyFromYear" runat="server" /></td></tr>
                <tr><td>Month (muster roll, Form J, payroll, shift scheduler)</td><td><asp:DropDownList ID="drp_SelectMonth" runat="server" /> <asp:DropDownList ID="drp_SelectYrear" runat="server" /></td></tr>
                <tr><td>Status (employee details)</td><td><asp:DropDownList ID="drp_status" runat="server" /></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterEmployee" runat="server" Text="Filter Employees" /></td>
                    <td>Code <asp:TextBox ID="txt_EmployeeCode" runat="server" /> <asp:CheckBox ID="chk_Exact" runat="server" Text="Exact" />
                        Name <asp:TextBox ID="txt_EmployeeName" runat="server" /><br />
                        Category <asp:DropDownList ID="drp_EmployeeCategory" runat="server" /> Designation <asp:DropDownList ID="drp_EmployeeDesignation" runat="server" />
                        Location <asp:DropDownList ID="drp_EmployeeLocation" runat="server" /> Employment Type <asp:DropDownList ID="drp_EmployeeType" runat="server" /></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterCompany" runat="server" Text="Filter Companies" /></td>
                    <td><asp:ListBox ID="Lst_FilterCompany" runat="server" SelectionMode="Multiple" />
                        <asp:RadioButton ID="rdo_SelectAllCompany" runat="server" GroupName="Company" Text="All" Checked="true" />
                        <asp:RadioButton ID="rdo_DeselectAllCompany" runat="server" GroupName="Company" Text="Selected" />
                        <a href="#" onclick="return SelectAll('Lst_FilterCompany', true);">Select all</a> <a href="#" onclick="return SelectAll('Lst_FilterCompany', false);">Deselect all</a></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterDepartment" runat="server" Text="Filter Departments" /></td>
                    <td><asp:ListBox ID="Lst_FilterDepartment" runat="server" SelectionMode="Multiple" />
                        <asp:RadioButton ID="rdo_SelectAllDepartment" runat="server" GroupName="Department" Text="All" Checked="true" />
                        <asp:RadioButton ID="rdo_DeselectAllDepartment" runat="server" GroupName="Department" Text="Selected" />
                        <a href="#" onclick="return SelectAll('Lst_FilterDepartment', true);">Select all</a> <a href="#" onclick="return SelectAll('Lst_FilterDepartment', false);">Deselect all</a></td></tr>
                <tr><td>Format</td>
                    <td><asp:RadioButtonList ID="rbtn_FileFormat" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="Excel">Excel</asp:ListItem>
                    </asp:RadioButtonList></td></tr>
                <tr><td></td><td><asp:CheckBox ID="chk_ShowCompanyLogo" runat="server" Text="Show Company Logo" /></td></tr>
                <tr><td></td><td><asp:Button ID="btn_GenerateReport" runat="server" Text="Generate" OnClick="btn_GenerateReport_Click" /> <asp:Label ID="lblStatus" runat="server" ForeColor="Red" /></td></tr>
            </table>
        </dt:Window>
        <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
    </form>
</body>
</html>
