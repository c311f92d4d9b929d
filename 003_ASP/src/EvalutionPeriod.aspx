<%@ Page Language="C#" AutoEventWireup="false" Inherits="Admin_EvalutionPeriod" %>
<%@ Register Assembly="DrameTec.Window" Namespace="DrameTec.Window" TagPrefix="dt" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Evaluation</title></head>
<body>
    <form id="form1" runat="server">
        <dt:Dialog ID="wnd_EvalutionPeriodMessageWindow" runat="server" Title="Evaluation" Visible="false">
            <asp:Label ID="Label3" runat="server" Text="Evaluation version" /><br />
            <asp:Label ID="lbl_Evalution" runat="server" /><br />
            <asp:Button ID="btn_EvalutionOk" runat="server" Text="OK" />
        </dt:Dialog>
    </form>
</body>
</html>
