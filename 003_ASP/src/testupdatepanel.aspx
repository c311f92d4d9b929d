<%@ Page Language="C#" AutoEventWireup="false" Inherits="TestUpdatePanel" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - UpdatePanel test</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <asp:Timer ID="Timer1" runat="server" Interval="1000" Enabled="false" OnTick="Timer1_Tick" />
                <asp:Button ID="Button1" runat="server" Text="Go" />
                <asp:Label ID="lable1" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
