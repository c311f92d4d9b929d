<%@ Page Language="C#" %>
<%@ Register Assembly="DrameTec.EasyMenu_Pro" Namespace="DrameTec.EasyMenu_Pro" TagPrefix="em" %>
<%-- 007 EasyMenu Pro: a menu bar drawn in place with a submenu on its "File" item (whose
     separator has no ID), and a context menu that opens on a right click in the box. "Add item"
     adds an item on the server; the menu keeps it across later postbacks through its ViewState. --%>
<script runat="server">
    protected void AddItem_Click(object sender, EventArgs e)
    {
        int n = ContextMenu1.Components.Count + 1;
        ContextMenu1.AddMenuItem("added" + n, Server.HtmlEncode(NewItemText.Text), "", "", "", "");
    }

    protected void Page_PreRender(object sender, EventArgs e)
    {
        ItemCount.Text = ContextMenu1.Components.Count.ToString();
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>EasyMenu example</title></head>
<body>
<form id="form1" runat="server">
<h3>EasyMenu</h3>
<em:EasyMenu ID="MenuBar" runat="server" ShowEvent="Always" Position="Horizontal" Width="160">
    <Components>
        <em:MenuItem ID="fileItem" InnerHtml="File" />
        <em:MenuItem ID="helpItem" InnerHtml="Help" Url="~/Examples/EasyMenu.aspx" />
    </Components>
</em:EasyMenu>
<em:EasyMenu ID="FileMenu" runat="server" AttachTo="fileItem" Align="Under" Width="120">
    <Components>
        <em:MenuItem ID="newItem" InnerHtml="New" OnClientClick="document.getElementById('Clicked').innerHTML='New';" />
        <em:MenuSeparator />
        <em:MenuItem ID="closeItem" InnerHtml="Close" OnClientClick="document.getElementById('Clicked').innerHTML='Close';" />
    </Components>
</em:EasyMenu>
<div id="Target1" style="margin:12px 0;width:300px;height:80px;border:1px dashed #888;padding:4px">Right-click here for the context menu.</div>
<em:EasyMenu ID="ContextMenu1" runat="server" AttachTo="Target1" Align="Cursor" Width="140">
    <Components>
        <em:MenuItem ID="copyItem" InnerHtml="Copy" OnClientClick="document.getElementById('Clicked').innerHTML='Copy';" />
        <em:MenuItem ID="pasteItem" InnerHtml="Paste" OnClientClick="document.getElementById('Clicked').innerHTML='Paste';" />
        <em:MenuSeparator ID="contextSeparator" InnerHtml="" />
        <em:MenuItem ID="deleteItem" InnerHtml="Delete" Disabled="true" />
    </Components>
</em:EasyMenu>
<p>Clicked: <span id="Clicked"></span></p>
<p>New item: <asp:TextBox ID="NewItemText" runat="server" Text="Added item" />
    <asp:Button ID="AddItem" runat="server" Text="Add item" OnClick="AddItem_Click" />
    <asp:Button ID="PostBack" runat="server" Text="Post back" />
    Context menu items: <asp:Label ID="ItemCount" runat="server" /></p>
</form>
</body>
</html>
