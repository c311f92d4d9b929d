<%@ Page Language="C#" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="System.Data.Common" %>
<%@ Import Namespace="Obout.Tree_DB" %>
<%-- 012 TreeDB: adds, renames, moves and removes nodes of the table "tree" in the site's database
     (Settings.txt), through the MySqlConnector provider registered in web.config. "root_" as a
     parent stands for the root node. --%>
<script runat="server">
    static string ConnectionString()
    {
        string provider = "", server = "", database = "", authentication = "", user = "", password = "", port = "", service = "";
        bool isProtected = false;
        eTimeTrackLiteLibrary.DatabaseConnection.GetDBSettings(ref provider, ref server, ref database, ref authentication,
            ref isProtected, ref user, ref password, ref port, ref service);
        return "Server=" + server + ";Database=" + database + ";User ID=" + user + ";Password=" + password;
    }

    // One event on one node: the ids and the level are numbers, the database gives new ids.
    void Run(TreeDB.EventTypes type)
    {
        TreeDB tree = new TreeDB("MySqlConnector", ConnectionString());
        tree.Fields[TreeDB.StandardFields.ID].SetProperties("NodeID", "numeric");
        tree.Fields[TreeDB.StandardFields.ParentID].SetProperties("ParentID", "numeric");
        tree.Fields[TreeDB.StandardFields.Level].SetProperties("NodeLevel", "numeric");
        tree.Fields[TreeDB.StandardFields.ID].Ignore = type == TreeDB.EventTypes.Add;
        tree.Fields[TreeDB.StandardFields.ID].Value = NodeId.Text.Trim();
        tree.Fields[TreeDB.StandardFields.ParentID].Value = ParentId.Text.Trim();
        tree.Fields[TreeDB.StandardFields.HTMLValue].Value = NodeText.Text;
        try
        {
            Result.Text = type + ": " + tree.ExecuteEvent(type);
        }
        catch (Exception ex)
        {
            Result.Text = type + " failed: " + Server.HtmlEncode(ex.Message);
        }
    }

    protected void Add_Click(object sender, EventArgs e) { Run(TreeDB.EventTypes.Add); }
    protected void Rename_Click(object sender, EventArgs e) { Run(TreeDB.EventTypes.Edit); }
    protected void Move_Click(object sender, EventArgs e) { Run(TreeDB.EventTypes.UpdateLevel); }
    protected void Remove_Click(object sender, EventArgs e) { Run(TreeDB.EventTypes.Remove); }

    DataTable rows;

    // The table as nested lists from the root; rows whose parent is gone are listed after it.
    protected void Page_PreRender(object sender, EventArgs e)
    {
        DbProviderFactory factory = DbProviderFactories.GetFactory("MySqlConnector");
        rows = new DataTable();
        using (DbConnection connection = factory.CreateConnection())
        {
            connection.ConnectionString = ConnectionString();
            DbDataAdapter adapter = factory.CreateDataAdapter();
            adapter.SelectCommand = connection.CreateCommand();
            adapter.SelectCommand.CommandText = "SELECT NodeID, ParentID, NodeHTML, NodeLevel FROM tree ORDER BY NodeID";
            adapter.Fill(rows);
        }
        StringBuilder html = new StringBuilder();
        foreach (DataRow row in rows.Rows)
            if (row.IsNull("ParentID") || rows.Select("NodeID = " + row["ParentID"]).Length == 0)
                WriteNode(html, row);
        TreeView.Text = html.ToString();
    }

    void WriteNode(StringBuilder html, DataRow row)
    {
        html.AppendFormat("<li id=\"node_{0}\"><b>{1}</b> <small>(id {0}, level {2}{3})</small>", row["NodeID"],
            Server.HtmlEncode(row["NodeHTML"].ToString()), row["NodeLevel"], row.IsNull("ParentID") ? "" : ", parent " + row["ParentID"]);
        DataRow[] children = rows.Select("ParentID = " + row["NodeID"]);
        if (children.Length > 0)
        {
            html.Append("<ul>");
            foreach (DataRow child in children)
                WriteNode(html, child);
            html.Append("</ul>");
        }
        html.Append("</li>");
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>TreeDB example</title></head>
<body>
<form id="form1" runat="server">
<h3>TreeDB</h3>
<ul><asp:Literal ID="TreeView" runat="server" /></ul>
<table>
<tr><td>Node id</td><td><asp:TextBox ID="NodeId" runat="server" /></td><td>for Rename, Move, Remove</td></tr>
<tr><td>Parent id</td><td><asp:TextBox ID="ParentId" runat="server" Text="root_" /></td><td>for Add and Move</td></tr>
<tr><td>Text</td><td><asp:TextBox ID="NodeText" runat="server" /></td><td>for Add and Rename</td></tr>
</table>
<p><asp:Button ID="Add" runat="server" Text="Add" OnClick="Add_Click" />
<asp:Button ID="Rename" runat="server" Text="Rename" OnClick="Rename_Click" />
<asp:Button ID="Move" runat="server" Text="Move" OnClick="Move_Click" />
<asp:Button ID="Remove" runat="server" Text="Remove" OnClick="Remove_Click" /></p>
<p>Result: <asp:Label ID="Result" runat="server" /></p>
</form>
</body>
</html>
