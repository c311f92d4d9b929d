<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_DailyAttendanceReport" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="Microsoft.Reporting.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>eTimeTrackLite - Daily Attendance Report</title>
    <script type="text/javascript">
        function SelectAll(id, on) { var l = document.getElementById(id); for (var i = 0; i < l.options.length; i++) l.options[i].selected = on; return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="ReportProtoType" runat="server" Title="Daily Attendance Report" VisibleOnLoad="true">
            <table>
                <tr><td>Report Type</td><td><asp:DropDownList ID="drp_ReportType" runat="server" AutoPostBack="true" /></td></tr>
                <tr><td>From Date</td><td><asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" /></td></tr>
                <tr><td>To Date</td><td><asp:DropDownList ID="Drp_ToDateDD" runat="server" /><asp:DropDownList ID="Drp_ToDateMM" runat="server" /><asp:DropDownList ID="Drp_ToDateYYYY" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lbl_GroupBy" runat="server" Text="Group By" /></td>
                    <td><asp:DropDownList ID="drp_GroupOrder" runat="server">
                        <asp:ListItem>Department Wise</asp:ListItem><asp:ListItem>Company Wise</asp:ListItem><asp:ListItem>Category Wise</asp:ListItem>
                    </asp:DropDownList></td></tr>
                <tr><td><asp:CheckBox ID="chk_FilterEmployee" runat="server" Text="Filter Employees" /></td>
                    <td>Code <asp:TextBox ID="txt_EmployeeCode" runat="server" /> <asp:CheckBox ID="chk_Exact" runat="server" Text="Exact" />
                        Name <asp:TextBox ID="txt_EmployeeName" runat="server" /><br />
                        Category <asp:DropDownList ID="drp_EmployeeCategory" runat="server" /> Designation <asp:DropDownList ID="drp_EmployeeDesignation" runat="server" />
                        Location <asp:DropDownList ID="drp_EmployeeLocation" runat="server" /> Employment Type <asp:DropDownList ID="drp_EmployeeType" runat="server" /></td></tr>
                <tr><td><asp:CheckBox ID="chk_SelectStatus" runat="server" Text="Status" /></td>
                    <td><asp:ListBox ID="Lst_SelectStatus" runat="server" SelectionMode="Multiple" /> <asp:CheckBox ID="chk_ContactNo" runat="server" Text="Show Contact No" /></td></tr>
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
                <tr><td><asp:CheckBox ID="chk_FilterShift" runat="server" Text="Filter Shifts" /></td>
                    <td><asp:ListBox ID="Lst_FilterShift" runat="server" SelectionMode="Multiple" />
                        <asp:LinkButton ID="Lnk_SelectAllShift" runat="server" Text="Select all" OnClientClick="return SelectAll('Lst_FilterShift', true);" />
                        <asp:LinkButton ID="Lnk_DeSelectAllShift" runat="server" Text="Deselect all" OnClientClick="return SelectAll('Lst_FilterShift', false);" /></td></tr>
                <tr><td><asp:Label ID="Label1" runat="server" Text="Format" /></td>
                    <td><asp:RadioButtonList ID="rbtn_FileFormat" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="Excel">Excel</asp:ListItem>
                    </asp:RadioButtonList></td></tr>
                <tr><td></td><td><asp:CheckBox ID="chk_RecalculateAttendance" runat="server" Text="Recalculate" /> <asp:CheckBox ID="chk_ShowCompanyLogo" runat="server" Text="Show Company Logo" /></td></tr>
                <tr><td></td><td><asp:Button ID="btn_GenerateReport" runat="server" Text="Generate" /> <asp:Label ID="lblStatus" runat="server" ForeColor="Red" />
                    <asp:Timer ID="ProcessTimer" runat="server" Interval="3000" Enabled="false" /></td></tr>
            </table>
        </dt:Window>
        <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
    </form>
</body>
</html>
