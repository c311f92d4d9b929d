<%@ Page Language="C#" %>
<%@ Import Namespace="System.IO" %>
<%-- 013 RequestLoggerExample: the two modules registered in web.config write on timers, the
     RequestLoggerModule a timestamp every 5 seconds to C:\log.txt and the CacheModule a
     "Refreshed at" line every 10 seconds to C:\refreshlog.txt (under Mono with MONO_IOMAP, the
     folder "C:" in the site's working directory). This page shows the last lines of both. --%>
<script runat="server">
    static string Tail(string path)
    {
        string[] lines;
        try { lines = File.ReadAllLines(path); }
        catch (IOException) { return "(no file yet)"; }
        return string.Join("\n", lines, Math.Max(0, lines.Length - 5), Math.Min(5, lines.Length));
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        RequestLog.Text = Server.HtmlEncode(Tail(@"C:\log.txt"));
        RefreshLog.Text = Server.HtmlEncode(Tail(@"C:\refreshlog.txt"));
    }
</script>
<!DOCTYPE html>
<html>
<head><title>RequestLogger example</title></head>
<body>
<h3>RequestLoggerModule (C:\log.txt)</h3>
<pre id="RequestLog"><asp:Literal ID="RequestLog" runat="server" /></pre>
<h3>CacheModule (C:\refreshlog.txt)</h3>
<pre id="RefreshLog"><asp:Literal ID="RefreshLog" runat="server" /></pre>
</body>
</html>
