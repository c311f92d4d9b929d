<%@ Page Language="C#" %>
<%@ Register Assembly="DrameTec.Scheduler" Namespace="DrameTec.Scheduler" TagPrefix="ds" %>
<%-- 009 Scheduler: user 1's settings, read and saved (UserSettings.Save) through the scheduler's
     UserSettingsDataSource on the table SchedulerUserSettings; below, the scheduler's template
     pages (their client scripts are not part of the repo). --%>
<script runat="server">
    const int UserID = 1;

    protected void Page_Init(object sender, EventArgs e)
    {
        string provider = "", server = "", database = "", authentication = "", user = "", password = "", port = "", service = "";
        bool isProtected = false;
        eTimeTrackLiteLibrary.DatabaseConnection.GetDBSettings(ref provider, ref server, ref database, ref authentication,
            ref isProtected, ref user, ref password, ref port, ref service);
        SqlDataSource settings = Scheduler1.UserSettingsDataSource;
        settings.ProviderName = "MySqlConnector";
        settings.ConnectionString = "Server=" + server + ";Database=" + database + ";User ID=" + user + ";Password=" + password;
        settings.SelectCommand = "SELECT * FROM SchedulerUserSettings WHERE UserID = @UserID";
        settings.SelectParameters.Add("UserID", "");
        settings.UpdateCommand = "UPDATE SchedulerUserSettings SET Language = @Language, Timezone = @Timezone, DateFormat = @DateFormat, " +
            "TimeFormat = @TimeFormat, ShowWeekend = @ShowWeekend, WeekStart = @WeekStart, DefaultView = @DefaultView, " +
            "CustomViewDayNumber = @CustomViewDayNumber, BoundStartDate = @BoundStartDate, BoundEndDate = @BoundEndDate WHERE UserID = @UserID";
        foreach (string name in "UserID Language Timezone DateFormat TimeFormat ShowWeekend WeekStart DefaultView CustomViewDayNumber BoundStartDate BoundEndDate".Split(' '))
            settings.UpdateParameters.Add(new Parameter(name) { ConvertEmptyStringToNull = false });
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        if (IsPostBack) return;
        foreach (string name in Enum.GetNames(typeof(DefaultViews))) DefaultView.Items.Add(name);
        foreach (string name in Enum.GetNames(typeof(TimeFormats))) TimeFormat.Items.Add(name);
        foreach (string name in Enum.GetNames(typeof(DayOfWeek))) WeekStart.Items.Add(name);
        UserSettings stored = Scheduler1.GetUserSettings(UserID);
        DefaultView.SelectedValue = stored.DefaultView.ToString();
        TimeFormat.SelectedValue = stored.TimeFormat.ToString();
        WeekStart.SelectedValue = stored.WeekStart.ToString();
        ShowWeekend.Checked = stored.ShowWeekend;
    }

    protected void Save_Click(object sender, EventArgs e)
    {
        UserSettings settings = Scheduler1.GetUserSettings(UserID);
        settings.DefaultView = (DefaultViews)Enum.Parse(typeof(DefaultViews), DefaultView.SelectedValue);
        settings.TimeFormat = (TimeFormats)Enum.Parse(typeof(TimeFormats), TimeFormat.SelectedValue);
        settings.WeekStart = (DayOfWeek)Enum.Parse(typeof(DayOfWeek), WeekStart.SelectedValue);
        settings.ShowWeekend = ShowWeekend.Checked;
        Result.Text = settings.Save() ? "Saved." : "Not saved.";
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>Scheduler example</title></head>
<body>
<form id="form1" runat="server">
<h3>Scheduler</h3>
<ds:Scheduler ID="Scheduler1" runat="server" />
<p>Settings of user 1:</p>
<table>
<tr><td>Default view</td><td><asp:DropDownList ID="DefaultView" runat="server" /></td></tr>
<tr><td>Time format</td><td><asp:DropDownList ID="TimeFormat" runat="server" /></td></tr>
<tr><td>Week starts on</td><td><asp:DropDownList ID="WeekStart" runat="server" /></td></tr>
<tr><td>Show the weekend</td><td><asp:CheckBox ID="ShowWeekend" runat="server" /></td></tr>
</table>
<p><asp:Button ID="Save" runat="server" Text="Save" OnClick="Save_Click" /> <asp:Label ID="Result" runat="server" /></p>
<p>Template pages:
<a href="SchedulerTemplates/Main.aspx?id=Scheduler1&amp;height=400">Main</a>,
<a href="SchedulerTemplates/Days.aspx">Days</a>,
<a href="SchedulerTemplates/Agenda.aspx">Agenda</a>,
<a href="SchedulerTemplates/Settings.aspx">Settings</a>,
<a href="SchedulerTemplates/SmallCalendar.aspx?id=Scheduler1&amp;height=200">SmallCalendar</a></p>
</form>
</body>
</html>
