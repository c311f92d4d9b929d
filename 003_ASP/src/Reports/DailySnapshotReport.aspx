<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_DailySnapshotReport" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="Microsoft.Reporting.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>eTimeTrackLite - Daily Snapshot Report</title>
    <script type="text/javascript">
        function SelectAll(id, on) { var l = document.getElementById(id); for (var i = 0; i < l.options.length; i++) l.options[i].selected = on; return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="ReportProtoType" runat="server" Title="Daily Snapshot Report" VisibleOnLoad="true">
            <table>
                <tr><td>Report Type</td><td><asp:DropDownList ID="drp_ReportType" runat="server" /></td></tr>
                <tr><td>From Date</td><td><asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" /></td></tr>
                <tr><td><asp:Label ID="Label2" runat="server" Text="To Date" /></td><td><asp:DropDownList ID="Drp_ToDateDD" runat="server" /><asp:DropDownList ID="Drp_ToDateMM" runat="server" /><asp:DropDownList ID="Drp_ToDateYYYY" runat="server" /></td></tr>
                <tr><td>Between</td><td><asp:DropDownList ID="drp_StartHour" runat="server" />:<asp:DropDownList ID="drp_StartMinuts" runat="server" /> to <asp:DropDownList ID="drp_EndHour" runat="server" />:<asp:DropDownList ID="drp_EndMinuts" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lbl_GroupBy" runat="server" Text="Group By" /></td>
                    <td><asp:DropDownList ID="drp_GroupOrder" runat="server">
                        <asp:ListItem>Department Wise</asp:ListItem><asp:ListItem>Company Wise</asp:ListItem><asp:ListItem>Category Wise</asp:ListItem>
                    </asp:DropDownList></td></tr>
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
