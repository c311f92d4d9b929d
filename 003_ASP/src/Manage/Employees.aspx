<%@ Page Language="C#" AutoEventWireup="true" Inherits="Manage_Employees" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Employees</title>
    <script type="text/javascript">
        function byId(id) { return document.getElementById(id); }
        function beforeDelete(record) {
            byId('Hdn_EmployeeId').value = record.EmployeeId;
            byId('Hdn_EmployeeCode').value = record.EmployeeCode;
            return confirm('Delete the employee ' + record.EmployeeCode + '?');
        }
        function setDate(prefix, names, value) {
            var d = new Date(value);
            if (!value || isNaN(d)) return;
            byId(prefix + names[0]).value = d.getFullYear();
            byId(prefix + names[1]).value = ('0' + (d.getMonth() + 1)).slice(-2);
            byId(prefix + names[2]).value = ('0' + d.getDate()).slice(-2);
        }
        // Fills the forms with the employee's record (an empty one for a new employee).
        function editEmployee(record) {
            var fields = document.querySelectorAll('[name^="grid_Employees$rec$"]');
            for (var i = 0; i < fields.length; i++) fields[i].value = record[fields[i].name.substring(19)] || '';
            byId('Hdn_EmployeeId').value = record.EmployeeId || '0';
            byId('Hdn_EmployeeCode').value = record.EmployeeCode || '';
            byId('drp_Company').value = record.CompanyId || byId('drp_Company').value;
            byId('drp_Department').value = record.DepartmentId || '0';
            byId('drp_Category').value = record.CategoryId || '0';
            setDate('drp_DOJ', ['Year', 'month', 'day'], record.DOJ); setDate('drp_DOC', ['Year', 'month', 'day'], record.DOC);
            setDate('drp_DOR', ['Year', 'month', 'day'], record.DOR); setDate('drp_DOB', ['Year', 'Month', 'Day'], record.DOB);
            setDate('drp_Start', ['Year', 'month', 'day'], record.DeviceExpiryStartDate); setDate('drp_End', ['Year', 'Month', 'day'], record.DeviceExpiryEndDate);
            return false;
        }
        function setOperation(operation, details) {
            byId('hdn_TypeOfSaveOperation').value = operation;
            byId('hdn_WhichDetails').value = details;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>Employees</h2>
        <asp:HiddenField ID="Hdn_EmployeeId" runat="server" Value="0" />
        <asp:HiddenField ID="Hdn_EmployeeCode" runat="server" />
        <asp:HiddenField ID="hdn_TypeOfSaveOperation" runat="server" />
        <asp:HiddenField ID="hdn_WhichDetails" runat="server" />
        <asp:HiddenField ID="hdn_EmployeePasword" runat="server" />
        <obout:Grid ID="grid_Employees" runat="server" PageSize="50" OnDeleteCommand="DeleteRecord" OnInsertCommand="InsertRecord" OnRebind="RebindGrid"
            OnBeforeClientDelete="beforeDelete" AllowRecordSelection="false">
            <Columns>
                <obout:Column DataField="EmployeeId" Visible="false" />
                <obout:Column DataField="EmployeeCode" HeaderText="Code" />
                <obout:Column DataField="EmployeeName" HeaderText="Name" />
                <obout:Column DataField="EmployeeCodeInDevice" HeaderText="Code in device" />
                <obout:Column DataField="CompanySName" HeaderText="Company" />
                <obout:Column DataField="DepartmentSName" HeaderText="Department" />
                <obout:Column DataField="Designation" HeaderText="Designation" />
                <obout:Column DataField="Status" HeaderText="Status" />
                <obout:Column DataField="DOJ" HeaderText="Joined" DataFormatString="{0:yyyy-MM-dd}" />
                <obout:Column DataField="EmployeeId" TemplateId="Edit_Template" />
                <obout:Column DataField="EmployeeCode" AllowDelete="true" />
                <obout:Column DataField="CompanyId" Visible="false" />
                <obout:Column DataField="DepartmentId" Visible="false" />
                <obout:Column DataField="CategoryId" Visible="false" />
                <obout:Column DataField="Location" Visible="false" />
                <obout:Column DataField="Grade" Visible="false" />
                <obout:Column DataField="Team" Visible="false" />
                <obout:Column DataField="EmployementType" Visible="false" />
                <obout:Column DataField="Gender" Visible="false" />
                <obout:Column DataField="EmployeeRFIDNumber" Visible="false" />
                <obout:Column DataField="EmployeeDevicePassword" Visible="false" />
                <obout:Column DataField="EmployeeDeviceGroup" Visible="false" />
                <obout:Column DataField="Privilege" Visible="false" />
                <obout:Column DataField="DeviceExpiryRule" Visible="false" />
                <obout:Column DataField="DeviceExpiryStartDate" Visible="false" />
                <obout:Column DataField="DeviceExpiryEndDate" Visible="false" />
                <obout:Column DataField="ShiftRoaster" Visible="false" />
                <obout:Column DataField="DOC" Visible="false" />
                <obout:Column DataField="DOR" Visible="false" />
                <obout:Column DataField="DOB" Visible="false" />
                <obout:Column DataField="FatherName" Visible="false" />
                <obout:Column DataField="MotherName" Visible="false" />
                <obout:Column DataField="ContactNo" Visible="false" />
                <obout:Column DataField="eMail" Visible="false" />
                <obout:Column DataField="PlaceOfBirth" Visible="false" />
                <obout:Column DataField="Nomenee1" Visible="false" />
                <obout:Column DataField="Nomenee2" Visible="false" />
                <obout:Column DataField="ResidentialAddress" Visible="false" />
                <obout:Column DataField="PermanentAddress" Visible="false" />
                <obout:Column DataField="BloodGroup" Visible="false" />
                <obout:Column DataField="Remarks" Visible="false" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="Edit_Template"><Template><a href="#" onclick="<%# HttpUtility.HtmlAttributeEncode("return editEmployee(" + new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(System.Linq.Enumerable.ToDictionary(System.Linq.Enumerable.Cast<string>(Container.DataItem.Keys), k => k, k => Convert.ToString(Container.DataItem[k]))) + ")") %>">Edit</a></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
        <p><a href="#" onclick="return editEmployee({})">New employee</a>
            <a id="lnk_EmpDepartmentAndLoginAccessDetails" runat="server" onserverclick="lnk_EmpDepartmentAndLoginAccessDetails_onserverclick">Login and departments of the chosen employee</a></p>
        <h3>Basic details</h3>
        <table>
            <tr><td>Company</td><td><asp:DropDownList ID="drp_Company" runat="server" /></td></tr>
            <tr><td>Department</td><td><asp:DropDownList ID="drp_Department" runat="server" /></td></tr>
            <tr><td>Category</td><td><asp:DropDownList ID="drp_Category" runat="server" /></td></tr>
            <tr><td>Code</td><td><input name="grid_Employees$rec$EmployeeCode" /></td></tr>
            <tr><td>Name</td><td><input name="grid_Employees$rec$EmployeeName" /></td></tr>
            <tr><td>Code in device</td><td><input name="grid_Employees$rec$EmployeeCodeInDevice" /></td></tr>
            <tr><td>Designation</td><td><input name="grid_Employees$rec$Designation" /></td></tr>
            <tr><td>Location</td><td><input name="grid_Employees$rec$Location" /></td></tr>
            <tr><td>Grade</td><td><input name="grid_Employees$rec$Grade" /></td></tr>
            <tr><td>Team</td><td><input name="grid_Employees$rec$Team" /></td></tr>
            <tr><td>Employment type</td><td><input name="grid_Employees$rec$EmployementType" /></td></tr>
            <tr><td>Gender</td><td><input name="grid_Employees$rec$Gender" /></td></tr>
            <tr><td>Status (Working, Resigned)</td><td><input name="grid_Employees$rec$Status" /></td></tr>
            <tr><td>Card</td><td><input name="grid_Employees$rec$EmployeeRFIDNumber" /></td></tr>
            <tr><td>Device password</td><td><input name="grid_Employees$rec$EmployeeDevicePassword" /></td></tr>
            <tr><td>Device group</td><td><input name="grid_Employees$rec$EmployeeDeviceGroup" /></td></tr>
            <tr><td>Privilege</td><td><input name="grid_Employees$rec$Privilege" /></td></tr>
            <tr><td>Device expiry (1 applies)</td><td><input name="grid_Employees$rec$DeviceExpiryRule" /></td></tr>
            <tr><td>Shift roster</td><td><input name="grid_Employees$rec$ShiftRoaster" /></td></tr>
            <tr><td>Joined</td><td><select id="drp_DOJYear" runat="server" /><select id="drp_DOJmonth" runat="server" /><select id="drp_DOJday" runat="server" /></td></tr>
            <tr><td>Confirmed</td><td><select id="drp_DOCYear" runat="server" /><select id="drp_DOCmonth" runat="server" /><select id="drp_DOCday" runat="server" /></td></tr>
            <tr><td>Left (when Resigned)</td><td><select id="drp_DORYear" runat="server" /><select id="drp_DORmonth" runat="server" /><select id="drp_DORday" runat="server" /></td></tr>
            <tr><td>Device expiry from</td><td><select id="drp_StartYear" runat="server" /><select id="drp_Startmonth" runat="server" /><select id="drp_Startday" runat="server" /></td></tr>
            <tr><td>Device expiry to</td><td><select id="drp_EndYear" runat="server" /><select id="drp_EndMonth" runat="server" /><select id="drp_Endday" runat="server" /></td></tr>
        </table>
        <button type="submit" name="grid_Employees$insert" value="1" onclick="setOperation('Save', 'BasicDetails')">Save</button>
        <button type="submit" name="grid_Employees$insert" value="1" onclick="setOperation('AddToDevice', '')">Add to devices</button>
        <button type="submit" name="grid_Employees$insert" value="1" onclick="setOperation('DeleteFromDevice', '')">Delete from devices</button>
        <h3>Other details</h3>
        <table>
            <tr><td>Father</td><td><input name="grid_Employees$rec$FatherName" /></td></tr>
            <tr><td>Mother</td><td><input name="grid_Employees$rec$MotherName" /></td></tr>
            <tr><td>Contact number</td><td><input name="grid_Employees$rec$ContactNo" /></td></tr>
            <tr><td>e-mail</td><td><input name="grid_Employees$rec$eMail" /></td></tr>
            <tr><td>Place of birth</td><td><input name="grid_Employees$rec$PlaceOfBirth" /></td></tr>
            <tr><td>Nominee 1</td><td><input name="grid_Employees$rec$Nomenee1" /></td></tr>
            <tr><td>Nominee 2</td><td><input name="grid_Employees$rec$Nomenee2" /></td></tr>
            <tr><td>Residential address</td><td><input name="grid_Employees$rec$ResidentialAddress" /></td></tr>
            <tr><td>Permanent address</td><td><input name="grid_Employees$rec$PermanentAddress" /></td></tr>
            <tr><td>Blood group</td><td><input name="grid_Employees$rec$BloodGroup" /></td></tr>
            <tr><td>Remarks</td><td><input name="grid_Employees$rec$Remarks" /></td></tr>
            <tr><td>Born</td><td><select id="drp_DOBYear" runat="server" /><select id="drp_DOBMonth" runat="server" /><select id="drp_DOBDay" runat="server" /></td></tr>
        </table>
        <button type="submit" name="grid_Employees$insert" value="1" onclick="setOperation('Save', 'OtherDetails')">Save other details</button>
        <dt:Window ID="wnd_LoginAndDepartmentAccesDeatils" runat="server" Title="Login and department access">
            <asp:Label ID="lbl_EmpDetails" runat="server" /><br />
            Login name <asp:TextBox ID="txt_LoginName" runat="server" />
            <asp:CheckBox ID="chk_ReceiveNotification" runat="server" Text="Receive notifications" /><br />
            Departments <asp:ListBox ID="lst_AvailableField" runat="server" SelectionMode="Multiple" />
            Heads <asp:ListBox ID="lst_exportToCsv" runat="server" SelectionMode="Multiple" />
        </dt:Window>
    </form>
</body>
</html>
