<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_UploadUsersToMultipleDevice" %>
<%@ Register Assembly="Obout.Grid" Namespace="Obout.Grid" TagPrefix="obout" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Upload Users To Devices</title></head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <h2>Upload Users To Devices</h2>
        <table><tr><td id="Td1" runat="server">
            Status <asp:DropDownList ID="drp_FilterStatus" runat="server" AutoPostBack="true" />
            <asp:CheckBox ID="Chk_ListEmpWithBioDetails" runat="server" AutoPostBack="true" Text="Only employees with templates" />
            <asp:Button ID="btnExportToExcel" runat="server" Text="Export to Excel" />
        </td></tr></table>
        <obout:Grid ID="Dg_Employees" runat="server" PageSize="50">
            <Columns>
                <obout:Column ID="Column10" DataField="EmployeeId" Visible="false" />
                <obout:Column ID="Column2" DataField="EmployeeCodeInDevice" HeaderText="Code in device" />
                <obout:Column ID="Column11" DataField="EmployeeCode" HeaderText="Employee code" />
                <obout:Column ID="Column1" DataField="EmployeeName" HeaderText="Name" />
                <obout:Column ID="Column7" DataField="Location" HeaderText="Location" />
                <obout:Column ID="Column3" DataField="EmployeeDeviceGroup" HeaderText="Group" />
                <obout:Column ID="Column4" DataField="EmployeeRFIDNumber" HeaderText="Card" />
                <obout:Column ID="Column39" DataField="DevicePassword" HeaderText="Password" TemplateId="DevicePassword_Template" />
                <obout:Column ID="Column5" DataField="FPCount" HeaderText="Fingerprints" />
                <obout:Column ID="Column6" DataField="PalmCount" HeaderText="Palm" TemplateId="PalmCount_Template" />
                <obout:Column ID="Column8" DataField="FaceCount" HeaderText="Face" TemplateId="FaceCount_Template" />
                <obout:Column ID="Column9" DataField="AIFaceCount" HeaderText="AI face" TemplateId="AIFaceCount_Template" />
                <obout:Column ID="Column12" DataField="C7" Visible="false" />
                <obout:Column ID="Column29" DataField="BIOPhoto1" Visible="false" />
                <obout:Column ID="Column30" DataField="DeviceExpiryRule" Visible="false" />
                <obout:Column ID="Column31" DataField="DeviceExpiryStartDate" Visible="false" />
                <obout:Column ID="Column34" DataField="DeviceExpiryEndDate" Visible="false" />
                <obout:Column ID="Column35" DataField="Status" Visible="false" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="DevicePassword_Template"><Template><%# Container.Value == "" || Container.Value == "0" ? "No" : "Yes" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="PalmCount_Template"><Template><%# Container.Value != "0" ? "Yes" : "No" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="FaceCount_Template"><Template><%# Container.Value != "0" ? "Yes" : "No" %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="AIFaceCount_Template"><Template><%# Container.Value != "0" ? "Yes" : "No" %></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
        <p>
            Location <asp:DropDownList ID="drp_FilterLocation" runat="server" AutoPostBack="true" />
            Device type <asp:DropDownList ID="drp_FilterDeviceType" runat="server" AutoPostBack="true">
                <asp:ListItem Text="Fingerprint" Value="" /><asp:ListItem>Android</asp:ListItem><asp:ListItem>FaceTMP</asp:ListItem>
                <asp:ListItem>ExternalTMP</asp:ListItem><asp:ListItem>MUAI</asp:ListItem>
            </asp:DropDownList>
        </p>
        <obout:Grid ID="grid_Devices" runat="server" PageSize="50" OnRebind="RebindGrid">
            <Columns>
                <obout:Column ID="Column28" DataField="DeviceId" Visible="false" />
                <obout:Column ID="Column13" DataField="DeviceSName" HeaderText="Device" />
                <obout:Column ID="Column14" DataField="DeviceFName" HeaderText="Name" />
                <obout:Column ID="Column15" DataField="SerialNumber" HeaderText="Serial number" />
                <obout:Column ID="Column16" DataField="DeviceLocation" HeaderText="Location" />
                <obout:Column ID="Column17" DataField="FaceDeviceType" HeaderText="Type" />
                <obout:Column ID="Column18" DataField="MasterId" HeaderText="Master" />
                <obout:Column ID="Column19" DataField="LastPing" HeaderText="Last contact" TemplateId="LastPing_Template" />
                <obout:Column ID="Column20" DataField="LastPing" HeaderText="Status" TemplateId="DeviceStatus_Template" />
            </Columns>
            <Templates>
                <obout:GridTemplate ID="LastPing_Template"><Template><%# DateTime.Parse(Container.Value).Year < 2000 ? "never" : DateTime.Parse(Container.Value).ToString("yyyy-MM-dd HH:mm:ss") %></Template></obout:GridTemplate>
                <obout:GridTemplate ID="DeviceStatus_Template"><Template><%# DateTime.Parse(Container.Value) >= DateTime.Now.AddMinutes(-5) ? "Online" : "Offline" %></Template></obout:GridTemplate>
            </Templates>
        </obout:Grid>
        <p>
            <asp:Label ID="lbl_ToGroup" runat="server" Text="Group" />
            <asp:DropDownList ID="drp_ToGroup" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList>
            <asp:Label ID="lb_VerificationMode" runat="server" Text="Verification" />
            <asp:DropDownList ID="ddl_Verification" runat="server">
                <asp:ListItem Text="Group's mode" Value="-1" /><asp:ListItem Text="Any" Value="0" /><asp:ListItem Text="Finger" Value="1" />
                <asp:ListItem Text="Password" Value="3" /><asp:ListItem Text="Card" Value="4" /><asp:ListItem Text="Face" Value="15" />
            </asp:DropDownList>
        </p>
        <p>
            <asp:CheckBox ID="Chk_UserInfo" runat="server" Text="User details" Checked="true" Enabled="false" />
            <asp:CheckBox ID="chk_Card" runat="server" Text="Card" />
            <asp:CheckBox ID="chk_Password" runat="server" Text="Password" />
            <asp:CheckBox ID="chk_UserPic" runat="server" Text="Photo" />
            <asp:CheckBox ID="chk_FingerPrints" runat="server" Text="Fingerprints" />
            <asp:CheckBox ID="chk_Palms" runat="server" Text="Palms" />
            <asp:CheckBox ID="chk_Face" runat="server" Text="Faces" />
            <asp:Button ID="btn_Upload" runat="server" Text="Upload" />
        </p>
    </form>
</body>
</html>
