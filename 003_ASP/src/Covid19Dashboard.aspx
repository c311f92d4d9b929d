<%@ Page Language="C#" AutoEventWireup="false" Inherits="Covid19Dashboard" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eTimeTrackLite - COVID-19 Dashboard</title>
    <script type="text/javascript">
        function openList(type) {
            location.href = 'Manage/Covid19DeviceLogList.aspx?SelectedDate=' + document.getElementById('Hidden_Date').value +
                '&RecordsType=' + type + '&MaxTemp=' + encodeURIComponent(document.getElementById('Hidden_Temp').value);
            return false;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>COVID-19 Dashboard</h2>
        <p>Date <asp:DropDownList ID="Drp_DateDD" runat="server" /><asp:DropDownList ID="Drp_DateMM" runat="server" /><asp:DropDownList ID="Drp_DateYYYY" runat="server" />
           Normal temperature up to <asp:TextBox ID="txt_NormalTemp" runat="server" Text="38" Columns="4" />
           <asp:Button ID="btn_Refresh" runat="server" Text="Refresh" />
           <asp:Label ID="lblError" runat="server" ForeColor="Red" /></p>
        <asp:HiddenField ID="Hidden_Date" runat="server" /><asp:HiddenField ID="Hidden_Temp" runat="server" />
        <p>Normal temperature: <a id="anchor_NormalTempCount" runat="server" href="#" onclick="return openList('Normal');"></a></p>
        <p>High temperature: <a id="anchor_HighTempCount" runat="server" href="#" onclick="return openList('High');"></a></p>
        <p>Without mask: <a id="anchor_WithoutMaskCount" runat="server" href="#" onclick="return openList('WithoutMask');"></a></p>
    </form>
</body>
</html>
