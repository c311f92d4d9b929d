<%@ Page Language="C#" AutoEventWireup="true" Inherits="Manage_DeviceList" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Devices</title>
    <script type="text/javascript">
        function beforeDelete(record) {
            document.getElementById('Hdn_DeviceId').value = record.DeviceId;
            document.getElementById('Hdn_DeviceName').value = record.DeviceSName;
            return confirm('Delete the device ' + record.DeviceSName + '?');
        }
        function chooseCommand(list) { document.getElementById('hidSelectedCommand').value = list.value; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>Devices</h2>
        <asp:HiddenField ID="Hdn_DeviceId" runat="server" />
        <asp:HiddenField ID="Hdn_DeviceName" runat="server" />
        <asp:HiddenField ID="hidSelectedCommand" runat="server" />
        <obout:Grid ID="grid_Devices" runat="server" PageSize="50" OnDeleteCommand="DeleteRecord" OnRebind="RebindGrid"
            OnRowDataBound="grid_Devices_RowDataBound" OnBeforeClientDelete="beforeDelete">
            <Columns>
                <obout:Column DataField="DeviceId" Visible="false" />
                <obout:Column DataField="SerialNumber" HeaderText="Serial number" />
                <obout:Column DataField="DeviceSName" HeaderText="Device" />
                <obout:Column DataField="DeviceFName" HeaderText="Name" />
                <obout:Column DataField="DeviceLocation" HeaderText="Location" />
                <obout:Column DataField="FaceDeviceType" HeaderText="Type" />
                <obout:Column DataField="MasterId" HeaderText="Master" />
                <obout:Column DataField="IpAddress" HeaderText="IP address" />
                <obout:Column DataField="LastPing" HeaderText="Last contact" DataFormatString="{0:yyyy-MM-dd HH:mm:ss}" />
                <obout:Column DataField="DeviceSName" AllowDelete="true" />
            </Columns>
        </obout:Grid>
        <p>
            Command
            <select onchange="chooseCommand(this)">
                <option value="">-- choose --</option>
                <option>Clear Logs From Device</option><option>Reset Transaction Stamp</option><option>Reset OpStamp</option>
                <option>Reset AttPhoto Stamp</option><option>Restart Device</option><option>Unlock Door</option>
                <option>Get All Users</option><option>Delete All Users</option><option>Delete All Logs</option>
                <option>Upload Users To Device</option><option>Delete Users From Device</option>
                <option>Block Users From Device</option><option>UnBlock Users From Device</option>
                <option>Change IpAddress</option><option>Change CardKey</option><option>Change WebServerIP</option>
                <option>Enroll User FP</option>
            </select>
            for <asp:CheckBox ID="chkSelected" runat="server" Text="the checked devices" /> <asp:CheckBox ID="chkAll" runat="server" Text="all devices" />
            <asp:Button ID="btnOk" runat="server" Text="Apply" OnClick="btnOk_Click" />
        </p>
        <p>
            New IP address, card key or server address <asp:TextBox ID="txt_ChangeIpAddress" runat="server" />
            <asp:Button ID="btnChangeOk" runat="server" Text="Change" OnClick="btnChangeOk_Click" />
        </p>
        <p>
            Enroll fingerprint: user code <asp:TextBox ID="txtDeviceCode" runat="server" Columns="8" />
            finger <asp:TextBox ID="txtFingerId" runat="server" Columns="2" />
            <asp:CheckBox ID="chkOverwrite" runat="server" Text="overwrite" />
            <asp:Button ID="btnEnrollOk" runat="server" Text="Enroll" OnClick="btnEnrollOk_Click" />
        </p>
    </form>
</body>
</html>
