Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimetrackParallelDBSync
Imports Xunit

' Drives 006's form in this process (in Xvfb, as run-tests.sh runs it) against the MariaDB that
' setup-db.sh prepares; the form's config is this process's, a copy of the program's App.config.
' Exit ends its process, so that test starts the program itself and clicks Exit with xdotool.
Public Class ParallelSyncTests
    Implements IDisposable
    ''' <summary>
    ''' A second database on the same server, beside the site's own. The sync test builds its
    ''' ParallelLogs table there and points ParallelDatabaseDetails at it.
    ''' </summary>
    Private Shared ReadOnly Parallel As String = WebSession.Database & "_parallel"

    Public Sub New()
        ' xUnit makes a new instance for each test, so this runs before every test.
        WebSession.UseSiteDatabase()
    End Sub

    ''' <summary>
    ''' Holds every form a test opens, so that Dispose can release each form and its tray icon after
    ''' the test, even a failed one.
    ''' </summary>
    Private ReadOnly Forms As New List(Of frmMain)

    Private Function NewForm() As frmMain
        ' The form is listed before it is returned, so it is disposed even if the test fails right
        ' after creating it.
        Forms.Add(New frmMain())
        Return Forms.Last()
    End Function

    ' Mono's NotifyIcon doesn't join the form's components, so the form's Dispose leaves the tray
    ' icon to a finalizer that runs after the X connection is gone: it is disposed here.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As frmMain In Forms
            ' The icon is disposed first, while the X connection still exists; the form's own
            ' Dispose would leave it to a finalizer.
            Part(Of NotifyIcon)(form, "NotfyIcon").Dispose()
            form.Dispose()
        Next
    End Sub

    Private Shared Function Part(Of T)(form As frmMain, name As String) As T
        ' Reads a non-public instance property of the form by reflection. A wrong name makes
        ' GetProperty return Nothing, and the GetValue call then throws NullReferenceException.
        Return CType(GetType(frmMain).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    ''' <summary>
    ''' Runs the action and answers the text of the message box it shows ("" for none), closed at
    ''' once by a timer ticking in its modal loop (Mono's message box is a form, MessageBoxForm).
    ''' </summary>
    Private Shared Function MessageOf(action As Action) As String
        ' Stays "" when the action shows no box.
        Dim text As String = ""
        ' This is the Windows Forms Timer, whose Tick runs on the message loop of this thread.
        ' That includes the modal loop a message box runs, so the handler gets to run while
        ' action() is still blocked inside the box.
        Using closer As New Timer With {.Interval = 20}
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms
                                            ' The box is matched by its type name, because the
                                            ' type is internal to Mono's library.
                                            If box.GetType().Name <> "MessageBoxForm" Then Continue For
                                            text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                            box.Close()
                                            ' The loop stops at the first box found, so each tick
                                            ' reads one message and stops walking OpenForms after
                                            ' a Close.
                                            Exit For
                                        Next
                                    End Sub
            ' The timer starts before the action, so a box shown at its very start is already
            ' watched. The Using stops the timer once the action returns. When an action shows
            ' several boxes, text keeps the last one closed.
            closer.Start()
            action()
        End Using
        Return text
    End Function

    <Fact>
    Public Sub OpeningEnablesStartAndMakesTheProcedureOnlyOnSqlServer()
        ' The procedure is dropped first, so the count of 1 below can only come from opening the
        ' form.
        WebSession.Sql("DROP PROCEDURE IF EXISTS SyncParallelDeviceLogs")
        Dim form As frmMain = NewForm()
        ' "" means that opening the form showed no message box.
        Assert.Equal("", MessageOf(AddressOf form.Show))
        Assert.True(Part(Of Button)(form, "btn_Start").Enabled)
        Assert.Equal(1, CInt(WebSession.Sql("SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = 'SyncParallelDeviceLogs'")))

        ' The connection settings now name an Oracle server. A form opened after this must refuse
        ' with a message and keep Start disabled.
        DatabaseConnection.SaveOracleDBSettings("Oracle", "127.0.0.1", "scott", "tiger", "1521", "ORCL")
        form = NewForm()
        Assert.Equal("This exe will only work with SQL Server Database", MessageOf(AddressOf form.Show))
        Assert.False(Part(Of Button)(form, "btn_Start").Enabled)
    End Sub

    <Fact>
    Public Sub SaveStoresIntervalAndMonthsInTheConfigAndReopeningShowsThem()
        ' Parses this process's config file as XML on each call, instead of going through
        ' ConfigurationManager, so it sees what Save wrote to disk.
        Dim saved = Function(key As String) XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("add").First(Function(a) a.@key = key).@value
        ' Picks values that differ from those saved, so the test sees a change: a saved "15" leads
        ' to "20" and anything else to "15"; likewise "3" leads to "2" and anything else to "3".
        Dim interval As String = If(saved("IntervalMinutes") = "15", "20", "15"), months As String = If(saved("NoOfMonths") = "3", "2", "3")
        Dim form As frmMain = NewForm()
        MessageOf(AddressOf form.Show)
        Part(Of ComboBox)(form, "cmb_Interval").Text = interval
        Part(Of ComboBox)(form, "cmb_Months").Text = months
        Assert.Equal("Changes Saved.", MessageOf(AddressOf Part(Of Button)(form, "btn_Save").PerformClick))
        Assert.Equal({interval, months}, {saved("IntervalMinutes"), saved("NoOfMonths")})
        ' Reopened in an application domain of its own, as a new run of the program: Mono's
        ' ConfigurationManager keeps the values it read first in this one.
        Dim domain As AppDomain = AppDomain.CreateDomain("reopened", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' Reopened is a MarshalByRefObject, so Shown runs inside the new domain, and only its
            ' string array crosses back.
            Dim reopened = CType(domain.CreateInstanceAndUnwrap(GetType(Reopened).Assembly.FullName, GetType(Reopened).FullName), Reopened)
            Assert.Equal({interval, months}, reopened.Shown())
        Finally
            ' Unloaded in Finally, so a failed assertion doesn't leave the domain alive.
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in the other domain, where its form is outside this instance's Forms list, so it cleans
    ''' up after itself.
    ''' </summary>
    Public Class Reopened
        Inherits MarshalByRefObject
        Public Function Shown() As String()
            Using form As New frmMain()
                MessageOf(AddressOf form.Show)
                ' Disposes the icon before the Using disposes the form, for the same reason as the
                ' class's Dispose.
                Part(Of NotifyIcon)(form, "NotfyIcon").Dispose()
                Return {Part(Of ComboBox)(form, "cmb_Interval").Text, Part(Of ComboBox)(form, "cmb_Months").Text}
            End Using
        End Function
    End Class

    <Fact>
    Public Sub StartCopiesTheChosenMonthsRowsOnceAcrossRunsAndStopStopsTheTimer()
        WebSession.Sql("CREATE DATABASE IF NOT EXISTS " & Parallel)
        ' The table is rebuilt on every run, so its counts start from zero.
        WebSession.Sql("DROP TABLE IF EXISTS " & Parallel & ".ParallelLogs")
        WebSession.Sql("CREATE TABLE " & Parallel & ".ParallelLogs (Id INT AUTO_INCREMENT PRIMARY KEY, EmpCode VARCHAR(50), PunchTime DATETIME, PunchDate VARCHAR(10), Dir VARCHAR(5), Terminal INT)")
        WebSession.Sql("DELETE FROM ParallelDatabaseDetails; INSERT INTO ParallelDatabaseDetails (ParallelDatabaseDetailsId, DatabaseName, TableName, EmployeeCodeInDevice, " &
            "LogDateTime, LogDateTimeFormat, LogDate, LogDateFormat, Direction, InValue, OutValue, DeviceId) VALUES (1, @p0, 'ParallelLogs', 'EmpCode', " &
            "'PunchTime', 'yyyy-MM-dd HH:mm:ss', 'PunchDate', 'dd/MM/yyyy', 'Dir', 'I', 'O', 'Terminal')", "@p0", Parallel)
        ' One punch on the first of this month (in), the month before (out) and the one before that (in).
        Dim pin As String = "86" & (Environment.TickCount And &HFFFFF).ToString()
        ' firsts(0) is the first of this month at 08:00, and the next two are one and two months
        ' earlier. Run on 15 March 2024, they are 1 March, 1 February and 1 January 2024.
        Dim firsts As Date() = Enumerable.Range(0, 3).Select(Function(i) New Date(Now.Year, Now.Month, 1, 8, 0, 0).AddMonths(-i)).ToArray()
        Dim punches As String = String.Join(vbLf, firsts.Select(Function(d, i) pin & vbTab & d.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & (i Mod 2)))
        ' The final assertion expects this -61 back in the copied row's Terminal column.
        Manage.DeviceManagement.AddDeviceLogsForWebMonthwise(-61, punches, False, New ErrorObj, Nothing, "")

        ' Counts every row in the table, including other employees' copied punches, to catch
        ' duplicates across runs.
        Dim copied = Function() CInt(WebSession.Sql("SELECT COUNT(*) FROM " & Parallel & ".ParallelLogs"))
        Dim total As Integer = -1
        Try
            Dim form As frmMain = NewForm()
            MessageOf(AddressOf form.Show)
            ' With "1" chosen, the asserts expect two of the three punches copied: this month's
            ' and the month before's. The punch from two months back is not copied.
            Part(Of ComboBox)(form, "cmb_Months").Text = "1"
            Dim timer = Part(Of Timer)(form, "tmrMain")
            ' The second Start must add nothing, and the total must stay as after run 1, so rows
            ' already copied are not copied again.
            For run As Integer = 1 To 2
                ClickStartAndAwaitTheFirstTick(form)
                Assert.True(timer.Enabled)
                Assert.Equal(2, CInt(WebSession.Sql("SELECT COUNT(*) FROM " & Parallel & ".ParallelLogs WHERE EmpCode = @p0", "@p0", pin)))
                If run = 1 Then total = copied() Else Assert.Equal(total, copied())
                ' Stop must turn the timer off and enable Start again, which the second run needs.
                Part(Of Button)(form, "btn_Stop").PerformClick()
                Assert.False(timer.Enabled)
                Assert.True(Part(Of Button)(form, "btn_Start").Enabled)
            Next
        Finally
            ' Resets the details to a bare row with id 1, so later forms don't sync into this
            ' test's table.
            WebSession.Sql("DELETE FROM ParallelDatabaseDetails; INSERT INTO ParallelDatabaseDetails (ParallelDatabaseDetailsId) VALUES (1)")
        End Try
        ' e.g. a punch on 1 March 2024 must arrive as "01/03/2024 I -61", with the date in the
        ' mapped dd/MM/yyyy format.
        Assert.Equal(firsts(0).ToString("dd/MM/yyyy") & " I -61", WebSession.Sql("SELECT CONCAT(PunchDate, ' ', Dir, ' ', Terminal) FROM " & Parallel & ".ParallelLogs WHERE EmpCode = @p0 AND PunchTime = @p1", "@p0", pin, "@p1", firsts(0)))
        Assert.Equal("O", WebSession.Sql("SELECT Dir FROM " & Parallel & ".ParallelLogs WHERE EmpCode = @p0 AND PunchTime = @p1", "@p0", pin, "@p1", firsts(1)))
    End Sub

    <Fact>
    Public Sub StartRefusesAnIntervalThatIsNoNumberAndAFailedSyncIsShown()
        Dim form As frmMain = NewForm()
        MessageOf(AddressOf form.Show)
        Dim timer = Part(Of Timer)(form, "tmrMain")
        ' An empty interval must be refused before the timer starts.
        Part(Of ComboBox)(form, "cmb_Interval").Text = ""
        Assert.Equal("Please select the interval.", MessageOf(AddressOf Part(Of Button)(form, "btn_Start").PerformClick))
        Assert.False(timer.Enabled)

        ' This row names a table but maps none of its columns.
        WebSession.Sql("DELETE FROM ParallelDatabaseDetails; INSERT INTO ParallelDatabaseDetails (ParallelDatabaseDetailsId, DatabaseName, TableName) VALUES (1, @p0, 'ParallelLogs')", "@p0", Parallel)
        Try
            Part(Of ComboBox)(form, "cmb_Interval").Text = "5"
            Part(Of ComboBox)(form, "cmb_Months").Text = "x"
            ' The click is made inside MessageOf, so the box that the failing first tick shows is
            ' read and closed. Its text must quote the bad months value "x".
            Assert.Contains("""x""", MessageOf(Sub() ClickStartAndAwaitTheFirstTick(form)))
            ' Stop is clicked so the timer doesn't keep ticking after the test.
            Part(Of Button)(form, "btn_Stop").PerformClick()
        Finally
            WebSession.Sql("DELETE FROM ParallelDatabaseDetails; INSERT INTO ParallelDatabaseDetails (ParallelDatabaseDetailsId) VALUES (1)")
        End Try
    End Sub

    ''' <summary>Clicks Start and pumps messages until the first tick has set the timer's period.</summary>
    Private Shared Sub ClickStartAndAwaitTheFirstTick(form As frmMain)
        Dim timer = Part(Of Timer)(form, "tmrMain")
        Part(Of Button)(form, "btn_Start").PerformClick()
        Dim deadline As Date = Now.AddSeconds(30)
        ' The loop ends once Interval leaves 1 or after 30 seconds. A timeout fails nothing by
        ' itself; the caller's assertions then fail. DoEvents lets the queued Tick run, and Sleep
        ' keeps the loop from spinning.
        Do While timer.Interval = 1 AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Sub Pump()
        ' About 200 ms of message pumping, so that hiding, showing and the handlers a click queues
        ' have run before the asserts.
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    <Fact>
    Public Sub MinimiseHidesTheWindowToTheTrayAndDoubleClickingTheIconRestoresIt()
        Dim form As frmMain = NewForm()
        MessageOf(AddressOf form.Show)
        Dim icon = Part(Of NotifyIcon)(form, "NotfyIcon")
        ' Minimise must hide the window and show the tray icon in its place.
        Part(Of Button)(form, "btn_Minimise").PerformClick()
        Pump()
        Assert.Equal({False, True}, {form.Visible, icon.Visible})
        ' What the icon raises on a double click (the tray can't be clicked headless). Without a
        ' window manager X can't iconify the window, so WindowState stays Normal and the
        ' handler's restore branch (size, hiding the icon) is left out here; it shows the form.
        GetType(NotifyIcon).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(icon, {New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
        Pump()
        Assert.True(form.Visible)
    End Sub

    Private Shared Function XDoTool(arguments As String) As String
        ' Returns the tool's first line of output, such as the window id from search. The process
        ' is killed if it hasn't exited within 30 seconds.
        Using tool = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = tool.StandardOutput.ReadLine()
            If Not tool.WaitForExit(30000) Then tool.Kill()
            Return output
        End Using
    End Function

    <Fact>
    Public Sub ExitEndsTheProgram()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eTimetrackParallelDBSync.exe")
        ' Exit ends its process, so the program runs as its own mono process; the path is quoted
        ' in case it contains spaces.
        Using program = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
            Try
                ' --sync makes search wait until a visible window named exactly Exit exists. Its
                ' id is used as the button's window below.
                Dim button As String = XDoTool("search --sync --onlyvisible --name ^Exit$")
                ' Moves the pointer 5,5 pixels into the button and clicks the left button.
                XDoTool("mousemove --window " & button & " 5 5 click 1")
                ' The program must end within 20 seconds with exit code 0.
                Assert.True(program.WaitForExit(20000))
                Assert.Equal(0, program.ExitCode)
            Finally
                ' Killed if still running, so a failed test leaves no program holding the display.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub
End Class
