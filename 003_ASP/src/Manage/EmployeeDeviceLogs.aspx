<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_EmployeeDeviceLogs" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<%@ Register Assembly="DrameTec.Flyout2" Namespace="DrameTec.Flyout2" TagPrefix="fly" %>
<%@ Register Assembly="DrameTec.EasyMenu_Pro" Namespace="DrameTec.EasyMenu_Pro" TagPrefix="em" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>eTimeTrackLite - Manual Punches</title>
    <script type="text/javascript">
        function byId(id) { return document.getElementById(id); }
        function beforeDelete(record) {
            byId('hdn_EmployeeManualEntryId').value = record.DeviceLogId;
            byId('hdn_EmployeeCode').value = record.EmployeeCode;
            byId('hdn_LogDateTime').value = record.LogDate;
            return confirm('Delete the punch of ' + record.EmployeeCode + ' at ' + record.LogDate + '?');
        }
        function pad(n) { return ('0' + n).slice(-2); }
        // Fills the approval form with the punch's record; its date and time are shown, not changed.
        function editEntry(record) {
            var d = new Date(record.LogDate), approved = record.IsApproved == '-1';
            byId('hdn_EmployeeManualEntryId').value = record.DeviceLogId;
            byId('hdn_EmployeeId').value = record.EmployeeId;
            byId('hdn_EmployeeCode').value = record.EmployeeCode;
            byId('hdn_EmployeeCodeInDevice').value = record.EmployeeCodeInDevice;
            byId('hdn_LogTableName').value = record.TableName;
            byId('hdn_CreateDate').value = record.CreatedDate;
            byId('hdn_LogDateTime').value = record.LogDate;
            byId('hdn_LastApprovedStatus').value = approved ? 'True' : 'False';
            byId('txt_EmployeeName').value = record.EmployeeCode + ':' + record.EmployeeName;
            byId('drp_yyyyFromDate').value = d.getFullYear(); byId('drp_mmFromDate').value = pad(d.getMonth() + 1); byId('drp_ddFromDate').value = pad(d.getDate());
            byId('drp_HHBeginTime').value = pad(d.getHours()); byId('drp_mmBeginTime').value = pad(d.getMinutes());
            byId('drp_Direcion').value = record.Direction;
            byId('chk_IsApproved').checked = approved;
            byId('txt_ApprovedBy').value = record.ApprovedBy || byId('hdn_LoginEmpName').value;
            byId('txt_Remarks').value = record.Remarks;
            byId('txt_CreatedDate').value = record.CreatedDate;
            byId('Flyout1').style.display = 'block';
            return false;
        }
        // Disabled fields are not posted: the date and time go back as they were shown.
        function enableDate() {
            var ids = ['drp_yyyyFromDate', 'drp_mmFromDate', 'drp_ddFromDate', 'drp_HHBeginTime', 'drp_mmBeginTime'];
            for (var i = 0; i < ids.length; i++) byId(ids[i]).disabled = false;
        }
        function copyBulk() {
            byId('hdn_Remarks').value = byId('txt_Remarks_Bulk').value;
            byId('hdn_ApprovedBy').value = byId('txt_ApprovedBy_Bulk').value;
        }
        function showBulk() { byId('Wnd_UpdateWhcichEmpDetails').style.display = 'block'; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>Manual Punches of My Departments</h2>
        <asp:HiddenField ID="hdn_EmployeeManualEntryId" runat="server" Value="0" />
        <asp:HiddenField ID="hdn_EmployeeId" runat="server" Value="0" />
        <asp:HiddenField ID="hdn_EmployeeName" runat="server" />
        <asp:HiddenField ID="hdn_IsDepartmentHead" runat="server" />
        <asp:HiddenField ID="hdn_DepartmentHeadId" runat="server" />
        <asp:HiddenField ID="hdn_LoginEmpName" runat="server" />
        <asp:HiddenField ID="hdn_LogTableName" runat="server" />
        <asp:HiddenField ID="hdn_EmployeeCodeInDevice" runat="server" />
        <asp:HiddenField ID="hdn_LastApprovedStatus" runat="server" Value="False" />
        <asp:HiddenField ID="hdn_CreateDate" runat="server" />
        <asp:HiddenField ID="hdn_EmployeeCode" runat="server" />
        <asp:HiddenField ID="hdn_LogDateTime" runat="server" />
        <asp:HiddenField ID="hdn_BulkActionValue" runat="server" />
        <asp:HiddenField ID="hdn_Remarks" runat="server" />
        <asp:HiddenField ID="hdn_ApprovedBy" runat="server" />
        <p>
            Device <asp:DropDownList ID="drp_FilterDevice" runat="server" AutoPostBack="true" />
            Month <asp:DropDownList ID="drp_SelectMonth" runat="server">
                <asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
                <asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem>
                <asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
            </asp:DropDownList>
            Year <asp:TextBox ID="txt_Year" runat="server" Columns="4" />
            Status <asp:DropDownList ID="drp_ApprovedStatus" runat="server">
                <asp:ListItem>All</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Not Approved</asp:ListItem>
            </asp:DropDownList>
            <button type="submit" name="Dg_EmployeeLogRecords$page" value="0">Show</button>
            <a href="#" onclick="showBulk(); return false;">Approve or reject the checked punches</a>
        </p>
        <obout:Grid ID="Dg_EmployeeLogRecords" runat="server" PageSize="50" OnDeleteCommand="DeleteRecord" OnInsertCommand="InsertRecord" OnRebind="RebindGrid"
            OnBeforeClientDelete="beforeDelete">
            <Columns>
                <obout:Column ID="Column1" DataField="DeviceLogId" Visible="false" />
                <obout:Column ID="Column2" DataField="EmployeeCode" HeaderText="Code" />
                <obout:Column ID="Column3" DataField="DeviceSName" HeaderText="Device" />
                <obout:Column ID="Column4" DataField="EmployeeName" HeaderText="Name" />
                <obout:Column ID="Column5" DataField="LogDate" HeaderText="Date" TemplateId="TP_FromDateFormat" />
                <obout:Column ID="Column6" DataField="LogDate" HeaderText="Time" TemplateId="TP_FromTimeFormat" />
                <obout:Column ID="Column7" DataField="Direction" HeaderText="Direction" />
                <obout:Column ID="Column8" DataField="IsApproved" HeaderText="Status" TemplateId="tplApprovalStatus" />
                <obout:Column ID="Column9" DataField="ApprovedBy" HeaderText="Approved by" />
                <obout:Column ID="Column10" DataField="Remarks" HeaderText="Remarks" />
                <obout:Column ID="Column11" DataField="FileName" HeaderText="Photo" />
                <obout:Column ID="Column12" DataField="DeviceLogId" TemplateId="tplEditBtn" />
                <obout:Column ID="Column13" DataField="EmployeeCode" AllowDelete="true" />
                <obout:Column ID="Column14" DataField="DeviceId" Visible="false" />
                <obout:Column ID="Column15" DataField="TableName" Visible="false" />
                <obout:Column ID="Column16" DataField="CreatedDate" Visible="false" />
                <obout:Column ID="Column17" DataField="EmployeeId" Visible="false" />
                <obout:Column ID="Column18" DataField="FromDate" Visible="false" />
                <obout:Column ID="Column19" DataField="ToDate" Visible="false" />
                <obout:Column ID="Column20" DataField="EmployeeCodeInDevice" Visible="false" />
                <obout:Column ID="Column21" DataField="WorkCode" Visible="false" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="TP_FromDateFormat"><Template><%# DateTime.Parse(Container.Value).ToString("yyyy-MM-dd") %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="TP_FromTimeFormat"><Template><%# DateTime.Parse(Container.Value).ToString("HH:mm") %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="tplApprovalStatus"><Template><%# Container.Value == "-1" ? "Approved" : "Not Approved" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="tplEditBtn"><Template><a href="#" onclick="<%# HttpUtility.HtmlAttributeEncode("return editEntry(" + new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(System.Linq.Enumerable.ToDictionary(System.Linq.Enumerable.Cast<string>(Container.DataItem.Keys), k => k, k => Convert.ToString(Container.DataItem[k]))) + ")") %>">Edit</a></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
        <em:EasyMenu ID="EasyMenu1" runat="server" AttachTo="Dg_EmployeeLogRecords" Align="Cursor" Width="260">
            <Components>
                <em:MenuItem ID="menuItem1" InnerHtml="Approve or reject the checked punches" OnClientClick="showBulk();" />
                <em:MenuSeparator ID="menuSeparator1" />
            </Components>
        </em:EasyMenu>
        <fly:Flyout ID="Flyout1" runat="server">
            <h3>Punch</h3>
            <asp:TextBox ID="txt_EmployeeName" runat="server" ReadOnly="true" Columns="40" /><br />
            <select id="drp_yyyyFromDate" runat="server" /><select id="drp_mmFromDate" runat="server" /><select id="drp_ddFromDate" runat="server" />
            <asp:DropDownList ID="drp_HHBeginTime" runat="server" />:<asp:DropDownList ID="drp_mmBeginTime" runat="server" />
            <select id="drp_Direcion" runat="server"><option value="in">In</option><option value="out">Out</option></select><br />
            Device <asp:DropDownList ID="drp_DeviceName" runat="server" /> Work code <asp:DropDownList ID="drp_WorkCode" runat="server" /><br />
            <asp:CheckBox ID="chk_IsApproved" runat="server" Text="Approved" /> by <asp:TextBox ID="txt_ApprovedBy" runat="server" /><br />
            Remarks <asp:TextBox ID="txt_Remarks" runat="server" Columns="40" /><br />
            Received <asp:TextBox ID="txt_CreatedDate" runat="server" ReadOnly="true" /> Changed <asp:TextBox ID="txt_ModifiedDate" runat="server" ReadOnly="true" /><br />
            <button type="submit" name="Dg_EmployeeLogRecords$insert" value="1" onclick="enableDate()">Save</button>
            <asp:Label ID="Lbl_InvalidError" runat="server" ForeColor="Red" />
        </fly:Flyout>
        <dt:Window ID="Wnd_UpdateWhcichEmpDetails" runat="server" Title="Approve or reject the checked punches">
            <asp:CheckBox ID="chk_IsApproved_Bulk" runat="server" Text="Approved" /> by <asp:TextBox ID="txt_ApprovedBy_Bulk" runat="server" /><br />
            Remarks <asp:TextBox ID="txt_Remarks_Bulk" runat="server" Columns="40" /><br />
            <asp:Button ID="btn_UpdateSave1" runat="server" Text="Save" OnClientClick="copyBulk();" />
            <asp:Label ID="lbl_UpdateEmpDetailsError" runat="server" ForeColor="Red" />
        </dt:Window>
    </form>
</body>
</html>
