<%@ Page Language="C#" AutoEventWireup="false" Inherits="WorkerPage" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - Devices</title>
    <script type="text/javascript">
        setTimeout(function () { document.getElementById('btnUpdate').click(); }, 1000 * <%= Session["TimeInterval"] ?? "30" %>);
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>Devices</h2>
        <p>Registered employees <asp:Label ID="lblRegEmployees" runat="server" />,
           active employees <asp:Label ID="lblActiveEmployees" runat="server" />,
           present today <asp:Label ID="lblPrEmployees" runat="server" />,
           online devices <asp:Label ID="lblActDevices" runat="server" />,
           offline devices <asp:Label ID="lblInActDevices" runat="server" /></p>
        <p>Location <asp:DropDownList ID="drp_Location" runat="server" />
           Status <asp:DropDownList ID="drp_Status" runat="server"><asp:ListItem>All</asp:ListItem><asp:ListItem>Online</asp:ListItem><asp:ListItem>Offline</asp:ListItem></asp:DropDownList>
           Refresh every <asp:TextBox ID="txt_Interval" runat="server" Text="30" Columns="3" AutoPostBack="true" /> seconds
           <asp:Button ID="btnUpdate" runat="server" Text="Refresh" /></p>
        <obout:Grid ID="grid_Devices" runat="server" AllowRecordSelection="false" OnRebind="RebindGrid">
            <Columns>
                <obout:Column ID="Column2" DataField="DeviceId" Visible="false" />
                <obout:Column ID="Column4" DataField="DeviceSName" HeaderText="Device" />
                <obout:Column ID="Column3" DataField="DeviceFName" HeaderText="Name" />
                <obout:Column ID="Column7" DataField="SerialNumber" HeaderText="Serial number" />
                <obout:Column ID="Column8" DataField="DeviceLocation" HeaderText="Location" />
                <obout:Column ID="Column11" DataField="IpAddress" HeaderText="IP address" />
                <obout:Column ID="Column9" DataField="LastPing" HeaderText="Last contact" TemplateId="LastPing_Template" />
                <obout:Column ID="Column14" DataField="LastPing" HeaderText="Status" TemplateId="DeviceStatus_Template" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="LastPing_Template"><Template><%# DateTime.Parse(Container.Value).Year < 2000 ? "never" : DateTime.Parse(Container.Value).ToString("yyyy-MM-dd HH:mm:ss") %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="DeviceStatus_Template"><Template><%# DateTime.Parse(Container.Value) >= DateTime.Now.AddMinutes(-5) ? "Online" : "Offline" %></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
    </form>
</body>
</html>
