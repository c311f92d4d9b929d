' Copies monthly device-log tables into a parallel SQL Server database on a timer, from a window
' that can hide in the notification area. On load, the parallel database details and the saved
' interval and month count are read from the library and the app config. Start arms a timer whose
' first tick fires almost at once and then resets the period to the chosen minutes. Each tick,
' unless a pass is already running, walks the DeviceLogs tables for the chosen months on the UI
' thread. StopFlag and UploadLogsrunningTest1 are shared by the stop, tick and closing paths to
' decide when the buttons are re-enabled.
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Common
Imports System.Threading
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Configuration
Imports System.Data.SqlClient


Public Class frmMain

    'Devices poll
    Dim LogsCount As Integer
    Private objError As New ErrorObj
    Dim CurrentRowindex As Integer
    Dim eDatatransferNumber As Integer = 0
    Dim TotalDownloadLogsCount As Integer = 0
    Dim TotalDLogsInMachine As Integer = 0
    Dim objDownloadedDevicesList As New ArrayList
    ''' <summary>
    ''' Set by the stop and closing paths and cleared when a pass starts; CheckStopDownloading
    ''' re-enables the controls only while it is True.
    ''' </summary>
    Dim StopFlag As Boolean = False
    Dim AnyDeviceSelected As Boolean = False
    Dim DeviceNameRowIndex As Integer
    Dim USBDeviceName As String
    Dim USBDeviceId As String
    Dim USBRowIndex As Integer
    Dim USBFileName As String
    Dim ProgressBarIncrementValue As Double
    Dim ProgressBarValue As Double = 0
    ''' <summary>
    ''' Replaced on every GetParallelDatabaseExportDetails call; an empty DatabaseName makes
    ''' SyncLogsToParallelDB do nothing.
    ''' </summary>
    Dim oParallelDatabaseDetails As New ParallelDatabaseDetails
    Dim DevicesStatusLastSentDate As DateTime = Now
    Dim DevicesLogsFullLastSentDate As DateTime = Now
    Dim IsInValid As Integer
    Dim AttState As Integer
    Dim VerifyMethod As Integer
    Dim Dg_MachineRowIndex As Integer
    Dim StaffDeviceCode As Integer
    Dim VerifyMode As Integer
    Dim PunchDirection As Integer
    Dim Year As Integer
    Dim Month As Integer
    Dim Day As Integer
    Dim Hour As Integer
    Dim Minute As Integer
    Dim Second As Integer
    Dim Workcode As Integer
    Dim LastDownloadDate As DateTime
    Dim FinalFormat As String
    Dim FinalFormatwithValue As String
    Dim FieldSeparator As String = ""
    Dim FormatedStaffCode As String
    Dim FormatedDevice As String
    Dim FormatedDeviceID As String
    Dim FormatedDirection As String
    Dim FormatedTimeInMinute As String
    Dim Direction_DataFieldSequenceNo As Integer
    Dim EmpCode_DataFieldSequenceNo As Integer
    Dim DirectionCount As Integer
    Dim LastDirectionFlag As Boolean = True
    Dim TableFieldString As String
    Dim TableFieldFormatstring As String
    Dim TableFieldvalue As String
    Dim FinalTableFieldvalue As String
    Dim TableFieldvalueForAccess As String
    Dim FinalFileFormat As String
    Dim LogCount As Integer
    ''' <summary>
    ''' Passed to the library when the stored procedure is prepared and persisted as "True" in the
    ''' config once the library reports that it created the procedure.
    ''' </summary>
    Dim DropStoredProcedure As Boolean
    Dim UploadedLogRecordStatus As String
    ''' <summary>
    ''' True only while SyncLogsToParallelDB runs, so a tick never starts a second pass and a stop
    ''' during a pass leaves the buttons alone.
    ''' </summary>
    Dim UploadLogsrunningTest1 As Boolean
    Dim objSendDeviceStatusThread As Thread
    Dim objSendDeviceLogFullThread As Thread
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set The Main Form Size to Working Area (Form Size is Bounded To TaskBar)
        Me.MaximumSize = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size
        'Restricting or Disabing Maximizing the Form
        Me.MaximizeBox = False
        tmrMain.Enabled = False
        btn_Stop.Enabled = False
        ' This runs before LoadSavedValues, so on the first call DropStoredProcedure still holds
        ' its default False rather than the saved config value.
        GetParallelDatabaseExportDetails()
        UploadLogsrunningTest1 = False
        LoadSavedValues()
        ' Start stays disabled for any other database type, so the timer can never be armed.
        If DatabaseConnection.DBTypeCode = "789" Then
            btn_Start.Enabled = True

        Else
            btn_Start.Enabled = False
            MessageBox.Show("This exe will only work with SQL Server Database")
        End If
    End Sub

    Public Sub GetParallelDatabaseExportDetails()
        Dim CreateLogStoredProcedureFlag As Boolean = False
        ' The library decides whether to create the stored procedure and reports it through
        ' CreateLogStoredProcedureFlag, which is checked next.
        Manage.DeviceManagement.CreateStoredProcedureForSQLToSyncParallelLogs(DropStoredProcedure, CreateLogStoredProcedureFlag)
        If CreateLogStoredProcedureFlag = True Then
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

            ' Add an Application Setting.
            config.AppSettings.Settings("DropStoredProcedure").Value = "True"
            DropStoredProcedure = True
            ' Save the configuration file.
            config.Save(ConfigurationSaveMode.Modified)

            ' Force a reload of a changed section.
            ConfigurationManager.RefreshSection("appSettings")

        End If
        ' The field is reset before the lookup, so a failed lookup leaves a fresh default object
        ' rather than the previous details.
        oParallelDatabaseDetails = New ParallelDatabaseDetails

        Dim p_oParallelDatabaseDetails As New ParallelDatabaseDetails
        Dim p_oError As New ErrorObj
        ' Any exception from the lookup is swallowed; the sync then works with whatever the
        ' default object holds.
        Try
            Manage.DeviceManagement.GetParallelDatabaseDetails(p_oParallelDatabaseDetails, p_oError)
            oParallelDatabaseDetails = p_oParallelDatabaseDetails
        Catch ex As Exception

        End Try

    End Sub

    Public Sub LoadSavedValues()

        Try
            cmb_Interval.Text = ConfigurationManager.AppSettings("IntervalMinutes")
            cmb_Months.Text = ConfigurationManager.AppSettings("NoOfMonths")
            ' If this value doesn't convert to Boolean, the exception is swallowed and
            ' DropStoredProcedure keeps its previous value, while the two combo boxes are already
            ' set.
            DropStoredProcedure = CType(ConfigurationManager.AppSettings("DropStoredProcedure"), Boolean)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btn_Minimise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Minimise.Click
        If WindowState <> FormWindowState.Minimized Then
            WindowState = FormWindowState.Minimized
            Me.Visible = False
            NotfyIcon.Visible = True
            NotfyIcon.ShowBalloonTip(0)
        End If
    End Sub

    Private Sub btn_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Exit.Click
        NotfyIcon.Visible = False
        ' End terminates the process outright, so FormClosing's stop and unload steps are not
        ' relied on here.
        Me.Dispose(True)
        Me.Close()
        End
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        StopFlag = True
        GroupSettings.Enabled = True
        ' The stop path, the timer-independent DB unload and the hide-to-tray branch all run on
        ' every close request; the close is only allowed to finish when the window is already
        ' minimised.
        StopDownloadingAttLogs()
        CheckStopDownloading()
        DatabaseConnection.UnloadDB(True)
        If WindowState <> FormWindowState.Minimized Then
            e.Cancel = True
            WindowState = FormWindowState.Minimized
            Me.Visible = False
            NotfyIcon.Visible = True
            NotfyIcon.ShowBalloonTip(0)
        End If
    End Sub

    Private Sub btn_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Start.Click

        ' The interval, in minutes, sets the timer's period on the first tick, so it must be a
        ' positive number.
        If Not IsNumeric(cmb_Interval.Text) OrElse CInt(cmb_Interval.Text) <= 0 Then
            MessageBox.Show("Please select the interval.")
            Exit Sub
        End If
        GetParallelDatabaseExportDetails()
        ' A 1 ms interval makes the first sync start almost immediately; the tick then replaces it
        ' with the real period.
        tmrMain.Interval = 1
        tmrMain.Enabled = True
        tmrMain.Start()

    End Sub

    Private Sub btn_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Stop.Click
        StopDownloadingAttLogs()
        tmrMain.Stop()
    End Sub

    Private Sub btn_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        ' Add an Application Setting.
        config.AppSettings.Settings("IntervalMinutes").Value = cmb_Interval.Text
        config.AppSettings.Settings("NoOfMonths").Value = cmb_Months.Text

        ' Save the configuration file.
        config.Save(ConfigurationSaveMode.Modified)

        ' Force a reload of a changed section.
        ConfigurationManager.RefreshSection("appSettings")

        LoadSavedValues()
        MessageBox.Show("Changes Saved.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)


    End Sub

    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick

        ' Minutes are converted to milliseconds on every tick, e.g. 5 gives 5 * 60 * 1000 = 300000
        ' ms.
        tmrMain.Interval = (CInt(cmb_Interval.Text) * 60 * 1000)
        btn_Start.Enabled = False
        btn_Stop.Enabled = True

        ' The sync runs synchronously on the UI thread, so this guard matters only if a tick
        ' arrives while a pass is still running, for example through DoEvents.
        If UploadLogsrunningTest1 = False Then
            StartDownloading()
            ' The timer keeps running and the next tick syncs again; Stop stays enabled to end it.
        End If

    End Sub

    Private Sub NotfyIcon_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotfyIcon.MouseDoubleClick
        If WindowState = FormWindowState.Minimized Then
            Me.Visible = True
            WindowState = FormWindowState.Normal
            ' The restored window always gets this fixed size.
            Me.Width = 578
            Me.Height = 445
            Me.BringToFront()
            NotfyIcon.Visible = False
        End If
        Show()
        Focus()
    End Sub


#Region "Download the Attendance LOGS For All the Active Devices"

    Public Sub StartDownloading()
        StopFlag = False
        ' The settings group stays disabled after the pass; it is re-enabled only through
        ' CheckStopDownloading when a stop is requested.
        GroupSettings.Enabled = False

        UploadLogsrunningTest1 = True
        SyncLogsToParallelDB()
        UploadLogsrunningTest1 = False

    End Sub


#End Region

#Region "Sync Logs to parallel DB"
    'Sync Log to Parallel DB
    Public Sub SyncLogsToParallelDB()
        ' If one month's table fails, the error is shown and the remaining months are skipped for
        ' this pass; the next tick starts again from the oldest month.
        Try


            If oParallelDatabaseDetails.DatabaseName = "" Then
                Exit Sub
            End If

            Dim CurrentDateTime As DateTime
            ' Non-numeric month text throws here and is reported through the catch below.
            Dim NoOfMonths As Integer = CInt(cmb_Months.Text)
            ' Counting back N months and stepping forward one month at a time until past now
            ' visits N + 1 tables, e.g. N = 2 visits the month two back, the previous month and
            ' the current month.
            Dim StartTime As DateTime = Now.AddMonths(-NoOfMonths)
            CurrentDateTime = Now

            Do Until StartTime > CurrentDateTime

                ' Month numbers are not zero-padded, so March gives "DeviceLogs_3_" followed by
                ' the four-digit year.
                Dim Tablename As String = "DeviceLogs_" & StartTime.Month & "_" & StartTime.Year
                Manage.DeviceManagement.SyncParallelDBData(Tablename, oParallelDatabaseDetails)

                StartTime = StartTime.AddMonths(1)

            Loop


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Sync failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

    Public Sub StopDownloadingAttLogs()
        StopFlag = True
        ' While a pass is running, the controls are left as they are; the flag only records the
        ' request.
        If UploadLogsrunningTest1 = False Then
            CheckStopDownloading()
        End If
    End Sub

    Public Function CheckStopDownloading() As Boolean
        ' DoEvents lets pending UI messages run before the flag is read, which can include other
        ' click handlers.
        Application.DoEvents()
        If StopFlag = True Then
            btn_Start.Enabled = True
            btn_Stop.Enabled = False
            GroupSettings.Enabled = True
            Return True
        End If
        Return False
    End Function
End Class
