<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_DeviceCommands" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>eTimeTrackLite - Device Commands</title>
    <script type="text/javascript">
        function beforeDelete(record) {
            document.getElementById('Hdn_DeviceCommandId').value = record.DeviceCommandId;
            return confirm('Delete the command "' + record.Title + '"?');
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>Device Commands</h2>
        <asp:HiddenField ID="Hdn_DeviceCommandId" runat="server" />
        Device <asp:DropDownList ID="drp_Devices" runat="server" AutoPostBack="true" />
        From <asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" />
        To <asp:DropDownList ID="Drp_ToDateDD" runat="server" /><asp:DropDownList ID="Drp_ToDateMM" runat="server" /><asp:DropDownList ID="Drp_ToDateYYYY" runat="server" />
        <asp:Button ID="btn_Show" runat="server" Text="Show" />
        <obout:Grid ID="Dg_DeviceCommands" runat="server" PageSize="20" OnDeleteCommand="DeleteRecord" OnRebind="RebindGrid" OnBeforeClientDelete="beforeDelete">
            <Columns>
                <obout:Column ID="Id" DataField="DeviceCommandId" Visible="false" />
                <obout:Column ID="Column6" DataField="DeviceSName" HeaderText="Device" />
                <obout:Column ID="Column2" DataField="Title" HeaderText="Command" />
                <obout:Column ID="Column3" DataField="Status" HeaderText="Status" />
                <obout:Column ID="Column4" DataField="CreationDate" HeaderText="Created" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
                <obout:Column ID="Column5" DataField="ExecutionDate" HeaderText="Executed" DataFormatString="{0:yyyy-MM-dd HH:mm:ss}" TemplateId="ExecutionDate_Template" />
                <obout:Column DataField="Title" AllowDelete="true" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="ExecutionDate_Template">
                    <Template><%# Container.Value == "" ? "not yet" : Container.Value %></Template>
                </obout:GridTemplate>
            </Templates>
        </obout:Grid>
        <asp:Button ID="btn_SelectedRecord" runat="server" Text="Delete selected" OnClientClick="return confirm('Delete the selected commands?');" />
    </form>
</body>
</html>
