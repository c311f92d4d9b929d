<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_Covid19DeviceLogList" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - COVID-19 Punches</title></head>
<body>
    <form id="form1" runat="server">
        <h2>COVID-19 Punches</h2>
        <p>Users <asp:DropDownList ID="ddl_Users" runat="server"><asp:ListItem>All</asp:ListItem><asp:ListItem>Registered</asp:ListItem><asp:ListItem>UnRegistered</asp:ListItem></asp:DropDownList>
           Device <asp:DropDownList ID="drp_Devices" runat="server" />
           Sort by <asp:DropDownList ID="ddlSortBy" runat="server">
               <asp:ListItem Text="Time" Value="LogDate" /><asp:ListItem Text="User" Value="UserId" /><asp:ListItem Text="Temperature" Value="BodyTemperature" /><asp:ListItem Text="Device" Value="DeviceSName" />
           </asp:DropDownList>
           <asp:DropDownList ID="ddlSortOrder" runat="server"><asp:ListItem>desc</asp:ListItem><asp:ListItem>asc</asp:ListItem></asp:DropDownList>
           Rows a page <asp:TextBox ID="txtPageSize" runat="server" Text="10" Columns="3" />
           <asp:Button ID="btnGo" runat="server" Text="Show" />
           <asp:Label ID="lblError" runat="server" ForeColor="Red" /></p>
        <obout:Grid ID="DG_DeviceLogRecords" runat="server" AllowRecordSelection="false">
            <Columns>
                <obout:Column ID="Id" DataField="DeviceLogId" Visible="false" />
                <obout:Column ID="DownloadDate" DataField="DownloadDate" Visible="false" />
                <obout:Column ID="DeviceId" DataField="DeviceId" Visible="false" />
                <obout:Column ID="UserId" DataField="UserId" HeaderText="User" />
                <obout:Column ID="LogDate" DataField="LogDate" HeaderText="Time" DataFormatString="{0:yyyy-MM-dd HH:mm:ss}" />
                <obout:Column ID="DeviceSName" DataField="DeviceSName" HeaderText="Device" />
                <obout:Column ID="DeviceSNo" DataField="SerialNumber" HeaderText="Serial number" />
                <obout:Column ID="C4" DataField="Direction" HeaderText="State" />
                <obout:Column ID="C5" DataField="VerificationMode" HeaderText="Verified by" />
                <obout:Column ID="Column1" DataField="BodyTemperature" HeaderText="Temperature" />
                <obout:Column ID="Column2" DataField="IsMaskOn" HeaderText="Mask" TemplateId="IsMaskOn_Template" />
                <obout:Column ID="Column8" DataField="Latitude" HeaderText="Location" TemplateId="tplViewMaps" />
                <obout:Column DataField="FileName" HeaderText="Photo" TemplateId="tplViewPhoto" />
                <obout:Column DataField="Longitude" Visible="false" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="IsMaskOn_Template"><Template><%# Container.Value == "0" ? "No" : "Yes" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="tplViewMaps"><Template><%# Container.Value == "" ? "" : "<a target=\"_blank\" href=\"https://www.openstreetmap.org/?mlat=" + HttpUtility.UrlEncode(Container.Value) + "&amp;mlon=" + HttpUtility.UrlEncode(Convert.ToString(Container.DataItem["Longitude"])) + "\">Map</a>" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="tplViewPhoto"><Template><%# HttpUtility.HtmlEncode(Container.Value) %></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
    </form>
</body>
</html>
