<%@ Page Language="C#" AutoEventWireup="false" Inherits="Dashboard" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<%@ Register Assembly="DrameTec.Calendar2" Namespace="DrameTec.Calendar2" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - Dashboard</title></head>
<body>
    <form id="form1" runat="server">
        <h2>Dashboard</h2>
        <p>Registered employees <asp:Label ID="lblRegEmployees" runat="server" />,
           present today <asp:Label ID="lblPrEmployees" runat="server" />,
           online devices <asp:Label ID="lblActDevices" runat="server" />
           <asp:Button ID="btnLogin" runat="server" Text="Log in" /></p>
        <p>Device <asp:DropDownList ID="ddlDevice" runat="server" />
           Date <asp:TextBox ID="txtFromDate" runat="server" Columns="10" /><dt:Calendar ID="fromDateCal" runat="server" TextBoxId="txtFromDate" />
           <asp:Button ID="btnGo" runat="server" Text="Show" />
           <asp:Label ID="lblError" runat="server" ForeColor="Red" /></p>
        <obout:Grid ID="DG_DeviceLogRecords" runat="server" AllowRecordSelection="false" PageSize="50">
            <Columns>
                <obout:Column ID="Id" DataField="EmployeeCode" HeaderText="Employee code" />
                <obout:Column ID="UserId" DataField="EmployeeCodeInDevice" HeaderText="Code in device" />
                <obout:Column ID="DeviceSName" DataField="EmployeeName" HeaderText="Name" />
                <obout:Column ID="DeviceSNo" DataField="Punches" HeaderText="Punches" />
            </Columns>
        </obout:Grid>
    </form>
</body>
</html>
