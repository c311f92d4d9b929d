<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_EmployeeOTRegister" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>eTimeTrackLite - Overtime Register</title></head>
<body>
    <form id="form1" runat="server">
        <uc:header ID="MyHeader" runat="server" />
        <h2>Overtime Register <asp:Label ID="lblMonth" runat="server" />/<asp:Label ID="lblYear" runat="server" /></h2>
        <table>
            <tr><td><asp:Label ID="Label1" runat="server" Text="Company" /></td><td><asp:DropDownList ID="drpCompny" runat="server" /></td>
                <td><asp:Label ID="Label2" runat="server" Text="Department" /></td>
                <td><asp:DropDownList ID="drpDepartment" runat="server" AppendDataBoundItems="true"><asp:ListItem Text="All" Value="0" /></asp:DropDownList></td>
                <td><asp:Label ID="Label8" runat="server" Text="Month" /></td><td><asp:DropDownList ID="drpMonth" runat="server" /></td>
                <td><asp:Label ID="Label9" runat="server" Text="Year" /></td><td><asp:DropDownList ID="drpYear" runat="server" /></td></tr>
            <tr><td><asp:Label ID="Label3" runat="server" Text="Code" /></td><td><asp:TextBox ID="txtCode" runat="server" /></td>
                <td><asp:Label ID="Label4" runat="server" Text="Name" /></td><td><asp:TextBox ID="txtName" runat="server" /></td>
                <td><asp:Label ID="Label5" runat="server" Text="Designation" /></td><td><asp:DropDownList ID="drpDesignation" runat="server" /></td>
                <td><asp:Label ID="Label7" runat="server" Text="Status" /></td><td><asp:DropDownList ID="drpStatus" runat="server" /></td></tr>
            <tr><td><asp:Label ID="Label6" runat="server" Text="Employment" /></td><td><asp:DropDownList ID="drpEmployment" runat="server" /></td>
                <td><asp:Button ID="btnGo" runat="server" Text="Go" /></td></tr>
        </table>
        <p><asp:Label ID="lbl_Note" runat="server" Text="Overtime as H:mm; a ticked box " /><asp:CheckBox ID="chk_Note" runat="server" Checked="true" Enabled="false" Text="pays it." /></p>
        <asp:GridView ID="dg_AttendanceLogsForOT" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" DataKeyNames="EmployeeId">
            <Columns>
                <asp:BoundField DataField="EmployeeCode" HeaderText="Code" ReadOnly="true" />
                <asp:BoundField DataField="EmployeeName" HeaderText="Name" ReadOnly="true" />
                <asp:CommandField ShowEditButton="true" />
                <asp:TemplateField HeaderText="1">
                    <ItemTemplate><%# Eval("OT1") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_1" runat="server" Columns="4" Text='<%# Eval("OT1") %>' /><asp:CheckBox ID="chk_1" runat="server" Checked='<%# Convert.ToString(Eval("1")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="2">
                    <ItemTemplate><%# Eval("OT2") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_2" runat="server" Columns="4" Text='<%# Eval("OT2") %>' /><asp:CheckBox ID="chk_2" runat="server" Checked='<%# Convert.ToString(Eval("2")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="3">
                    <ItemTemplate><%# Eval("OT3") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_3" runat="server" Columns="4" Text='<%# Eval("OT3") %>' /><asp:CheckBox ID="chk_3" runat="server" Checked='<%# Convert.ToString(Eval("3")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="4">
                    <ItemTemplate><%# Eval("OT4") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_4" runat="server" Columns="4" Text='<%# Eval("OT4") %>' /><asp:CheckBox ID="chk_4" runat="server" Checked='<%# Convert.ToString(Eval("4")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="5">
                    <ItemTemplate><%# Eval("OT5") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_5" runat="server" Columns="4" Text='<%# Eval("OT5") %>' /><asp:CheckBox ID="chk_5" runat="server" Checked='<%# Convert.ToString(Eval("5")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="6">
                    <ItemTemplate><%# Eval("OT6") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_6" runat="server" Columns="4" Text='<%# Eval("OT6") %>' /><asp:CheckBox ID="chk_6" runat="server" Checked='<%# Convert.ToString(Eval("6")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="7">
                    <ItemTemplate><%# Eval("OT7") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_7" runat="server" Columns="4" Text='<%# Eval("OT7") %>' /><asp:CheckBox ID="chk_7" runat="server" Checked='<%# Convert.ToString(Eval("7")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="8">
                    <ItemTemplate><%# Eval("OT8") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_8" runat="server" Columns="4" Text='<%# Eval("OT8") %>' /><asp:CheckBox ID="chk_8" runat="server" Checked='<%# Convert.ToString(Eval("8")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="9">
                    <ItemTemplate><%# Eval("OT9") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_9" runat="server" Columns="4" Text='<%# Eval("OT9") %>' /><asp:CheckBox ID="chk_9" runat="server" Checked='<%# Convert.ToString(Eval("9")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="10">
                    <ItemTemplate><%# Eval("OT10") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_10" runat="server" Columns="4" Text='<%# Eval("OT10") %>' /><asp:CheckBox ID="chk_10" runat="server" Checked='<%# Convert.ToString(Eval("10")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="11">
                    <ItemTemplate><%# Eval("OT11") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_11" runat="server" Columns="4" Text='<%# Eval("OT11") %>' /><asp:CheckBox ID="chk_11" runat="server" Checked='<%# Convert.ToString(Eval("11")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="12">
                    <ItemTemplate><%# Eval("OT12") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_12" runat="server" Columns="4" Text='<%# Eval("OT12") %>' /><asp:CheckBox ID="chk_12" runat="server" Checked='<%# Convert.ToString(Eval("12")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="13">
                    <ItemTemplate><%# Eval("OT13") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_13" runat="server" Columns="4" Text='<%# Eval("OT13") %>' /><asp:CheckBox ID="chk_13" runat="server" Checked='<%# Convert.ToString(Eval("13")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="14">
                    <ItemTemplate><%# Eval("OT14") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_14" runat="server" Columns="4" Text='<%# Eval("OT14") %>' /><asp:CheckBox ID="chk_14" runat="server" Checked='<%# Convert.ToString(Eval("14")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="15">
                    <ItemTemplate><%# Eval("OT15") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_15" runat="server" Columns="4" Text='<%# Eval("OT15") %>' /><asp:CheckBox ID="chk_15" runat="server" Checked='<%# Convert.ToString(Eval("15")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="16">
                    <ItemTemplate><%# Eval("OT16") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_16" runat="server" Columns="4" Text='<%# Eval("OT16") %>' /><asp:CheckBox ID="chk_16" runat="server" Checked='<%# Convert.ToString(Eval("16")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="17">
                    <ItemTemplate><%# Eval("OT17") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_17" runat="server" Columns="4" Text='<%# Eval("OT17") %>' /><asp:CheckBox ID="chk_17" runat="server" Checked='<%# Convert.ToString(Eval("17")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="18">
                    <ItemTemplate><%# Eval("OT18") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_18" runat="server" Columns="4" Text='<%# Eval("OT18") %>' /><asp:CheckBox ID="chk_18" runat="server" Checked='<%# Convert.ToString(Eval("18")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="19">
                    <ItemTemplate><%# Eval("OT19") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_19" runat="server" Columns="4" Text='<%# Eval("OT19") %>' /><asp:CheckBox ID="chk_19" runat="server" Checked='<%# Convert.ToString(Eval("19")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="20">
                    <ItemTemplate><%# Eval("OT20") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_20" runat="server" Columns="4" Text='<%# Eval("OT20") %>' /><asp:CheckBox ID="chk_20" runat="server" Checked='<%# Convert.ToString(Eval("20")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="21">
                    <ItemTemplate><%# Eval("OT21") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_21" runat="server" Columns="4" Text='<%# Eval("OT21") %>' /><asp:CheckBox ID="chk_21" runat="server" Checked='<%# Convert.ToString(Eval("21")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="22">
                    <ItemTemplate><%# Eval("OT22") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_22" runat="server" Columns="4" Text='<%# Eval("OT22") %>' /><asp:CheckBox ID="chk_22" runat="server" Checked='<%# Convert.ToString(Eval("22")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="23">
                    <ItemTemplate><%# Eval("OT23") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_23" runat="server" Columns="4" Text='<%# Eval("OT23") %>' /><asp:CheckBox ID="chk_23" runat="server" Checked='<%# Convert.ToString(Eval("23")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="24">
                    <ItemTemplate><%# Eval("OT24") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_24" runat="server" Columns="4" Text='<%# Eval("OT24") %>' /><asp:CheckBox ID="chk_24" runat="server" Checked='<%# Convert.ToString(Eval("24")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="25">
                    <ItemTemplate><%# Eval("OT25") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_25" runat="server" Columns="4" Text='<%# Eval("OT25") %>' /><asp:CheckBox ID="chk_25" runat="server" Checked='<%# Convert.ToString(Eval("25")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="26">
                    <ItemTemplate><%# Eval("OT26") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_26" runat="server" Columns="4" Text='<%# Eval("OT26") %>' /><asp:CheckBox ID="chk_26" runat="server" Checked='<%# Convert.ToString(Eval("26")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="27">
                    <ItemTemplate><%# Eval("OT27") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_27" runat="server" Columns="4" Text='<%# Eval("OT27") %>' /><asp:CheckBox ID="chk_27" runat="server" Checked='<%# Convert.ToString(Eval("27")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="28">
                    <ItemTemplate><%# Eval("OT28") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_28" runat="server" Columns="4" Text='<%# Eval("OT28") %>' /><asp:CheckBox ID="chk_28" runat="server" Checked='<%# Convert.ToString(Eval("28")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="29">
                    <ItemTemplate><%# Eval("OT29") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_29" runat="server" Columns="4" Text='<%# Eval("OT29") %>' /><asp:CheckBox ID="chk_29" runat="server" Checked='<%# Convert.ToString(Eval("29")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="30">
                    <ItemTemplate><%# Eval("OT30") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_30" runat="server" Columns="4" Text='<%# Eval("OT30") %>' /><asp:CheckBox ID="chk_30" runat="server" Checked='<%# Convert.ToString(Eval("30")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="31">
                    <ItemTemplate><%# Eval("OT31") %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txt_31" runat="server" Columns="4" Text='<%# Eval("OT31") %>' /><asp:CheckBox ID="chk_31" runat="server" Checked='<%# Convert.ToString(Eval("31")) == "True" %>' /></EditItemTemplate>
                </asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
