<%@ Page Language="C#" %>
<%@ Register Assembly="DrameTec.AlraRo" Namespace="DrameTec.AlraRo" TagPrefix="osb" %>
<%-- 011 SuperButton: "Save" posts the form back and raises Click and Command on the server;
     "Left" and "Right" are a group (one of them active), "Disabled" does nothing. --%>
<script runat="server">
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        ClickResult.Text = "Click at " + DateTime.Now.ToString("HH:mm:ss") + " (" + Server.HtmlEncode(Note.Text) + ")";
    }

    protected void SaveButton_Command(object sender, CommandEventArgs e)
    {
        CommandResult.Text = "Command " + e.CommandName + " " + e.CommandArgument;
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>SuperButton example</title></head>
<body>
<form id="form1" runat="server">
<h3>SuperButton</h3>
<p>Note: <asp:TextBox ID="Note" runat="server" Text="hello" /></p>
<osb:SuperButton ID="SaveButton" runat="server" Text="Save" isSubmit="true" CommandName="Save" CommandArgument="42"
    Title="Posts back: Click, then Command" OnClick="SaveButton_Click" OnCommand="SaveButton_Command" />
<osb:SuperButton ID="LeftButton" runat="server" Text="Left" groupName="side" Activated="true"
    onActive="document.getElementById('Side').innerHTML='left';" />
<osb:SuperButton ID="RightButton" runat="server" Text="Right" groupName="side"
    onActive="document.getElementById('Side').innerHTML='right';" />
<osb:SuperButton ID="DisabledButton" runat="server" Text="Disabled" Disabled="true" mouseClick="alert('never');" />
<p>Server: <asp:Label ID="ClickResult" runat="server" /> <asp:Label ID="CommandResult" runat="server" /></p>
<p>Group: <span id="Side">left</span></p>
</form>
</body>
</html>
