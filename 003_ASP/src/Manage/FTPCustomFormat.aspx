<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_FTPCustomFormat" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dw" %>
<%@ Register Assembly="DrameTec.Combobox" Namespace="DrameTec.Combobox" TagPrefix="dt" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - FTP Export Settings</title></head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <dw:Window ID="ReportProtoType" runat="server" Title="FTP Export Settings" VisibleOnLoad="true">
            <asp:RadioButton ID="rdoCustomReport" runat="server" GroupName="ReportType" Text="Custom format" />
            <asp:RadioButton ID="rdoP10P20Report" runat="server" GroupName="ReportType" Text="P10/P20 format" />
            <asp:Panel ID="pnlExport" runat="server">
            <table>
                <tr><td>File name (date format)</td><td><dt:Combobox ID="drp_FileFormat" runat="server"><dt:Option ID="Option1" runat="server" Text="ddMMyyyy" /><dt:Option ID="Option2" runat="server" Text="yyyyMMdd" /><dt:Option ID="Option3" runat="server" Text="MMddyyyy" /><dt:Option ID="Option4" runat="server" Text="dd-MM-yyyy" /><dt:Option ID="Option5" runat="server" Text="yyyy-MM-dd" /><dt:Option ID="Option6" runat="server" Text="ddMMyy" /></dt:Combobox></td></tr>
                <tr><td><asp:CheckBox ID="chk_PrefixText" runat="server" Text="Prefix" /></td><td><asp:TextBox ID="txt_PrefixText" runat="server" /></td></tr>
                <tr><td>File extension</td><td><asp:TextBox ID="txt_FileExtension" runat="server" /></td></tr>
                <tr><td>Field separator</td><td><asp:DropDownList ID="drp_FieldSeprator" runat="server"><asp:ListItem>Comma</asp:ListItem><asp:ListItem>Space</asp:ListItem><asp:ListItem>Tab</asp:ListItem><asp:ListItem>None</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField1" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField1_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField1_1" runat="server" />
                        <asp:Label ID="lbl_DataField1_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField1_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField2" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField2_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField2_1" runat="server" />
                        <asp:Label ID="lbl_DataField2_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField2_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField3" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField3_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField3_1" runat="server" />
                        <asp:Label ID="lbl_DataField3_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField3_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField4" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField4_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField4_1" runat="server" />
                        <asp:Label ID="lbl_DataField4_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField4_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField5" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField5_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField5_1" runat="server" />
                        <asp:Label ID="lbl_DataField5_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField5_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField6" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField6_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField6_1" runat="server" />
                        <asp:Label ID="lbl_DataField6_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField6_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField7" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField7_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField7_1" runat="server" />
                        <asp:Label ID="lbl_DataField7_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField7_2" runat="server" /></td></tr>
                <tr><td><asp:DropDownList ID="drp_DataField8" runat="server"><asp:ListItem Text="" Value="" /><asp:ListItem Text="Device SerialNumber" Value="Device SerialNumber" /><asp:ListItem Text="Device Name" Value="Device Name" /><asp:ListItem Text="Employee Code" Value="Employee Code" /><asp:ListItem Text="Employee Device Code" Value="Employee Device Code" /><asp:ListItem Text="Punch Date Time" Value="Punch Date Time" /><asp:ListItem Text="Direction" Value="Direction" /><asp:ListItem Text="Time in Minutes" Value="Time in Minutes" /><asp:ListItem Text="Reserved Field" Value="Reserved Field" /></asp:DropDownList></td>
                    <td><asp:Label ID="lbl_DataField8_1" runat="server" Text="Format / In" /> <asp:TextBox ID="txt_DataField8_1" runat="server" />
                        <asp:Label ID="lbl_DataField8_2" runat="server" Text="Out" /> <asp:TextBox ID="txt_DataField8_2" runat="server" /></td></tr>
            </table>
            </asp:Panel>
            <asp:Panel ID="pnlSettings" runat="server">
            <table id="tblSettings" runat="server">
                <tr><td colspan="2"><asp:CheckBox ID="chkEnable" runat="server" Text="Enable upload" />
                    <asp:RadioButton ID="rdoFTP" runat="server" GroupName="SettingsType" Text="FTP" /> <asp:RadioButton ID="rdoSFTP" runat="server" GroupName="SettingsType" Text="SFTP" /></td></tr>
                <tr><td>Host name</td><td><asp:TextBox ID="txt_HostName" runat="server" /></td></tr>
                <tr><td>User name</td><td><asp:TextBox ID="txt_UserName" runat="server" /></td></tr>
                <tr><td>Password</td><td><asp:TextBox ID="txt_Password" runat="server" /></td></tr>
                <tr><td>Directory</td><td><asp:TextBox ID="txt_Directory" runat="server" /></td></tr>
                <tr><td>Port</td><td><asp:TextBox ID="txt_Port" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblProxy" runat="server" Text="Proxy" /></td><td><asp:CheckBox ID="chk_Proxy" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblProxyAddress" runat="server" Text="Proxy address" /></td><td><asp:TextBox ID="txt_Proxyaddress" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblProxyUserName" runat="server" Text="Proxy user name" /></td><td><asp:TextBox ID="txt_ProxyUserName" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblProxyPassword" runat="server" Text="Proxy password" /></td><td><asp:TextBox ID="txt_ProxyPassword" runat="server" /></td></tr>
                <tr><td colspan="2"><asp:Button ID="btn_TestConnection" runat="server" Text="Test Connection" /></td></tr>
                <tr id="trLastRunDate" runat="server"><td>Last run date</td><td><asp:DropDownList ID="DRP_LastRunDateDD" runat="server" /><asp:DropDownList ID="DRP_LastRunDateMM" runat="server" /><asp:DropDownList ID="DRP_LastRunDateYYYY" runat="server" /></td></tr>
                <tr><td>Daily run time</td><td><asp:DropDownList ID="drp_HHTime" runat="server" />:<asp:DropDownList ID="drp_MMtime" runat="server" /></td></tr>
            </table>
            </asp:Panel>
            <table id="tblManualExport" runat="server">
                <tr><td>Export day</td><td><asp:DropDownList ID="Drp_FromDateDD" runat="server" /><asp:DropDownList ID="Drp_FromDateMM" runat="server" /><asp:DropDownList ID="Drp_FromDateYYYY" runat="server" />
                    <asp:Button ID="btn_Export" runat="server" Text="Export" /></td></tr>
            </table>
            <asp:Button ID="btn_Save" runat="server" Text="Save" />
        </dw:Window>
    </form>
</body>
</html>
