<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_LogRecords" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="Microsoft.Reporting.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Log Records</title>
    <script type="text/javascript">
        function SelectAll(id, on) { var l = document.getElementById(id); for (var i = 0; i < l.options.length; i++) l.options[i].selected = on; return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <dt:Window ID="ReportProtoType" runat="server" Title="Log Records" VisibleOnLoad="true">
            <table>
                <tr><td>Report Type</td><td><asp:DropDownList ID="drp_ReportType" runat="server" AutoPostBack="true" /></td></tr>
                <tr><td>From Date</td><td><asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" /></td></tr>
                <tr><td><asp:Label ID="Label2" runat="server" Text="To Date" /></td><td><asp:DropDownList ID="Drp_ToDateDD" runat="server" /><asp:DropDownList ID="Drp_ToDateMM" runat="server" /><asp:DropDownList ID="Drp_ToDateYYYY" runat="server" /></td></tr>
                <tr><td id="trTimeDetails" runat="server">Between <asp:DropDownList ID="drp_StartHour" runat="server" />:<asp:DropDownList ID="drp_StartMinuts" runat="server" /> to <asp:DropDownList ID="drp_EndHour" runat="server" />:<asp:DropDownList ID="drp_EndMinuts" runat="server" /></td></tr>
                <tr id="tr_Covid" runat="server"><td>Temperature</td>
                    <td><asp:DropDownList ID="ddl_TempFrom" runat="server"><asp:ListItem>34</asp:ListItem><asp:ListItem>34.5</asp:ListItem><asp:ListItem>35</asp:ListItem><asp:ListItem>35.5</asp:ListItem><asp:ListItem>36</asp:ListItem><asp:ListItem>36.5</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>37.5</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>38.5</asp:ListItem><asp:ListItem>39</asp:ListItem><asp:ListItem>39.5</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>40.5</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>41.5</asp:ListItem><asp:ListItem>42</asp:ListItem></asp:DropDownList> to <asp:DropDownList ID="ddl_TempTo" runat="server"><asp:ListItem>34</asp:ListItem><asp:ListItem>34.5</asp:ListItem><asp:ListItem>35</asp:ListItem><asp:ListItem>35.5</asp:ListItem><asp:ListItem>36</asp:ListItem><asp:ListItem>36.5</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>37.5</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>38.5</asp:ListItem><asp:ListItem>39</asp:ListItem><asp:ListItem>39.5</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>40.5</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>41.5</asp:ListItem><asp:ListItem Selected="True">42</asp:ListItem></asp:DropDownList>
                        Mask <asp:DropDownList ID="ddl_Mask" runat="server"><asp:ListItem>ALL</asp:ListItem><asp:ListItem>ON</asp:ListItem><asp:ListItem>OFF</asp:ListItem></asp:DropDownList></td></tr>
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
                <tr><td><asp:CheckBox ID="chk_FilterDevice" runat="server" Text="Filter Devices" /></td>
                    <td><asp:ListBox ID="Lst_FilterDevice" runat="server" SelectionMode="Multiple" />
                        <asp:LinkButton ID="Lnk_SelectAllDevice" runat="server" Text="Select all" OnClientClick="return SelectAll('Lst_FilterDevice', true);" />
                        <asp:LinkButton ID="Lnk_DeSelectAllDevice" runat="server" Text="Deselect all" OnClientClick="return SelectAll('Lst_FilterDevice', false);" /></td></tr>
                <tr><td><asp:Label ID="Label1" runat="server" Text="Format" /></td>
                    <td><asp:RadioButtonList ID="rbtn_FileFormat" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="PDF" Selected="True">PDF</asp:ListItem><asp:ListItem Value="Excel">Excel</asp:ListItem>
                    </asp:RadioButtonList></td></tr>
                <tr><td></td><td><asp:CheckBox ID="chk_ShowAttPhoto" runat="server" Text="Show Attendance Photo" /> <asp:CheckBox ID="chk_ShowCompanyLogo" runat="server" Text="Show Company Logo" /></td></tr>
                <tr><td></td><td><asp:Button ID="btn_GenerateReport" runat="server" Text="Generate" /> <asp:Label ID="lblStatus" runat="server" ForeColor="Red" /></td></tr>
            </table>
        </dt:Window>
        <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
    </form>
</body>
</html>
