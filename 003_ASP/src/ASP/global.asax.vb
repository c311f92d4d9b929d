Imports System.Web.SessionState
Imports System.Net
Imports System.Web.Mail
Imports eTimeTrackLiteLibrary
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Timers
Imports System.Web
Imports System.Web.Services.WebService
Imports eTimeTrackLiteLibrary.Data
Imports System.Web.Mail.SmtpMail
Imports System.Data.SqlClient



Namespace ASP
''' <summary>
''' Runs the web application's background device import. Application_Start plants a cache item, and
''' its removal starts an endless loop. On every pass the loop reloads settings from the source
''' named in Settings.txt, then drains the database dumps of device logs, user operations,
''' attendance photos and MUAI JSON batches. After that it runs the scheduled FTP export and the
''' absentee SMS job. The Shared fields hold the settings each pass loads, and the helpers below
''' read them, so ProcessDeviceLogs must load them before any helper runs.
''' </summary>
Public Class global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Key of the single cache item whose removal starts processing. RegisterCacheEntry refuses a
    ''' second registration while an item under this key is still cached.
    ''' </summary>
    Const torraNiaCacheItemKey As String = "torraNiaCacheItem"
    ''' <summary>
    ''' Parallel export settings, loaded at the start of every pass by
    ''' GetParallelDatabaseExportDetails. UploadLogsToParallelDatabase and ToSqlText read them, and
    ''' they are passed to the library for monthwise logs and photos. The field stays Nothing until
    ''' the first successful load, so any use before that throws inside the caller's Try.
    ''' </summary>
    Private Shared oParallelDatabaseDetails As Data.Master.ParallelDatabaseDetails
    ''' <summary>
    ''' Maps a verification mode code to its display name. LoadVerificationMode rebuilds it on every
    ''' pass, and it is passed to the library. The MUAI log import indexes it directly, so a mode
    ''' code missing from the map throws and abandons the rest of that phase for the pass.
    ''' </summary>
    Private Shared dictVerifyMode As New Dictionary(Of String, String)
    Private Shared timer As Timers.Timer
    Private Shared timer1 As Timers.Timer
    ''' <summary>
    ''' Master settings refreshed on every pass. CheckDeviceExists uses them to build the metadata
    ''' table sent to the activation service.
    ''' </summary>
    Private Shared ObjMasterSettings As New Data.Admin.MasterSettings
    ''' <summary>
    ''' FTP export settings, reloaded on every pass by GetFTPFormatSettings. They cover the enable
    ''' flag, run schedule, file naming, field layout, separator, server, directory and proxy, and
    ''' they are read by the FTP block, CreateFormat and UploadAttLogsFileOnFTPServer.
    ''' </summary>
    Private Shared oFTPFormatSettings As eTimeTrackLiteLibrary.Data.Master.FormatSettings
    ''' <summary>
    ''' Absentee SMS settings, reloaded on every pass by GetSMSDetails. The SMS block reads the
    ''' enable flag, last run date and the begin and end times of the sending window.
    ''' </summary>
    Private Shared oSMSAlertDetails As Data.Master.SMSDetails
    ''' <summary>
    ''' Message of the most recent settings load (parallel database, FTP or SMS). Each load
    ''' overwrites it, so only the latest one survives.
    ''' </summary>
    Private Shared ErrorMessage As String = ""

    ''' <summary>
    ''' Captures the URL of the first request, because every later library call receives
    ''' Application("GlobalPageRequestURL"). It then registers the cache item whose removal starts
    ''' the background loop.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The URL is stored both in application state and on ServiceManagement.CurrentPageURL.
            ' When no request is available during start-up, reading Request raises HttpException,
            ' which is handled below.
            Application("GlobalPageRequestURL") = System.Web.HttpContext.Current.Request.Url.ToString()
            eTimeTrackLiteLibrary.Manage.ServiceManagement.CurrentPageURL = System.Web.HttpContext.Current.Request.Url.ToString()
        Catch ex As System.Web.HttpException
            ' An empty string keeps the many later .ToString() calls on this entry from failing on
            ' Nothing.
            Application("GlobalPageRequestURL") = ""
        End Try
        ' Registration runs even when the URL could not be read, so processing starts in both
        ' cases.
        RegisterCacheEntry()
    End Sub

    ''' <summary>
    ''' When the application ends, we just clear the application memory. 
    ''' There is no other code that needs run.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        Application.Clear()
    End Sub

    ''' <summary>
    ''' Create the cache item on the local server. Its removal starts
    ''' the background processing loop.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RegisterCacheEntry() As Boolean
        '// Check to see if this item is already in the cache.
        If (Not HttpContext.Current.Cache(torraNiaCacheItemKey) Is Nothing) Then
            '// If it is, exit.
            Return False
        End If

        '// If not, add it to the cache.
        HttpContext.Current.Cache.Add(torraNiaCacheItemKey, _
            "torraNiaService", Nothing, DateTime.MaxValue, _
            TimeSpan.FromSeconds(10), Caching.CacheItemPriority.Normal, _
            New Caching.CacheItemRemovedCallback(AddressOf CacheItemRemovedCallback))

        ' The item added above never expires absolutely but has a 10-second sliding window. Once
        ' it is no longer read, the cache removes it and calls CacheItemRemovedCallback, which
        ' starts the processing loop. The result only tells whether this call added the item;
        ' Application_Start ignores it.
        Return True
       
    End Function

     
     
    ''' <summary>
    ''' Runs on the thread that raises the cache removal and never returns, because the While loop
    ''' has no exit. It therefore becomes the one long-lived worker for all device processing. It
    ''' never registers the cache item again, so if this loop ends, nothing restarts processing
    ''' until the application starts again. The key, value and reason arguments are not read.
    ''' </summary>
    Public Sub CacheItemRemovedCallback(ByVal key As String, _
                        ByVal value As Object, _
                        ByVal reason As System.Web.Caching.CacheItemRemovedReason)

        While (True)
            Dim DirPath As String = ""

            ' Any exception that escapes a pass is swallowed here so the loop keeps running. Each
            ' phase inside ProcessDeviceLogs also has its own Try, so one failing phase does not
            ' stop the later ones in the same pass.
            Try
                Dim AppPath As String = System.AppDomain.CurrentDomain.BaseDirectory
                AppPath = AppPath.Substring(1, AppPath.LastIndexOf("\"))

                ' The application base directory is where Settings.txt, the ErrorFiles and Logs
                ' folders and the temporary FTP export files are looked up.
                DirPath = System.AppDomain.CurrentDomain.BaseDirectory & ""
                ProcessDeviceLogs(DirPath)
            Catch ex As Exception
            End Try
            ' A forced collection after each pass frees the DataSets, byte arrays and batch
            ' strings of that pass before the next one starts. The 100 ms sleep then sets the
            ' polling rate, which is about ten passes a second when the dumps are empty.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Assigns a new dictionary rather than clearing the old one, so code still holding the
    ''' previous map keeps a complete copy while the library fills the new one from the settings
    ''' source.
    ''' </summary>
    Private Sub LoadVerificationMode(ByVal sSource As String)
        dictVerifyMode = New Dictionary(Of String, String)
        eTimeTrackLiteLibrary.Manage.ServiceManagement.GetVerificationMode(dictVerifyMode, sSource, Application("GlobalPageRequestURL").ToString())
    End Sub

    ''' <summary>
    ''' Performs one full pass, and the order matters. Folders and settings are located first, then
    ''' five loads fill the Shared fields that every helper reads. After that, each phase reads its
    ''' dump table, handles each row and deletes it. A row is deleted when it is handled, or when
    ''' its device is unknown or not activated. A row whose handler reports failure stays and is
    ''' retried on the next pass. An exception inside a row abandons the remaining rows of that
    ''' phase until the next pass.
    ''' </summary>
    Public Sub ProcessDeviceLogs(ByVal strWebFolderPath As Object)
       
        ' The ErrorFiles folder is created up front. Its path is what every handler receives as
        ' DirPath and passes on to ErrorOccured.
        Dim ErrPath As String = strWebFolderPath.ToString() & "\ErrorFiles"
        If (Not System.IO.Directory.Exists(ErrPath)) Then
            System.IO.Directory.CreateDirectory(ErrPath)
        End If
        Dim objErrorObj As New Data.Common.ErrorObj

        Dim strDeviceInfoPath As String = ""
        Dim strSettingsPath As String = ""

        ' Only Settings.txt directly in the base folder counts. If it is missing, strSettingsPath
        ' stays empty and that empty source is passed to every library call.
        Dim ObjDirectoryInfo As DirectoryInfo = New DirectoryInfo(strWebFolderPath)
        Dim AllTextFiles As FileInfo() = ObjDirectoryInfo.GetFiles("*.txt")
        For Each cfi As FileInfo In AllTextFiles
            If cfi.Name = "Settings.txt" Then
                strSettingsPath = cfi.FullName
            End If
        Next
        If ObjDirectoryInfo.Exists Then
            Dim Directories As DirectoryInfo() = ObjDirectoryInfo.GetDirectories()
            For Each Directory As DirectoryInfo In Directories
                If Directory.Name = "DeviceInfo" Then
                    strDeviceInfoPath = Directory.FullName
                End If
            Next
        End If

        ' Passed down as DirPath to CheckDeviceExists and each handler.
        Dim torraNiaCachePath As String = ErrPath
        ' These five loads must run before any phase. The phases and helpers read
        ' oParallelDatabaseDetails, oFTPFormatSettings, oSMSAlertDetails and dictVerifyMode, and
        ' CheckDeviceExists reads ObjMasterSettings.
        GetParallelDatabaseExportDetails(strSettingsPath)
        GetFTPFormatSettings(strSettingsPath)
        GetSMSDetails(strSettingsPath)
        LoadVerificationMode(strSettingsPath)
        ' The master settings load uses the same source and URL. Its error object is replaced
        ' right after, so each later phase starts with an empty one.
        ServiceManagement.GetMasterSettingsDetails(ObjMasterSettings, objErrorObj, strSettingsPath, Application("GlobalPageRequestURL").ToString, False)

        objErrorObj = New Data.Common.ErrorObj

        Try
            Dim oDataset As New DataSet
            ' Phase one handles raw attendance transaction dumps. Each row name is split on
            ' underscores: element 1 is the transaction stamp and element 2 the device serial. For
            ' example, a name such as T_123_SN01 gives stamp 123 and serial SN01. A name with
            ' fewer than three parts throws and ends this phase for the pass.
            ServiceManagement.GetDeviceTransactionDump(oDataset, strSettingsPath, Application("GlobalPageRequestURL").ToString())
            For i = 0 To oDataset.Tables(0).Rows.Count - 1
                Dim DeviceTransactionName As String = oDataset.Tables(0).Rows(i)("DeviceTransactionName")
                Dim DeviceTransactionData As String = oDataset.Tables(0).Rows(i)("DeviceTransactionData")
                Dim DeviceTransactionNameData() As String = DeviceTransactionName.Split("_")
                Dim TransactionStamp As String = DeviceTransactionNameData(1).ToString()
                Dim isDirtyRecord As Boolean = False
                Dim isDirty As Boolean

                objErrorObj = New Data.Common.ErrorObj
                Dim DeviceId As Integer = 0
                Dim retValue As Integer = 0
                Dim FaceDeviceType As String = ""
                Dim ValidActivatedDevice As Boolean = False
                Dim VStatus As String = ""
                ' CheckDeviceExists returns False for an unknown serial, and that row is deleted
                ' in the Else branch. Otherwise it reports activation in ValidActivatedDevice, and
                ' retValue receives the master id used by the monthwise import.
                If CheckDeviceExists(DeviceTransactionNameData(2).ToString(), DeviceId, strSettingsPath, torraNiaCachePath, retValue, FaceDeviceType, ValidActivatedDevice) Then

                    If ValidActivatedDevice Then

                        VStatus = "Valid"
                        ' The row is deleted only when the import reports success, which includes
                        ' duplicate primary key errors. Any other error keeps the row, so the same
                        ' batch is imported again on the next pass. The transaction stamp is
                        ' written back when isDirty is set.
                        If AddMonthwiseDeviceLogs(DeviceId, DeviceTransactionData, isDirty, isDirtyRecord, DeviceTransactionNameData(2).ToString(), strSettingsPath, torraNiaCachePath, retValue) Then
                            If isDirty Then
                                If UpdateDeviceTransactionStamp(DeviceTransactionNameData(2).ToString(), TransactionStamp, strSettingsPath) Then
                                Else
                                End If
                            End If
                            ' The dump row is removed by its DeviceTransactionId column, after the
                            ' logs are stored.
                            ServiceManagement.DeleteTransaction(oDataset.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        End If
                    Else
                        ' A device that exists but fails the activation check has its data
                        ' discarded and its status set to W-Error. Valid devices get Valid. The
                        ' status update runs in both cases, and its failure is ignored so it
                        ' cannot stop the phase.
                        VStatus = "W-Error"
                        ServiceManagement.DeleteTransaction(oDataset.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    End If
                    Try
                        ServiceManagement.UpdateDeviceValidActivationStaus(DeviceTransactionNameData(2).ToString(), VStatus, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try

                Else
                    ServiceManagement.DeleteTransaction(oDataset.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                End If


                ' Dropping the batch text here lets the possibly large string go before the next
                ' row is read.
                DeviceTransactionData = Nothing

            Next
        Catch ex As Exception
        End Try

        Try
            Dim oDataset As New DataSet
            ' Phase two handles device user and operation dumps. Element 1 of the underscore-split
            ' name is the operation stamp and element 2 the serial, as in phase one.
            ServiceManagement.GetDeviceUserDump(oDataset, strSettingsPath, Application("GlobalPageRequestURL").ToString())
            For i As Integer = 0 To oDataset.Tables(0).Rows.Count - 1

                Dim DeviceUserName As String = oDataset.Tables(0).Rows(i)("DeviceUserName")
                Dim DeviceUserData As String = oDataset.Tables(0).Rows(i)("DeviceUserData")
                Dim DeviceTransactionNameData() As String = DeviceUserName.Split("_")
                Dim OpStamp As String = DeviceTransactionNameData(1).ToString()
                Dim DeviceId As Integer = 0
                Dim MasterId As Integer = 0
                Dim FaceDeviceType As String = ""
                Dim ValidActivatedDevice As Boolean = False
                Dim VStatus As String = ""

                If CheckDeviceExists(DeviceTransactionNameData(2).ToString(), DeviceId, strSettingsPath, torraNiaCachePath, MasterId, FaceDeviceType, ValidActivatedDevice) Then

                    If ValidActivatedDevice Then
                        VStatus = "Valid"


                        ' Operation log lines are recorded first. Their failure does not stop the
                        ' user import that follows.
                        If Not AddDeviceOperationLogs(DeviceUserData, DeviceTransactionNameData(2).ToString(), strSettingsPath, torraNiaCachePath) Then
                        End If
                        ' ExecuteOperation applies the USER, FP, FACE, BIODATA, BIOPHOTO and
                        ' USERPIC lines. The row is deleted only when every line succeeded;
                        ' otherwise the whole batch is read again on the next pass.
                        If (ExecuteOperation(DeviceTransactionNameData(2).ToString(), DeviceUserData, strSettingsPath, torraNiaCachePath, DeviceId, MasterId, FaceDeviceType)) Then
                            ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())

                        End If

                        objErrorObj = New Data.Common.ErrorObj
                        ' The operation stamp is recorded whether or not ExecuteOperation
                        ' succeeded and the row was deleted.
                        If UpdateDeviceOpStamp(DeviceTransactionNameData(2).ToString(), OpStamp, strSettingsPath) Then
                        End If
                    Else
                        ' Users sent by a device that exists but is not activated are discarded
                        ' and the device is marked W-Error.
                        ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        VStatus = "W-Error"
                    End If
                    Try
                        ServiceManagement.UpdateDeviceValidActivationStaus(DeviceTransactionNameData(2).ToString(), VStatus, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try

                Else
                    ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                End If
            Next


        Catch ex As Exception
        End Try

        Try
            Dim oDataset As New DataSet
            ' Phase three handles attendance photos. The stored bytes are also decoded as ASCII
            ' text, so AddAttendancePhoto can parse the text header while still cutting the binary
            ' image out of the raw bytes.
            ServiceManagement.GetAttendancePhotoDump(oDataset, strSettingsPath, Application("GlobalPageRequestURL").ToString())
            For i As Integer = 0 To oDataset.Tables(0).Rows.Count - 1

                Dim AttendancePhotoName As String = oDataset.Tables(0).Rows(i)("AttendancePhotoName")
                ' The column is expected to hold a byte array. Any other content fails the CType
                ' and ends this phase for the pass.
                Dim AttendancePhotoData() As Byte = CType(oDataset.Tables(0).Rows(i)("AttendancePhotoData"), Byte())
                Dim strAttendancePhotoData As String = System.Text.Encoding.ASCII.GetString(AttendancePhotoData)
                Dim AttendancePhotoNameData() As String = AttendancePhotoName.Split("_")
                ' Element 0 of the name, lowercased with "photostamp" removed, gives the stamp;
                ' for example "PhotoStamp42" becomes "42". Element 1 is the serial.
                Dim AttendancePhotoStamp As String = AttendancePhotoNameData(0).ToString().ToLower.Replace("photostamp", "")
                Dim DeviceId As Integer = 0
                Dim MasterId As Integer = 0
                Dim FaceDeviceType As String = ""
                Dim ValidActivatedDevice As Boolean = False
                Dim VStatus As String = ""

                If CheckDeviceExists(AttendancePhotoNameData(1).ToString(), DeviceId, strSettingsPath, torraNiaCachePath, MasterId, FaceDeviceType, ValidActivatedDevice) Then

                    If ValidActivatedDevice Then
                        VStatus = "Valid"
                        ' The row is deleted when AddAttendancePhoto returns True. That also
                        ' happens for payloads that are not upload-photo commands and for photos
                        ' stored as blacklisted logs.
                        If (AddAttendancePhoto(AttendancePhotoNameData(1).ToString(), strAttendancePhotoData, strSettingsPath, torraNiaCachePath, AttendancePhotoData, DeviceId)) Then
                            ServiceManagement.DeleteAttendancePhoto(oDataset.Tables(0).Rows(i)("AttendancePhotoId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        End If
                        objErrorObj = New Data.Common.ErrorObj
                        ' The photo stamp is written whether or not the photo row was removed.
                        If UpdateDeviceAttendancePhotoStamp(AttendancePhotoNameData(1).ToString(), AttendancePhotoStamp, strSettingsPath) Then
                        End If
                    Else
                        ServiceManagement.DeleteAttendancePhoto(oDataset.Tables(0).Rows(i)("AttendancePhotoId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        VStatus = "W-Error"
                    End If
                    Try
                        ServiceManagement.UpdateDeviceValidActivationStaus(AttendancePhotoNameData(2).ToString(), VStatus, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try

                Else
                    ServiceManagement.DeleteAttendancePhoto(oDataset.Tables(0).Rows(i)("AttendancePhotoId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                End If
            Next


        Catch ex As Exception
        End Try

        'FTP Upload
        Dim isTaskCompleted As Boolean = False
        Try
            If Not isTaskCompleted Then
                ' Phase four is the scheduled FTP export. It runs only when EnableFTPSettings is
                ' "1", and GetFTPFormatSettings starts that flag at "0".
                If oFTPFormatSettings.EnableFTPSettings = "1" Then
                    Dim strLastRunDate As String = ""
                    strLastRunDate = oFTPFormatSettings.LastRunTime
                    ' A last run time containing "1900" has those characters replaced with the
                    ' current year before it is parsed.
                    If (strLastRunDate.Contains("1900")) Then
                        strLastRunDate = strLastRunDate.Replace("1900", Now.Year)
                    End If
                    ' The next run falls on the day after the last run, at the hour and minute of
                    ' DailyRunTime. The export starts on the first pass after that moment. For
                    ' example, with DailyRunTime 06:30 and a last run on day D, it fires on the
                    ' first pass after 06:30 on day D+1.
                    Dim strNewLastRunDate = DateAdd(DateInterval.Day, 1, CDate(strLastRunDate))
                    Dim strFinalRunDateTime = CDate(strNewLastRunDate.ToString("yyyy-MM-dd") & " " & CDate(oFTPFormatSettings.DailyRunTime).ToString("HH") & ":" & CDate(oFTPFormatSettings.DailyRunTime).ToString("mm"))
                    If Now > strFinalRunDateTime Then


                        ' Custom reports export every day from the last run date through today,
                        ' using the eight configured fields. Any other report type exports only
                        ' today, in a fixed-width layout with no separators.
                        If oFTPFormatSettings.FTPReportType = "Custom" Then

                            Dim strLastRunDateFrom As String = CDate(strLastRunDate).ToString("yyyy-MM-dd")
                            Dim StrLastRunDateTo As String = Now.ToString("yyyy-MM-dd")
                            Dim FinalLogsData As New DataView
                            Dim Error1_obj_main As New Data.Common.ErrorObj
                            Dim EMPLOGSDATA_WEB As New DataView
                            Dim myCondition As String = ""
                            ' The # marks make DataView date literals covering the whole range
                            ' from midnight of the first day to the end of today. The loop below
                            ' then filters that range one day at a time.
                            myCondition = " Logdate>=#" & strLastRunDateFrom & " 00:00# and Logdate<=#" & StrLastRunDateTo & " 23:59:59#"
                            ServiceManagement.GetEmployeeLogsForCustomExport(EMPLOGSDATA_WEB, "", myCondition, Error1_obj_main, strLastRunDateFrom, StrLastRunDateTo, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                            If objErrorObj.Message = "" Then
                                ' When the range has no logs, nothing is uploaded and the upload
                                ' settings are not updated, so the schedule check passes again on
                                ' the next pass.
                                If EMPLOGSDATA_WEB.Count > 0 Then
                                    isTaskCompleted = True
                                    Dim UpdatedLogDate As Date = CDate(strLastRunDateFrom)
                                    ' One file is produced per calendar day. Each day filters its
                                    ' own view over a copy of the whole range, and a day with no
                                    ' rows produces no file.
                                    While UpdatedLogDate <= CDate(StrLastRunDateTo)
                                        ' The range view is copied to a table on every day so that
                                        ' a fresh filtered DataView can be built over it.
                                        Dim EMPLOGSDATA_WEB_Datatable As DataTable = EMPLOGSDATA_WEB.ToTable()
                                        Dim FilterQuery As String = " Logdate>=#" & UpdatedLogDate.ToString("yyyy-MM-dd 00:00") & "# and Logdate<=#" & UpdatedLogDate.ToString("yyyy-MM-dd 23:59") & "# "
                                        Dim updatedEMPLOGSDATA_WEB As DataView = New DataView(EMPLOGSDATA_WEB_Datatable, FilterQuery, "", DataViewRowState.CurrentRows)

                                        If updatedEMPLOGSDATA_WEB.Count > 0 Then
                                            Dim i1 As Integer = 0
                                            Dim sb As New System.Text.StringBuilder
                                            ' The file name is PrefixFileName, then the day
                                            ' formatted with the FileName pattern, a dot and
                                            ' FileExtenstion, placed in the base folder. For
                                            ' example, prefix "ATT", pattern "ddMMyy" and
                                            ' extension "txt" give ATT, six digits and ".txt".
                                            Dim items As String = System.AppDomain.CurrentDomain.BaseDirectory & "\" & Trim(oFTPFormatSettings.PrefixFileName) & UpdatedLogDate.ToString(oFTPFormatSettings.FileName) & "." & oFTPFormatSettings.FileExtenstion
                                            While updatedEMPLOGSDATA_WEB.Count > i1
                                                Dim DeviceId As String = ""
                                                Try
                                                    ' SerialNumber and DeviceFName are read inside Try
                                                    ' blocks, so a missing or null column leaves them
                                                    ' empty instead of stopping the export. UserId,
                                                    ' EmployeeCode, LogDate and Direction are read
                                                    ' without such a guard.
                                                    DeviceId = updatedEMPLOGSDATA_WEB(i1)("SerialNumber")
                                                Catch ex As Exception

                                                End Try

                                                Dim DeviceSName As String = ""
                                                Try
                                                    DeviceSName = updatedEMPLOGSDATA_WEB(i1)("DeviceFName")
                                                Catch ex As Exception

                                                End Try
                                                Dim EmployeeCode As String
                                                EmployeeCode = updatedEMPLOGSDATA_WEB(i1)("UserId")

                                                Dim Name As String
                                                Name = updatedEMPLOGSDATA_WEB(i1)("EmployeeCode")

                                                Dim LogData As String
                                                LogData = updatedEMPLOGSDATA_WEB(i1)("LogDate")

                                                Dim Direction As String
                                                Direction = updatedEMPLOGSDATA_WEB(i1)("Direction")
                                                Dim DeviceDirection As String
                                                ' The direction text becomes the value CreateFormat
                                                ' compares. "in" gives 0, "out" gives 1, and
                                                ' anything else is treated as alternating, in which
                                                ' case CreateFormat looks up the previous punch.
                                                If Direction = "in" Then
                                                    Direction = 0
                                                    DeviceDirection = "in"
                                                ElseIf Direction = "out" Then
                                                    Direction = 1
                                                    DeviceDirection = "out"
                                                Else
                                                    DeviceDirection = "altinout"
                                                    Direction = "0"
                                                End If
                                                Dim LogFormat As String = ""
                                                ' This separator is used only to trim the end of the
                                                ' finished line. CreateFormat resolves the same
                                                ' setting again for each field.
                                                Dim fieldseperator As String = oFTPFormatSettings.FieldSeperator
                                                Dim Seperator As String = ""
                                                If fieldseperator = "Comma" Then
                                                    Seperator = ","
                                                ElseIf fieldseperator = "Space" Then
                                                    Seperator = " "
                                                ElseIf fieldseperator = "Tab" Then
                                                    Seperator = vbTab
                                                ElseIf fieldseperator = "None" Then
                                                    Seperator = ""
                                                End If
                                                ' Eight CreateFormat calls append the eight
                                                ' configured fields to LogFormat in order, each
                                                ' followed by the separator. A field name that
                                                ' matches none of CreateFormat's kinds adds nothing.
                                                CreateFormat(oFTPFormatSettings.Field_1_Name, oFTPFormatSettings.Field_1_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_2_Name, oFTPFormatSettings.Field_2_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_3_Name, oFTPFormatSettings.Field_3_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_4_Name, oFTPFormatSettings.Field_4_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_5_Name, oFTPFormatSettings.Field_5_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_6_Name, oFTPFormatSettings.Field_6_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_7_Name, oFTPFormatSettings.Field_7_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                                CreateFormat(oFTPFormatSettings.Field_8_Name, oFTPFormatSettings.Field_8_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, DeviceId, DeviceSName, EmployeeCode, Name, LogData, Direction, DeviceDirection, LogFormat, strSettingsPath, Application("GlobalPageRequestURL").ToString())

                                                ' A line already present in the Logs lookup file is
                                                ' left out of the export. Kept lines after the first
                                                ' row are preceded by a line break.
                                                If Not (CheckDuplicateValue(LogFormat, oFTPFormatSettings.FileName)) Then
                                                    ' Removes the separator left after the last field
                                                    ' before the line is added.
                                                    LogFormat = LogFormat.TrimEnd(Seperator)
                                                    If i1 = 0 Then
                                                        sb.Append(LogFormat)
                                                    Else
                                                        sb.AppendLine()
                                                        sb.Append(LogFormat)
                                                    End If

                                                End If
                                                i1 = i1 + 1
                                            End While

                                            ' UploadAttLogsFileOnFTPServer rethrows upload errors.
                                            ' These jump to the Catch at the end of the FTP block
                                            ' and skip the settings update below, so the schedule
                                            ' check passes again on later passes.
                                            UploadAttLogsFileOnFTPServer(items, sb.ToString)
                                        End If
                                        ' Moves to the next calendar day until the day after today
                                        ' is reached.
                                        UpdatedLogDate = DateAdd(DateInterval.Day, 1, UpdatedLogDate)
                                    End While
                                    Error1_obj_main = New Data.Common.ErrorObj
                                    ' Called once, only after every day in the range has been
                                    ' uploaded without an exception.
                                    ServiceManagement.UpdateFTPUploadSettings(Error1_obj_main, strSettingsPath, Application("GlobalPageRequestURL").ToString())

                                End If
                            End If
                            ' Resetting the flag means each pass evaluates the schedule again from
                            ' the freshly loaded settings.
                            isTaskCompleted = False
                        Else
                            Dim ParallelDeviceId As Integer = 0

                            Try
                                Dim ErrObject_GetFtpSettings As New Data.Common.ErrorObj
                                Dim p_iParallelDeviceId As String = ParallelDeviceId
                                ' The mobile device id is read through a String and converted
                                ' back. If the lookup fails, it stays 0 and only device 1 is
                                ' excluded below.
                                ServiceManagement.GetMobileDeviceId(p_iParallelDeviceId, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                                ParallelDeviceId = p_iParallelDeviceId
                            Catch ex As Exception

                            End Try
                            ' The fixed-width export always covers today only, from midnight to
                            ' the end of the day.
                            Dim strLastRunDateFrom As String = Now.ToString("yyyy-MM-dd")
                            Dim StrLastRunDateTo As String = Now.ToString("yyyy-MM-dd")
                            Dim FinalLogsData As New DataView
                            Dim Error1_obj_main As New Data.Common.ErrorObj
                            Dim EMPLOGSDATA_WEB As New DataView
                            Dim myCondition As String = ""
                            ' Logs from device id 1 are always excluded, and so are the mobile
                            ' device's logs when a mobile device id was found.
                            If (ParallelDeviceId > 0) Then
                                myCondition = " Logdate>=#" & strLastRunDateFrom & " 00:00# and Logdate<=#" & StrLastRunDateTo & " 23:59:59# and DeviceId not in(1," & ParallelDeviceId & ") "
                            Else
                                myCondition = " Logdate>=#" & strLastRunDateFrom & " 00:00# and Logdate<=#" & StrLastRunDateTo & " 23:59:59# and DeviceId <> 1 "
                            End If
                            ServiceManagement.GetEmployeeLogsForCustomExport(EMPLOGSDATA_WEB, "", myCondition, Error1_obj_main, strLastRunDateFrom, StrLastRunDateTo, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                            If objErrorObj.Message = "" Then
                                If EMPLOGSDATA_WEB.Count > 0 Then
                                    isTaskCompleted = True
                                    Dim UpdatedLogDate As Date = CDate(strLastRunDateFrom)
                                    While UpdatedLogDate <= CDate(StrLastRunDateTo)
                                        Dim EMPLOGSDATA_WEB_Datatable As DataTable = EMPLOGSDATA_WEB.ToTable()
                                        Dim FilterQuery As String = " Logdate>=#" & UpdatedLogDate.ToString("yyyy-MM-dd 00:00") & "# and Logdate<=#" & UpdatedLogDate.ToString("yyyy-MM-dd 23:59") & "# "
                                        Dim updatedEMPLOGSDATA_WEB As DataView = New DataView(EMPLOGSDATA_WEB_Datatable, FilterQuery, "", DataViewRowState.CurrentRows)

                                        If updatedEMPLOGSDATA_WEB.Count > 0 Then
                                            Dim i1 As Integer = 0
                                            Dim sb As New System.Text.StringBuilder
                                            ' The file name here is fixed: a constant prefix, the
                                            ' day as ddMMyyyy and the .csv extension.
                                            Dim items As String = System.AppDomain.CurrentDomain.BaseDirectory & "\" & "MUMBAI_" & UpdatedLogDate.ToString("ddMMyyyy") & ".csv"
                                            While updatedEMPLOGSDATA_WEB.Count > i1
                                                Dim DeviceId As String = ""
                                                Try
                                                    DeviceId = updatedEMPLOGSDATA_WEB(i1)("SerialNumber")
                                                Catch ex As Exception

                                                End Try

                                                Dim DeviceSName As String = ""
                                                Try
                                                    DeviceSName = updatedEMPLOGSDATA_WEB(i1)("DeviceFName")
                                                Catch ex As Exception

                                                End Try
                                                Dim EmployeeCode As String
                                                EmployeeCode = updatedEMPLOGSDATA_WEB(i1)("UserId")

                                                Dim Name As String
                                                Name = updatedEMPLOGSDATA_WEB(i1)("EmployeeCode")

                                                Dim LogData As String
                                                LogData = updatedEMPLOGSDATA_WEB(i1)("LogDate")

                                                Dim DeviceName As String
                                                DeviceName = updatedEMPLOGSDATA_WEB(i1)("DeviceSName")

                                                Dim intDeviceName As Integer = 0
                                                Dim StrEmployeeCode As String = EmployeeCode
                                                ' Employee codes shorter than 8 characters are
                                                ' left-padded with zeros, so "1234" becomes
                                                ' "00001234". Longer codes pass unchanged.
                                                If EmployeeCode.Length < 8 Then
                                                    StrEmployeeCode = EmployeeCode.PadLeft(8, "0")
                                                End If
                                                ' Device short names that parse as integers are
                                                ' padded to 4 digits, so "7" becomes "0007". A
                                                ' non-numeric name throws inside the Try and is used
                                                ' as it is.
                                                Try
                                                    intDeviceName = CInt(DeviceName)
                                                    If intDeviceName.ToString.Length < 4 Then
                                                        DeviceName = DeviceName.PadLeft(4, "0")
                                                    End If
                                                Catch ex As Exception

                                                End Try


                                                Dim Direction As String
                                                Direction = updatedEMPLOGSDATA_WEB(i1)("Direction")
                                                Dim DeviceDirection As String
                                                ' Only in and out punches are exported, as P10 and
                                                ' P20. Alternating punches produce no line.
                                                If Direction = "in" Then
                                                    DeviceDirection = "P10"
                                                ElseIf Direction = "out" Then
                                                    DeviceDirection = "P20"
                                                Else
                                                    DeviceDirection = "altinout"
                                                End If
                                                Dim LogFormat As String = ""
                                                If DeviceDirection <> "altinout" Then
                                                    ' Each line holds, with no separators: the direction
                                                    ' code, the device name, the punch date as yyyyMMdd
                                                    ' and time as HHmmss, the export date and time in
                                                    ' the same formats, and the padded employee code
                                                    ' twice. For example, an in punch at 08:05:09 from
                                                    ' device "7" by code "1234" gives P10, 0007, the
                                                    ' date digits, 080509, the export stamp, then
                                                    ' 00001234 twice.
                                                    LogFormat = LogFormat & DeviceDirection
                                                    LogFormat = LogFormat & DeviceName
                                                    LogFormat = LogFormat & CDate(LogData).ToString("yyyyMMdd")
                                                    LogFormat = LogFormat & CDate(LogData).ToString("HHmmss")
                                                    LogFormat = LogFormat & Now.ToString("yyyyMMdd")
                                                    LogFormat = LogFormat & Now.ToString("HHmmss")
                                                    LogFormat = LogFormat & StrEmployeeCode
                                                    LogFormat = LogFormat & StrEmployeeCode
                                                    ' The same Logs lookup file is consulted as in the
                                                    ' custom layout, so a line already listed there is
                                                    ' left out.
                                                    If Not (CheckDuplicateValue(LogFormat, oFTPFormatSettings.FileName)) Then
                                                        If i1 = 0 Then
                                                            sb.Append(LogFormat)
                                                        Else
                                                            sb.AppendLine()
                                                            sb.Append(LogFormat)
                                                        End If

                                                    End If
                                                End If

                                                i1 = i1 + 1
                                            End While
                                            ' Each day's file is uploaded as soon as it is built.
                                            ' A failure here leaves later days unexported for this
                                            ' pass and skips the settings update.
                                            UploadAttLogsFileOnFTPServer(items, sb.ToString)
                                        End If

                                        UpdatedLogDate = DateAdd(DateInterval.Day, 1, UpdatedLogDate)
                                    End While
                                    Error1_obj_main = New Data.Common.ErrorObj
                                    ServiceManagement.UpdateFTPUploadSettings(Error1_obj_main, strSettingsPath, Application("GlobalPageRequestURL").ToString())

                                End If
                            End If
                            isTaskCompleted = False
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure in the FTP block lands here, including a rethrown upload error or an
            ' unparsable date or time setting. The settings update is skipped in that case.
            isTaskCompleted = False


        End Try

        'FTP Upload End
        'SMS Module
        Try
            ' Phase five is the absentee SMS job. It runs only when SMSForAbsentees is set.
            If oSMSAlertDetails.SMSForAbsentees Then
                Dim isAbsenteeSMSCompleted As Boolean = False

                ' The last run date is cut to yyyy-MM-dd, so its time of day plays no part in the
                ' schedule.
                Dim strLastRunDate As String = CDate(oSMSAlertDetails.LastRunDate).ToString("yyyy-MM-dd")
                Dim strBeginTime As String = CDate(oSMSAlertDetails.AbsentBeginTime).ToString("HH:mm")
                Dim strEndTime As String = CDate(oSMSAlertDetails.AbsentEndTime).ToString("HH:mm")
                ' Begin and end are reduced to HH:mm, so only their time of day is compared below.
                Dim dtBeginTime As Date = CDate(strBeginTime)
                Dim dtEndTime As Date = CDate(strEndTime)
                ' The job becomes eligible at midnight of the day after LastRunDate, and then only
                ' while the clock is inside the begin–end window. For example, with a 10:00 to
                ' 11:00 window, a pass at 10:30 runs the job and a pass at 11:30 does not. The job
                ' repeats on every pass inside the window for as long as the loaded LastRunDate
                ' stays the same.
                Dim strNewLastRunDate = CDate(DateAdd(DateInterval.Day, 1, CDate(strLastRunDate)).ToString("yyyy-MM-dd"))
                If Now > strNewLastRunDate Then
                    If DateTime.Now.TimeOfDay >= dtBeginTime.TimeOfDay Then
                        If DateTime.Now.TimeOfDay <= dtEndTime.TimeOfDay Then
                            ' Attendance is recalculated for all employees (EmployeeId>0), from
                            ' the first day after the last run to today, before absentee messages
                            ' are sent for the same range.
                            ServiceManagement.CalculateAttendanceProcess(strNewLastRunDate.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd"), "EmployeeId>0", strSettingsPath, Application("GlobalPageRequestURL").ToString())
                            objErrorObj = New Data.Common.ErrorObj
                            ServiceManagement.SendAbsenteeSMS(objErrorObj, oSMSAlertDetails, strSettingsPath, Application("GlobalPageRequestURL").ToString(), strNewLastRunDate.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd"))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        'SMSModule End
        'CustomDll  Module
        Try
            Dim oDataset_CustomDll As New DataSet
            ' Phase six handles MUAI attendance batches sent as JSON. Here the serial is element 1
            ' of the underscore-split name, not element 2 as in phase one.
            ServiceManagement.GetMUAIDeviceTransactionDump(oDataset_CustomDll, strSettingsPath, Application("GlobalPageRequestURL").ToString())
            For i = 0 To oDataset_CustomDll.Tables(0).Rows.Count - 1
                Dim DeviceTransactionName As String = oDataset_CustomDll.Tables(0).Rows(i)("DeviceTransactionName")
                Dim DeviceTransactionData As String = oDataset_CustomDll.Tables(0).Rows(i)("DeviceTransactionData")
                Dim DeviceTransactionNameData() As String = DeviceTransactionName.Split("_")
                Dim isDirtyRecord As Boolean = False

                objErrorObj = New Data.Common.ErrorObj
                Dim DeviceId As Integer = 0
                Dim retValue As Integer = 0
                Dim FaceDeviceType As String = ""
                Dim ValidActivatedDevice As Boolean = False
                Dim VStatus As String = ""
                If CheckDeviceExists(DeviceTransactionNameData(1).ToString(), DeviceId, strSettingsPath, torraNiaCachePath, retValue, FaceDeviceType, ValidActivatedDevice) Then

                    If ValidActivatedDevice Then
                        VStatus = "Valid"

                        Dim CurrentLogData As New List(Of eTimeTrackLiteLibrary.Utilities.LogData)
                        ' The batch is a JSON array of LogData. Each punch is turned into a
                        ' DeviceLogs record and saved on its own.
                        CurrentLogData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of eTimeTrackLiteLibrary.Utilities.LogData))(DeviceTransactionData)
                        If CurrentLogData.Count > 0 Then
                            Dim ilog As Integer = 0
                            Dim strErrResult As String = ""
                            While ilog <= CurrentLogData.Count - 1
                                Dim VerificationMode As String = 15
                                ' Device verification codes map as follows: 0 to 15, 1 to 18 and 2
                                ' to 4. Any other value keeps 15. The mapped code is then used as
                                ' the key into dictVerifyMode to get the display name.
                                If Trim(CurrentLogData(ilog).VerificationMode.ToString()) = 0 Then
                                    VerificationMode = 15
                                ElseIf Trim(CurrentLogData(ilog).VerificationMode.ToString()) = 1 Then
                                    VerificationMode = 18
                                ElseIf Trim(CurrentLogData(ilog).VerificationMode.ToString()) = 2 Then
                                    VerificationMode = 4

                                End If
                                Dim objLogs As New Data.Master.DeviceLogs
                                objLogs.DeviceId = DeviceId
                                ' These punches carry no direction, so they are stored as
                                ' alternating, with work code 0 and punch direction 0. Dates are
                                ' rewritten as yyyy-MM-dd HH:mm:ss, and the download time is the
                                ' current minute.
                                objLogs.DeviceDirection = "altinout"
                                objLogs.DeviceEmpCode = Trim(CurrentLogData(ilog).UserCode.ToString())
                                objLogs.LogDateInString = CDate(CurrentLogData(ilog).PunchDate.ToString()).ToString("yyyy-MM-dd HH:mm:ss")
                                objLogs.WorkCode = "0"
                                objLogs.PunchDirectionId = 0
                                objLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm")
                                objLogs.VerifyMode = VerificationMode
                                ' A mapped code with no entry in dictVerifyMode throws here and
                                ' abandons the rest of this phase for the pass, before the row is
                                ' deleted.
                                objLogs.VerifyModeName = dictVerifyMode(objLogs.VerifyMode.ToString())
                                ' Each punch is saved on its own. The error object filled here is
                                ' not checked before the next punch.
                                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogs(objLogs, objErrorObj)
                                Dim EmployeeId As Integer
                                Dim DeviceEmployeeId As Integer = 0
                                Manage.EmployeeManagement.getEmployeeIdbyDeviceCode(objLogs.DeviceEmpCode, "0", EmployeeId, objErrorObj, 0, "", DeviceEmployeeId)
                                Try

                                    ' The parallel upload is tried per punch only until one fails.
                                    ' UploadLogsToParallelDatabase returns its error through
                                    ' strErrResult, and once that is non-empty the remaining
                                    ' punches of this batch are not sent.
                                    If oParallelDatabaseDetails.IsParallelDatabaseDowload Then
                                        If strErrResult = "" Then
                                            UploadLogsToParallelDatabase(objLogs, strErrResult)
                                        End If

                                    End If
                                Catch ex As Exception

                                End Try
                                ilog = ilog + 1

                            End While
                            ' The row is deleted after all of its punches are saved. A batch whose
                            ' list is empty is not deleted at this point.
                            ServiceManagement.DeleteTransaction(oDataset_CustomDll.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        End If

                    Else
                        VStatus = "W-Error"
                        ServiceManagement.DeleteTransaction(oDataset_CustomDll.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    End If
                    Try
                        ServiceManagement.UpdateDeviceValidActivationStaus(DeviceTransactionNameData(1).ToString(), VStatus, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try

                Else
                    ServiceManagement.DeleteTransaction(oDataset_CustomDll.Tables(0).Rows(i)("DeviceTransactionId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                End If
                ' Dropping the batch text here lets the possibly large string go before the next
                ' row is read.
                DeviceTransactionData = Nothing

            Next
        Catch ex As Exception
        End Try

        Try
            Dim oDataset As New DataSet
            ' Phase seven handles MUAI user batches sent as JSON arrays of UsersData. The serial
            ' is again element 1 of the underscore-split name.
            ServiceManagement.GetMUAIDeviceUserDump(oDataset, strSettingsPath, Application("GlobalPageRequestURL").ToString())
            For i As Integer = 0 To oDataset.Tables(0).Rows.Count - 1


                Dim DeviceUserName As String = oDataset.Tables(0).Rows(i)("DeviceUserName")
                Dim DeviceUserData As String = oDataset.Tables(0).Rows(i)("DeviceUserData")
                Dim DeviceTransactionNameData() As String = DeviceUserName.Split("_")
                Dim DeviceId As Integer = 0
                Dim MasterId As Integer = 0
                Dim FaceDeviceType As String = ""
                Dim ValidActivatedDevice As Boolean = False
                Dim VStatus As String = ""

                If CheckDeviceExists(DeviceTransactionNameData(1).ToString(), DeviceId, strSettingsPath, torraNiaCachePath, MasterId, FaceDeviceType, ValidActivatedDevice) Then

                    If ValidActivatedDevice Then
                        Dim objErrordata As New Data.Common.ErrorObj
                        VStatus = "Valid"
                        'Insert Device Employees
                        Dim CurrentEmployeeData As New List(Of eTimeTrackLiteLibrary.Utilities.UsersData)
                        CurrentEmployeeData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of eTimeTrackLiteLibrary.Utilities.UsersData))(DeviceUserData)
                        Dim AllSlaveDevices As New DataView
                        ' Slave devices are loaded only for a master device (MasterId 1).
                        ' Otherwise the view stays empty and no user commands are queued.
                        If MasterId = 1 Then
                            Manage.DeviceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrordata)
                        End If

                        If CurrentEmployeeData.Count > 0 Then
                            Dim index As Integer = 0
                            While index <= CurrentEmployeeData.Count - 1
                                Dim objEmployee As New Data.Master.Employee
                                objErrordata = New Data.Common.ErrorObj

                                Dim Name As String = ""
                                Dim strPassword As String = "0"
                                Dim strCard As String = ""
                                Dim intPrivilege As String = ""
                                Dim strFace As String = ""
                                Dim intWorkCode As String = "10"
                                Dim intFaceIndex As String = "121"
                                Dim strUserCode As String = ""
                                Dim strname As String = ""
                                Dim byteBase64_UserCode() As Byte = Nothing
                                ' UserCode and UserName arrive as Base64-encoded UTF-8 and are
                                ' decoded before use. A value that is not valid Base64 throws and
                                ' ends the phase for this pass.
                                byteBase64_UserCode = Convert.FromBase64String(CurrentEmployeeData(index).UserCode.ToString())
                                strUserCode = System.Text.Encoding.UTF8.GetString(byteBase64_UserCode)
                                byteBase64_UserCode = Nothing
                                byteBase64_UserCode = Convert.FromBase64String(CurrentEmployeeData(index).UserName.ToString())
                                strname = System.Text.Encoding.UTF8.GetString(byteBase64_UserCode)
                                objEmployee.DeviceCode = strUserCode
                                objEmployee.EmployeeName = strname
                                ' The card number is taken as it is, and every MUAI user gets
                                ' privilege 0 with expiry rule 0.
                                strCard = CurrentEmployeeData(index).CardNumber.ToString()
                                intPrivilege = 0
                                objEmployee.DeviceExpiryRule = 0
                                objEmployee.DeviceExpirySartDate = "2000-01-01"
                                objEmployee.DeviceExpiryEndDate = "2025-01-01"


                                ' A non-empty photo is stored encrypted with Encryption64.
                                ' ExecuteDeviceCommands_AddUserToMAIDevice decrypts it again when
                                ' it builds the slave command.
                                If CurrentEmployeeData(index).UserPhotoBase64string.ToString() <> "" Then
                                    strFace = Utilities.Encryption64.Encrypt(CurrentEmployeeData(index).UserPhotoBase64string.ToString(), "YOUR_ENCRYPTION_KEY")
                                End If

                                Dim EmployeeId As Integer = 0
                                ' Only users whose code resolves to an employee id greater than 0
                                ' are saved and forwarded. Others are skipped without any record.
                                Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objEmployee.DeviceCode, 1, EmployeeId, objErrordata, 0, DeviceId, MasterId, "", 0)
                                If EmployeeId > 0 Then
                                    objErrordata = New Data.Common.ErrorObj
                                    ' Links the employee to this device, then saves the name,
                                    ' card, encrypted photo, face index 121 and work code 10.
                                    Manage.DeviceManagement.InsertIntoDeviceUsers(DeviceId, EmployeeId, intPrivilege, objErrordata)
                                    objErrordata = New Data.Common.ErrorObj
                                    Manage.DeviceManagement.SaveEmployeeBioForWebMUAIDevice(EmployeeId, objEmployee.EmployeeName, strCard, strFace, intFaceIndex, intWorkCode, objErrordata)
                                    ' Forwards the user to the slaves in AllSlaveDevices, passing
                                    ' the encrypted photo.
                                    ExecuteDeviceCommands_AddUserToMAIDevice(objEmployee.DeviceCode, objEmployee.EmployeeName, strCard, strFace, AllSlaveDevices)

                                End If

                                index = index + 1
                            End While

                        End If

                        ' The batch row is deleted after the loop, whatever the outcome for each
                        ' user.
                        ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Else
                        ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                        VStatus = "W-Error"
                    End If
                    Try
                        ServiceManagement.UpdateDeviceValidActivationStaus(DeviceTransactionNameData(1).ToString(), VStatus, strSettingsPath, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try

                Else
                    ServiceManagement.DeleteUser(oDataset.Tables(0).Rows(i)("DeviceUserId"), strSettingsPath, Application("GlobalPageRequestURL").ToString())
                End If
            Next


        Catch ex As Exception
        End Try
        'CustomDll Module End
        ObjDirectoryInfo = Nothing
        AllTextFiles = Nothing


    End Sub

    
#Region "FTP Methods"

    ''' <summary>
    ''' Writes the given text to a local file and uploads that file by FTP with WebClient. Only
    ''' SettingsType "FTP" does anything. Exceptions are rethrown, so the calling FTP block stops
    ''' and skips its settings update.
    ''' </summary>
    Public Sub UploadAttLogsFileOnFTPServer(ByVal SourceFileName As String, ByVal sb As String)
        Try

            If oFTPFormatSettings.SettingsType = "FTP" Then
                Dim client As New WebClient()

                Dim file As New System.IO.FileInfo(SourceFileName)
                'Setting Credentials of FTP

                Dim host As String = oFTPFormatSettings.HostName
                Dim user As String = oFTPFormatSettings.UserName
                Dim pwd As String = oFTPFormatSettings.UserPassword
                client.Credentials = New System.Net.NetworkCredential(user, pwd)


                'code added for proxysettings
                If oFTPFormatSettings.EnableProxy = "1" Then
                    Dim ProxyAddress As String = "http://" & oFTPFormatSettings.ProxyAddress
                    Dim ProxyUserName As String = oFTPFormatSettings.ProxyUserName
                    Dim ProxyPassword As String = oFTPFormatSettings.ProxyPassword
                    Dim wp As WebProxy = New WebProxy()
                    wp.Address = New Uri(ProxyAddress)
                    wp.Credentials = New System.Net.NetworkCredential(ProxyUserName, ProxyPassword)
                    client.Proxy = wp
                End If

                Dim directory As String = oFTPFormatSettings.Directory
                Dim strFilePath As String = "ftp://" & host & "/" & directory & "/" & file.Name

                ' Deleting any leftover file first means the Append-mode open below starts with an
                ' empty file.
                If System.IO.File.Exists(SourceFileName) Then
                    System.IO.File.Delete(SourceFileName)
                End If

                Dim fs As FileStream
                Dim sw As StreamWriter
                If (Not System.IO.File.Exists(SourceFileName)) Then
                    fs = New FileStream(SourceFileName, FileMode.Append, FileAccess.Write)
                    sw = New StreamWriter(fs)
                    sw.BaseStream.Seek(0, SeekOrigin.[End])
                Else
                    fs = New FileStream(SourceFileName, FileMode.Truncate, FileAccess.Write)
                    sw = New StreamWriter(fs)
                    sw.BaseStream.Seek(0, SeekOrigin.[End])
                End If
                ' WriteLine adds a final line break after the content.
                sw.WriteLine(sb.ToString)
                sw.Close()
                fs.Close()

                ' The local copy is removed only after a successful upload. When UploadFile
                ' throws, the file stays until the next upload under the same name deletes it.
                client.UploadFile(strFilePath, SourceFileName)

                If System.IO.File.Exists(SourceFileName) Then
                    System.IO.File.Delete(SourceFileName)
                End If


            ElseIf oFTPFormatSettings.SettingsType = "SFTP" Then

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the Logs file named by FileName, in the base folder, holds a line exactly
    ''' equal to LogFormat. A missing or unreadable file counts as no match. Callers pass the
    ''' FileName setting itself, not a dated export name, so every day and both layouts consult the
    ''' same lookup file.
    ''' </summary>
    Public Function CheckDuplicateValue(ByVal LogFormat As String, ByVal FileName As String) As Boolean

        If Not System.IO.Directory.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "Logs") Then
            System.IO.Directory.CreateDirectory(System.AppDomain.CurrentDomain.BaseDirectory + "Logs")
        End If
        Dim TxtFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory + "Logs\" + FileName
        Dim tmpBool As Boolean = False
        Dim tmpCount As Integer = 0
        If True Then
            Try
                Using reader As StreamReader = File.OpenText(TxtFilePath)
                    Dim allLines As String = reader.ReadLine()
                    While allLines IsNot Nothing
                        If allLines = LogFormat Then
                            Return True
                        End If
                        allLines = reader.ReadLine()
                    End While
                    reader.Dispose()
                    reader.Close()
                End Using
            Catch ex As Exception
                Return False
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Appends one configured field, followed by the field separator, to LogFormat, which is passed
    ''' ByRef. The function's own return value is never set. objDropDownList selects the kind of
    ''' field. objTextBoxField holds a pad length, a date format or the first direction text, and
    ''' objTextField2 holds the second direction text.
    ''' </summary>
    Public Function CreateFormat(ByVal objDropDownList As String, ByVal objTextBoxField As String, ByVal objTextField2 As String, ByVal DeviceId As String,
                                 ByVal DeviceName As String, ByVal EmployeeCodeinDevice As String, ByVal EmployeeCode As String, ByVal PunchDateTime As String,
                                  ByVal LogDirection As String, ByVal DeviceDirection As String,
                                 ByRef LogFormat As String, ByVal sSource As String, ByVal sPreviousPage As String)

        Dim fieldseperator As String = oFTPFormatSettings.FieldSeperator
        Dim Seperator As String = ""

        ' Comma, Space, Tab and None map to their characters. Any other setting gives no
        ' separator.
        If fieldseperator = "Comma" Then
            Seperator = ","
        ElseIf fieldseperator = "Space" Then
            Seperator = " "
        ElseIf fieldseperator = "Tab" Then
            Seperator = vbTab
        ElseIf fieldseperator = "None" Then
            Seperator = ""
        End If

        If objDropDownList = "Device SerialNumber" Then
            ' Serial number, device name and both employee codes are left-padded with zeros to the
            ' length in objTextBoxField, when that is set.
            LogFormat = LogFormat & FormatFieldValue(DeviceId, objTextBoxField) & Seperator
        ElseIf objDropDownList = "Device Name" Then
            LogFormat = LogFormat & FormatFieldValue(DeviceName, objTextBoxField) & Seperator
        ElseIf objDropDownList = "Employee Code" Then
            LogFormat = LogFormat & FormatFieldValue(EmployeeCode, objTextBoxField) & Seperator
        ElseIf objDropDownList = "Employee Device Code" Then
            LogFormat = LogFormat & FormatFieldValue(EmployeeCodeinDevice, objTextBoxField) & Seperator
        ElseIf objDropDownList = "Punch Date Time" Then
            ' Here objTextBoxField is a .NET date format string. For example, "HH:mm" applied to a
            ' 14:05 punch gives "14:05".
            LogFormat = LogFormat & CDate(PunchDateTime).ToString(objTextBoxField) & Seperator
        ElseIf objDropDownList = "Direction" Then
            Dim strTextField1 As String = objTextBoxField  'Parameter also contans 'H1
            Dim strTextField2 As String = objTextField2  'Parameter also contans 'H2
            ' For alternating punches, the previous punch decides the text. If it was in, this
            ' punch gets the second text; if it was out, the first. Any other answer appends
            ' neither text nor separator.
            If DeviceDirection = "inout" Then
                If LogDirection = 0 Then
                    LogFormat = LogFormat & strTextField1 & Seperator
                ElseIf LogDirection = 1 Then
                    LogFormat = LogFormat & strTextField2 & Seperator
                End If
            ElseIf DeviceDirection = "altinout" Then
                Dim strDirection As String = ""
                Dim objErrorObj As New Data.Common.ErrorObj
                strDirection = eTimeTrackLiteLibrary.Manage.ServiceManagement.GetLastDirection(CDate(PunchDateTime), EmployeeCodeinDevice, objErrorObj, sSource, sPreviousPage)
                If strDirection = "in" Then
                    LogFormat = LogFormat & strTextField2 & Seperator
                ElseIf strDirection = "out" Then
                    LogFormat = LogFormat & strTextField1 & Seperator
                End If
            ElseIf DeviceDirection = "in" Then
                LogFormat = LogFormat & strTextField1 & Seperator
            ElseIf DeviceDirection = "out" Then
                LogFormat = LogFormat & strTextField2 & Seperator
            End If
        ElseIf objDropDownList = "Time in Minutes" Then
            Dim strTime As String = ""
            ' Minutes since midnight, then padded. For example, 08:30 gives 8*60+30 = 510, which
            ' becomes "00510" with a length of "5".
            strTime = FormatFieldValue((CInt(CDate(PunchDateTime).ToString("HH")) * 60) + CInt(CDate(PunchDateTime).ToString("mm")), objTextBoxField)
            LogFormat = LogFormat & strTime & Seperator
        ElseIf objDropDownList = "Reserved Field" Then
            ' Reserved fields write the configured text exactly as stored.
            Dim Constant10 As String = objTextBoxField
            LogFormat = LogFormat & Constant10 & Seperator
        End If
    End Function
    ''' <summary>
    ''' Left-pads with zeros up to Fieldlength when that is non-empty. For example, "123" with "6"
    ''' gives "000123", and a value that is already long enough is unchanged. A non-numeric length
    ''' throws.
    ''' </summary>
    Public Function FormatFieldValue(ByVal FieldValue As String, ByVal Fieldlength As String) As String
        If Fieldlength <> "" Then
            FieldValue = FieldValue.PadLeft(Fieldlength, "0")
        End If
        Return FieldValue
    End Function
    ''' <summary>
    ''' Returns True when the library leaves no error message.
    ''' </summary>
    Public Function UpdateDeviceTransactionStamp(ByVal SerialNumber As String, ByVal TransactionStamp As String, ByVal sSource As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.ServiceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, TransactionStamp, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        If objErrorObj.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Resolves a serial to DeviceId, MasterId, FaceDeviceType and the stored activation code.
    ''' Returns False on a lookup error or when the id is 0, and True otherwise. Whether the device
    ''' is activated is reported separately in ValidActivatedDevice.
    ''' </summary>
    Function CheckDeviceExists(ByVal SerialNumber As String, ByRef DeviceId As Integer, ByVal sSource As String, ByVal DirPath As String, ByRef MasterId As Integer, ByRef FaceDeviceType As String, ByRef ValidActivatedDevice As Boolean) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        DeviceId = 0
        Dim strCode As String = ""
        Dim strActualCode As String = ""
        ValidActivatedDevice = False
        eTimeTrackLiteLibrary.Manage.ServiceManagement.GetDeviceIdBySerialNumber(SerialNumber, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString(), MasterId, FaceDeviceType, strCode)
        If objErrorObj.Message <> "" Then
            Return False
        ElseIf DeviceId <> 0 Then

            Dim res As String = ""
            Dim dt As New DataTable("SourceTableName")
            Manage.DeviceManagement.CreateMetaDatatableForDeviceActivationService(dt, SerialNumber, ObjMasterSettings)
            ServiceManagement.GetActualDeviceActivationCode(SerialNumber, strActualCode)
            ' When the stored code differs from the actual one, the activation web service is
            ' called with the metadata table and a 10-second timeout. A non-empty stored code is
            ' then written back for this device.
            If strCode <> strActualCode Then
                Try
                    Dim sp As New DeviceActivationReference.DeviceActivationCodeWebService
                    sp.Timeout = 10000
                    res = sp.CheckForDeviceActivationCode(dt, strCode)
                    If strCode <> "" Then
                        objErrorObj = New Data.Common.ErrorObj
                        ServiceManagement.UpdateDeviceActivationCodeBySerialNumber(DeviceId, strCode, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
                    End If
                Catch ex As Exception
                    res = ""
                End Try
            Else
                res = "Already exists in DB"
            End If

            ' The outcomes are as follows. Equal codes give a valid device. Differing codes with a
            ' non-empty service answer give an invalid device. Differing codes with a failed call
            ' or an empty answer give a valid device.
            If (res <> "") Then
                If strCode = strActualCode Then
                    ValidActivatedDevice = True
                End If

            Else
                ValidActivatedDevice = True
            End If

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Passes a raw log batch to the library's monthwise import. Upload-photo payloads return True
    ''' without importing, since the photo phase handles them. isDirty is set to True after the
    ''' call. A duplicate primary key error still returns True, so a batch that was already imported
    ''' is removed. Any other error returns False and clears isDirty.
    ''' </summary>
    Public Function AddMonthwiseDeviceLogs(ByVal DeviceId As Integer, ByVal strData As String, ByRef isDirty As Boolean, ByRef IsErrorOccured As Boolean, ByVal SerialNo As String, ByVal sSource As String, ByVal DirPath As String, ByVal MasterId As Integer) As Boolean
        If strData.Contains("CMD=uploadphoto") Then
            Return True
        Else
            Dim objErrorObj As New Data.Common.ErrorObj
            Dim UploadCount As Integer = 0

            eTimeTrackLiteLibrary.Manage.ServiceManagement.AddDeviceLogsForWebMonthwise(DeviceId, strData, isDirty, objErrorObj, oParallelDatabaseDetails, sSource, SerialNo, Application("GlobalPageRequestURL").ToString(), MasterId, dictVerifyMode)
            isDirty = True
            If (objErrorObj.Message <> "") Then
                ErrorOccured(objErrorObj, strData, SerialNo, sSource, "AddMonthwiseDeviceLogs", DirPath)
                If objErrorObj.Message.Contains("PRIMARY KEY") Then
                    Return True
                Else
                    isDirty = False
                    Return False
                End If

            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns True only when the message is non-empty and does not mention PRIMARY KEY. Callers
    ''' therefore treat duplicate inserts as success.
    ''' </summary>
    Public Function ErrorOccured(ByVal objErrorObj As Data.Common.ErrorObj, ByVal StrData As String, ByVal SerialNo As String, ByVal sSource As String, ByVal FunName As String, ByVal DirPath As String) As Boolean
        If objErrorObj.Message.Contains("PRIMARY KEY") Then
            Return False
        End If
        If objErrorObj.Message <> "" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern as UpdateDeviceTransactionStamp, applied to the operation stamp.
    ''' </summary>
    Public Function UpdateDeviceOpStamp(ByVal SerialNumber As String, ByVal OpStamp As String, ByVal sSource As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.ServiceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber, OpStamp, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        If objErrorObj.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function ExecuteOperation(ByVal SerialNumber As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String, ByVal FaceDeviceType As String) As Boolean
        ' LF is widened to CRLF so that splitting on CR handles both kinds of line ending. Every
        ' piece after the first then keeps a leading LF, which the handlers strip from the device
        ' code. The last piece, the text after the final break, is not processed.
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})
        For i As Integer = 0 To TransArray.Length - 2
            Dim MyArray() As String = TransArray(i).Split(New Char() {Chr(9)})
            ' Dispatches on the first tab field and gives each handler just the current line. The
            ' first handler that fails returns False, so the caller keeps the whole batch and
            ' retries it. Lines matching no tag, including OPLOG 9, are passed over.
            If MyArray(0).Contains("USER PIN") Then
                If Not AddUsers(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId) Then
                    Return False
                End If

            ElseIf MyArray(0).Contains("FP PIN") Then
                If Not AddUserFPs(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId) Then
                    Return False
                End If
            ElseIf MyArray(0).Contains("OPLOG 9") Then
            ElseIf MyArray(0).Contains("OPLOG 13") Then
                ' DeleteAllUsers returns True in every case, so OPLOG 13 lines never fail the
                ' batch.
                If Not DeleteAllUsers() Then
                    Return False
                End If

            ElseIf MyArray(0).Contains("BIODATA Pin") Then
                If Not AddUserBiodata(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId, FaceDeviceType) Then
                    Return False
                End If
            ElseIf MyArray(0).Contains("FACE PIN") Then
                If Not AddUserFaces(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId) Then
                    Return False
                End If
               
            ElseIf MyArray(0).Contains("BIOPHOTO PIN") Then
                If Not AddUserFaces(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId) Then
                    Return False
                End If
            ElseIf MyArray(0).Contains("USERPIC PIN") Then
                If Not AddUserPic(SerialNumber, TransArray(i), sSource, DirPath, DeviceId, MasterId) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    Public Function DeleteAllUsers() As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj

        Return True
    End Function


    ''' <summary>
    ''' Parses USER PIN lines. The pin comes from the first tab field and the name from the second.
    ''' Passwd, Card, Grp and Pri are read wherever they appear. Each user is resolved to an
    ''' employee, linked to this device, saved and, for a master, queued to its slave devices.
    ''' Per-user errors go to ErrorOccured but do not change the result; only an exception returns
    ''' False.
    ''' </summary>
    Public Function AddUsers(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj '
        Dim Password As String = ""
        Dim Privilege As String = "0"
        Dim Card As String = ""
        Dim UserGroup As String = ""
        Dim Face As String = ""
        Dim FaceIndex As String = "9"
        Dim lstBiodataTemplate As New Collections.ArrayList()
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})
        Dim UserNameData() As String
        Dim AllSlaveDevices As New DataView
        ' MasterId arrives as a String, and the comparison with 1 converts it.
        If MasterId = 1 Then
            Manage.ServiceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        End If
        objErrorObj = New Data.Common.ErrorObj
        Dim index As Integer = 0
        Try

            While index < TransArray.Length
                Dim UserNameArray As String() = TransArray(index).Split("=")
                If UserNameArray(0).Contains("USER PIN") Then

                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    UserNameData = TransArray(index).Split(New Char() {Chr(9)})
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj
                    objEmployee.DeviceCode = UserNameData(0).Replace("USER PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    objEmployee.EmployeeName = Trim(UserNameData(1).Replace("Name=", ""))
                    Card = ""
                    UserGroup = 0
                    Dim i As Integer = 0
                    Try
                        While i < UserNameData.Length

                            If UserNameData(i).Contains("Passwd=") Then
                                Password = UserNameData(i).Replace("Passwd=", "")
                            ElseIf UserNameData(i).Contains("Vice") Then
                                i = i
                            ElseIf UserNameData(i).Contains("Card=") Then
                                Card = UserNameData(i).Replace("Card=", "")
                                Card = Card.Replace("Vice", "")
                            ElseIf UserNameData(i).Contains("Grp=") Then
                                UserGroup = UserNameData(i).Replace("Grp=", "")
                            ElseIf UserNameData(i).Contains("Pri=") Then
                                Privilege = UserNameData(i).Replace("Pri=", "")
                            End If
                            i = i + 1
                        End While
                    Catch ex As Exception

                    End Try
                    objEmployee.DeviceExpiryRule = 0
                    objEmployee.DeviceExpirySartDate = "2000-01-01"
                    objEmployee.DeviceExpiryEndDate = "2025-01-01"
                    ' Expires, StartDatetime and EndDatetime are read by fixed position, tab
                    ' fields 9, 10 and 11. A short line or a non-numeric rule throws inside the
                    ' Try and leaves the defaults with rule 0. Any rule other than 1 is stored as
                    ' 0.
                    Try
                        objEmployee.DeviceExpiryRule = CInt(Trim(UserNameData(9).Replace("Expires=", "")))
                        If objEmployee.DeviceExpiryRule = 1 Then
                            objEmployee.DeviceExpirySartDate = Trim(UserNameData(10).Replace("StartDatetime=", ""))
                            objEmployee.DeviceExpiryEndDate = Trim(UserNameData(11).Replace("EndDatetime=", ""))
                        Else
                            objEmployee.DeviceExpiryRule = 0
                        End If
                    Catch ex As Exception

                    End Try

                    Dim EmployeeId As Integer = 0
                    ' Both variables start as the numeric privilege, and Act_DeviceId is passed to
                    ' the employee lookup. If the lookup changes it, the original privilege is
                    ' saved for the employee and used as the privilege in the slave command. A
                    ' non-numeric Pri throws and ends the batch with False.
                    Dim tmpDeviceId As Integer = CInt(Privilege)
                    Dim Act_DeviceId As Integer = CInt(Privilege)
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, Act_DeviceId, Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)

                    'Insert Into Device Users Table from here with device id that has synched
                    objErrorObj = New Data.Common.ErrorObj

                    ServiceManagement.InsertToDeviceUsers(sSource, DeviceId, EmployeeId, UserGroup, objErrorObj, Application("GlobalPageRequestURL").ToString())
                    objErrorObj = New Data.Common.ErrorObj


                    ServiceManagement.SaveEmployeeBioForWeb(sSource, EmployeeId, objEmployee.EmployeeName, Password, Card, UserGroup, lstBiodataTemplate, Face, FaceIndex, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode, objEmployee.DeviceExpiryRule.ToString(), objEmployee.DeviceExpirySartDate, objEmployee.DeviceExpiryEndDate, -1)
                    Dim DeviceMappingId As Integer = Act_DeviceId
                    If tmpDeviceId <> Act_DeviceId Then
                        Privilege = tmpDeviceId
                        DeviceMappingId = CInt(Privilege)
                        ServiceManagement.SaveEmployeePrivilege(EmployeeId, Privilege, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
                    End If

                    If (EmployeeId > 0) Then
                        Try
                            ' Slave commands are queued only when a master has slaves and an
                            ' employee id was found. Failures while queuing are ignored.
                            If AllSlaveDevices.Count > 0 Then

                                ExecuteDeviceCommands_AddUser(objEmployee.DeviceCode, objEmployee.EmployeeName, DeviceMappingId, Password, Card, UserGroup, AllSlaveDevices, sSource, objEmployee.DeviceExpiryRule.ToString(), objEmployee.DeviceExpirySartDate, objEmployee.DeviceExpiryEndDate)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                    ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUsers", DirPath)
                End If
                index = index + 1
            End While
            Return True
        Catch ex As Exception
            objErrorObj = New Data.Common.ErrorObj
            objErrorObj.Message = "AddUser: " & ex.Message
            ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUsers", DirPath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses FP PIN lines by fixed tab positions: FID at 1, Size at 2 and TMP at 4. Each finger
    ''' gets its own list, so fingers from several lines are not saved together. A size below 700
    ''' selects version "9" and anything else "10"; for example, 512 gives "9" and 1024 gives "10".
    ''' A save error other than a duplicate key returns False.
    ''' </summary>
    Public Function AddUserFPs(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj '
        Dim Password As String = ""
        Dim Privilege As String = "0"
        Dim Card As String = ""
        Dim UserGroup As Integer = 0
        Dim Face As String = ""
        Dim FaceIndex As String = "9"
        Dim FaceData As String = ""
        Dim FaceSize As Integer = 0
        Dim strIndex As String = ""
        Dim AttLogDetails() As String
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})

        Dim AllSlaveDevices As New DataView
        If MasterId = 1 Then
            Manage.ServiceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        End If
        Dim index As Integer = 0
        Try
            While index < TransArray.Length
                Dim MyArray As String() = TransArray(index).Split("=")
                If MyArray(0).Contains("FP PIN") Then

                    Dim lstBiodataTemplate As New Collections.ArrayList() 'to avoid cached multiple fingers of same user
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj
                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    AttLogDetails = TransArray(index).Split(New Char() {Chr(9)})
                    objEmployee.DeviceCode = AttLogDetails(0).Replace("FP PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    strIndex = AttLogDetails(1).Replace("FID=", "")
                    ' A Size field that is not numeric throws here, so the whole batch returns
                    ' False and is kept for retry.
                    FaceSize = CInt(AttLogDetails(2).Replace("Size=", ""))
                    If FaceSize < 700 Then
                        FaceIndex = "9"
                    Else
                        FaceIndex = "10"
                    End If
                    FaceData = AttLogDetails(4).Replace("TMP=", "")
                    lstBiodataTemplate.Add(FaceData)
                    Dim EmployeeId As Integer = 0
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, CInt(Privilege), Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)
                    objErrorObj = New Data.Common.ErrorObj
                    ServiceManagement.SaveEmployeeBioForWeb(sSource, EmployeeId, "", Password, Card, UserGroup, lstBiodataTemplate, Face, FaceIndex, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode, "-1", "", "", strIndex)
                    If (ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserFPs", DirPath)) Then
                        Return False
                    End If
                End If
                index = index + 1
            End While
            Return True
        Catch ex As Exception
            objErrorObj = New Data.Common.ErrorObj
            objErrorObj.Message = "AddUserFPs: " & ex.Message
            ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserFPs", DirPath)
            Return False
        End Try
      End Function

    ''' <summary>
    ''' Handles FACE PIN and BIOPHOTO PIN lines, encrypting each template with Encryption64 before
    ''' saving it. FACE lines use FID at 1, SIZE at 2 and TMP at 4, with size 1648 when SIZE is
    ''' unreadable. BIOPHOTO lines use a fixed index of 121, Size at 3 and Content at 4, with size
    ''' 309520 when unreadable. Against the 700 threshold, both fallback sizes give version "10".
    ''' </summary>
    Public Function AddUserFaces(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj '
        Dim Password As String = ""
        Dim Privilege As String = "0"
        Dim Card As String = ""
        Dim UserGroup As Integer = 0
        Dim Face As String = ""
        Dim FaceIndex As String = "9"
        Dim FaceData As String = ""
        Dim FaceSize As Integer = 0
        Dim lstBiodataTemplate As Collections.ArrayList = Nothing
        Dim strIndex As String = ""
        Dim AttLogDetails() As String
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})

        Dim AllSlaveDevices As New DataView
        If MasterId = 1 Then
            Manage.ServiceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        End If
        Dim index As Integer = 0
        Try
            While index < TransArray.Length
                Dim MyArray As String() = TransArray(index).Split("=")
                If MyArray(0).Contains("FACE PIN") Then
                    Dim lstbiodata As New List(Of Data.Master.BioDataBioTemplate)
                    Dim objbiodata1 As New Data.Master.BioDataBioTemplate
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj
                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    AttLogDetails = TransArray(index).Split(New Char() {Chr(9)})
                    objEmployee.DeviceCode = AttLogDetails(0).Replace("FACE PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    strIndex = AttLogDetails(1).Replace("FID=", "")
                    Try
                        FaceSize = CInt(AttLogDetails(2).Replace("SIZE=", ""))
                    Catch ex As Exception
                        FaceSize = 1648
                    End Try
                    If FaceSize < 700 Then
                        FaceIndex = "9"
                    Else
                        FaceIndex = "10"
                    End If
                    FaceData = AttLogDetails(4).Replace("TMP=", "")
                    Dim strBase64 As String = FaceData

                    Face = eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt(strBase64, "YOUR_ENCRYPTION_KEY")
                    objbiodata1.Biotype = "Face"
                    objbiodata1.Version = FaceIndex
                    objbiodata1.BiodataIndex = strIndex
                    objbiodata1.BiodataTemplate = Face
                    lstbiodata.Add(objbiodata1)
                    Dim EmployeeId As Integer = 0
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, CInt(Privilege), Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)
                    objErrorObj = New Data.Common.ErrorObj
                    Dim strQuery As String = ""

                    ' FACE templates go to SaveEmployeeFace, while the BIOPHOTO branch below uses
                    ' SaveEmployeeAndroidFace.
                    ServiceManagement.SaveEmployeeFace(sSource, EmployeeId, lstbiodata, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode)

                    If (ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserFaces", DirPath)) Then
                        Return False
                    End If
                ElseIf MyArray(0).Contains("BIOPHOTO PIN") Then
                    Dim lstbiodata As New List(Of Data.Master.BioDataBioTemplate)
                    Dim objbiodata1 As New Data.Master.BioDataBioTemplate
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj
                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    Dim strBiodataValues As String() = TransArray(index).Split(New Char() {Chr(9)})
                    objEmployee.DeviceCode = strBiodataValues(0).Replace("BIOPHOTO PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    strIndex = 121 ' Since for MUAI we always need 121 BioPhoto FaceIndex
                    Try
                        FaceSize = CInt(strBiodataValues(3).Replace("Size=", ""))
                    Catch ex As Exception
                        FaceSize = 309520
                    End Try
                    If FaceSize < 700 Then
                        FaceIndex = "9"
                    Else
                        FaceIndex = "10"
                    End If
                    FaceData = strBiodataValues(4).Replace("Content=", "")
                    Dim strBase64 As String = FaceData
                    Face = eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt(strBase64, "YOUR_ENCRYPTION_KEY")
                    objbiodata1.Biotype = "Face"
                    objbiodata1.Version = FaceIndex
                    objbiodata1.BiodataIndex = strIndex
                    objbiodata1.BiodataTemplate = Face
                    lstbiodata.Add(objbiodata1)
                    Dim EmployeeId As Integer = 0
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, CInt(Privilege), Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)
                    objErrorObj = New Data.Common.ErrorObj
                    Dim strQuery As String = ""
                    ServiceManagement.SaveEmployeeAndroidFace(sSource, EmployeeId, lstbiodata, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode)
                    If (ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserFaces", DirPath)) Then
                        Return False
                    End If
                End If
                index = index + 1
            End While
            Return True
        Catch ex As Exception

            objErrorObj = New Data.Common.ErrorObj
            objErrorObj.Message = "AddUserFaces: " & ex.Message
            ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserFaces", DirPath)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles BIODATA Pin lines. The pin follows the "=" in the first tab field. Index is at field
    ''' 2, Valid at 3, MajorVer at 6 and Tmp at 9. Errors are reported under the name AddUserPalms.
    ''' </summary>
    Public Function AddUserBiodata(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String, ByVal FaceDeviceType As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj '
        Dim Password As String = ""
        Dim Privilege As String = "0"
        Dim Card As String = ""
        Dim UserGroup As Integer = 0
        Dim Face As String = ""
        Dim FaceIndex As String = "5.0"
        Dim FaceData As String = ""
        Dim strIndex As String = ""
        Dim AttLogDetails() As String
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})

        Dim AllSlaveDevices As New DataView
        If MasterId = 1 Then
            Manage.ServiceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        End If
        Dim index As Integer = 0
        Try
            While index < TransArray.Length
                Dim MyArray As String() = TransArray(index).Split("=")
                If MyArray(0).Contains("BIODATA Pin") Then
                    Dim lstbiodata As New List(Of Data.Master.BioDataBioTemplate)
                    Dim objbiodata1 As New Data.Master.BioDataBioTemplate
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj
                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    AttLogDetails = TransArray(index).Split(New Char() {Chr(9)})
                    Dim strBioPin As String = AttLogDetails(0).Trim().ToString()
                    Dim strBioDataArray() As String = strBioPin.Split(New Char() {"="c})
                    objEmployee.DeviceCode = strBioDataArray(1).ToString()
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    strIndex = AttLogDetails(2).Replace("Index=", "")
                    ' Android devices that send a No field take the index from it instead; for
                    ' example, "No=3" gives "3".
                    If FaceDeviceType = "Android" Then
                        If Not AttLogDetails(1).ToString().Contains("No") Then
                        Else
                            strIndex = AttLogDetails(1).Replace("No=", "")
                        End If
                    End If


                    FaceIndex = AttLogDetails(6).Replace("MajorVer=", "")
                    ' A bare major version gets ".0" appended, so "12" becomes "12.0", while
                    ' "12.1" is kept as it is.
                    If FaceIndex.Contains(".") Then

                    Else
                        FaceIndex = FaceIndex & ".0"
                    End If

                    FaceData = AttLogDetails(9).Replace("Tmp=", "")
                    objbiodata1.Biotype = ""
                    objbiodata1.BiodataType = ""
                    ' The type is found by searching the text passed in, which is a single line
                    ' when called from ExecuteOperation. Type=1 marks a fingerprint and Type=8 a
                    ' palm; otherwise both fields stay empty.
                    If strData.Contains("Type=1") Then
                        objbiodata1.Biotype = "Fingerprint"
                        objbiodata1.BiodataType = "1"
                    ElseIf strData.Contains("Type=8") Then
                        objbiodata1.Biotype = "Palm"
                        objbiodata1.BiodataType = "8"
                    End If
                    objbiodata1.Version = FaceIndex
                    objbiodata1.Valid = AttLogDetails(3).Replace("Valid=", "")
                    objbiodata1.BiodataIndex = strIndex
                    objbiodata1.BiodataTemplate = FaceData
                    lstbiodata.Add(objbiodata1)
                    Dim EmployeeId As Integer = 0
                    ' When the extracted device code still holds the tag text, the line is skipped
                    ' without saving.
                    If objEmployee.DeviceCode.Contains("BIODATA Pin") Then
                    Else
                        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, CInt(Privilege), Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)
                        objErrorObj = New Data.Common.ErrorObj
                        Dim strQuery As String = ""
                        ServiceManagement.SaveEmployeeBioData(sSource, EmployeeId, lstbiodata, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode)

                        If (ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserPalms", DirPath)) Then
                            Return False
                        End If
                    End If
                End If
                index = index + 1
            End While
            Return True
        Catch ex As Exception

            objErrorObj = New Data.Common.ErrorObj
            objErrorObj.Message = "AddUserPalms: " & ex.Message
            ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserPalms", DirPath)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles USERPIC PIN lines, with Size at tab field 2 and Content at 3. Empty content saves
    ''' nothing. A non-numeric Size throws, so the batch returns False.
    ''' </summary>
    Public Function AddUserPic(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        Dim UserPhoto As String = ""
        Dim UserBioPicSize As Integer = 0

        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})

        Dim AllSlaveDevices As New DataView
        If MasterId = 1 Then
            Manage.ServiceManagement.GetSlaveDeviceListByMaster(AllSlaveDevices, DeviceId, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        End If
        Dim index As Integer = 0
        Try
            While index < TransArray.Length
                Dim tabArray As String = TransArray(index)
                Dim UserPicArray As String() = tabArray.Split(New Char() {Chr(9)})
                If UserPicArray(0).Contains("USERPIC PIN") Then
                    Dim objEmployee As New Data.Master.Employee
                    objErrorObj = New Data.Common.ErrorObj

                    TransArray(index) = TransArray(index).Replace(vbTab, vbTab)
                    Dim UserNameData() As String = TransArray(index).Split(New Char() {Chr(9)})
                    objEmployee.DeviceCode = UserNameData(0).Replace("USERPIC PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    UserBioPicSize = UserNameData(2).Replace("Size=", "")
                    UserPhoto = UserNameData(3).Replace("Content=", "")
                    Dim EmployeeId As Integer = 0
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objEmployee.DeviceCode, 1, EmployeeId, objErrorObj, 0, Application("GlobalPageRequestURL").ToString(), DeviceId, MasterId, "", 0)
                    objErrorObj = New Data.Common.ErrorObj
                    Dim strQuery As String = ""
                    If UserPhoto <> "" Then

                        ServiceManagement.SaveEmployeeBioPic(sSource, EmployeeId, UserPhoto, objErrorObj, Application("GlobalPageRequestURL").ToString(), AllSlaveDevices, objEmployee.DeviceCode)

                        If (ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserPic", DirPath)) Then
                            Return False
                        End If
                    End If
                End If
                index = index + 1
            End While
            Return True
        Catch ex As Exception
            objErrorObj = New Data.Common.ErrorObj
            objErrorObj.Message = "AddUserPic: " & ex.Message
            ErrorOccured(objErrorObj, TransArray(index) & "/" & strData, SerialNo, sSource, "AddUserPic", DirPath)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Appends one line to ErrorFiles\TestUserData.txt in the base folder. Any write failure is
    ''' ignored.
    ''' </summary>
    Private Shared Sub WriteErrorText1(ByVal str As String)

        Dim Str1 As String = System.AppDomain.CurrentDomain.BaseDirectory & "\ErrorFiles\TestUserData.txt"
        Try

            Dim sw1 As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Str1, True)
            sw1.WriteLine(str)
            sw1.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends one line to ErrorFiles\UserDump.txt in the base folder. Any write failure is
    ''' ignored.
    ''' </summary>
    Private Shared Sub WriteErrorText2(ByVal str As String)

        Dim Str1 As String = System.AppDomain.CurrentDomain.BaseDirectory & "\ErrorFiles\UserDump.txt"
        Try

            Dim sw1 As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Str1, True)
            sw1.WriteLine(str)
            sw1.Close()
        Catch ex As Exception

        End Try
    End Sub
    Public Function DeleteUsersByUserpin(ByVal SerialNo As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal DeviceId As String, ByVal MasterId As String) As Boolean
        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})
        For i As Integer = 0 To TransArray.Length - 1
            Dim MyArray() As String = TransArray(i).Split(New Char() {Chr(9)})
            If MyArray(0) <> "" Then

                Dim objErrorObj As New Data.Common.ErrorObj '

                Dim UserPin As String = Trim(MyArray(3))
                Dim UserId As Integer = 0
                objErrorObj = New Data.Common.ErrorObj '
                If ErrorOccured(objErrorObj, TransArray(i) & "/" & strData, SerialNo, sSource, "DeleteUsersByUserpin", DirPath) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Loads the parallel export settings into the Shared field. If the library throws, the
    ''' previous pass's settings stay in place, and the field stays Nothing until a load succeeds.
    ''' </summary>
    Public Sub GetParallelDatabaseExportDetails(ByVal sSource As String)

        Dim objParallelDatabaseDetails As New eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Try
            eTimeTrackLiteLibrary.Manage.ServiceManagement.GetParallelDatabaseDetailsForWeb(objParallelDatabaseDetails, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
            oParallelDatabaseDetails = objParallelDatabaseDetails
            ErrorMessage = objErrorObj.Message
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The new object starts with EnableFTPSettings "0", so the FTP export stays off unless the
    ''' library sets the flag.
    ''' </summary>
    Public Sub GetFTPFormatSettings(ByVal sSource As String)
        Dim oFormatSettings As New eTimeTrackLiteLibrary.Data.Master.FormatSettings
        oFormatSettings.EnableFTPSettings = "0"
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Try
            eTimeTrackLiteLibrary.Manage.ServiceManagement.GetFTPRecordsFormatGlobalPage(objErrorObj, oFormatSettings, sSource, Application("GlobalPageRequestURL").ToString())
            oFTPFormatSettings = oFormatSettings
            ErrorMessage = objErrorObj.Message
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for the SMS settings. If the library throws, the previous values remain in
    ''' oSMSAlertDetails.
    ''' </summary>
    Public Sub GetSMSDetails(ByVal sSource As String)
        Dim objSMSDetails As New Data.Master.SMSDetails()
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Try
            eTimeTrackLiteLibrary.Manage.ServiceManagement.GetSMSDetails(objErrorObj, objSMSDetails, sSource, Application("GlobalPageRequestURL").ToString())
            oSMSAlertDetails = objSMSDetails
            ErrorMessage = objErrorObj.Message
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Records each OPLOG line: the code after "OPLOG " and the date in the third tab field,
    ''' rewritten as yyyy-MM-dd HH:mm:ss. For example, a line starting "OPLOG 4" stores code 4. The
    ''' first failure returns False, and ProcessDeviceLogs ignores that result. The last piece after
    ''' splitting is skipped, as in ExecuteOperation.
    ''' </summary>
    Public Function AddDeviceOperationLogs(ByVal strdata As String, ByVal SerialNo As String, ByVal sSource As String, ByVal DirPath As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        Dim OpLogCode As Integer = 0
        Dim OpLogTime As String = ""
        Dim OpLogDetails() As String
        Dim DeviceDetails() As String
        Dim OpLogDate As Date
        strdata = strdata.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strdata.Split(New Char() {Chr(13)})
        For i As Integer = 0 To TransArray.Length - 2
            Dim str1 As String = TransArray(i)
            OpLogDetails = TransArray(i).Split(New Char() {Chr(9)})
            If OpLogDetails(0).Contains("OPLOG") Then
                Try
                    OpLogCode = OpLogDetails(0).Replace("OPLOG ", "")
                    OpLogDate = CDate(OpLogDetails(2))
                    OpLogTime = OpLogDate.ToString("yyyy-MM-dd HH:mm:ss")
                    Manage.ServiceManagement.AddDeviceOperationLogs(OpLogCode, OpLogTime, SerialNo, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
                    If (ErrorOccured(objErrorObj, TransArray(i) & "/" & strdata, SerialNo, sSource, "AddDeviceOperationLogs", DirPath)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Queues an Add User command for each device in objdataview that has a non-empty SerialNumber.
    ''' The command is a DATA USER PIN line of tab-separated fields ending in LF. Expiry fields are
    ''' appended, or Expires alone when the rule is "0". Always returns True.
    ''' </summary>
    Public Function ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal UserName As String, ByVal Privilege As String, ByVal Password As String, ByVal Card As String, ByVal UserGroup As String, ByVal objdataview As DataView, ByVal sSource As String, ByVal DeviceExpiryRule As String, ByVal DeviceExpiryStartDate As String, ByVal DeviceExpiryEndDate As String) As Boolean
        Dim Source As String = sSource
        Dim PageRequestURL As String = Application("GlobalPageRequestURL").ToString()
        For Each DataRowView As DataRowView In objdataview 'listOfDevices
            Dim objCommand As New Data.Master.DeviceCommand

            Dim hexcard As String = ""
            If Card <> "" Then
                ' A card containing any letter or digit is sent as it is. Only a card with none of
                ' these characters goes through ConvertToHex.
                If System.Text.RegularExpressions.Regex.IsMatch(Card, "[a-zA-Z0-9]") Then
                    hexcard = Card
                Else
                    eTimeTrackLiteLibrary.Utilities.CommonFunctions.ConvertToHex(Card, hexcard)
                End If

            End If

            objCommand.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & vbTab & "Name=" & UserName & vbTab & "Pri=" & Privilege & vbTab & "Passwd=" & Password & vbTab & "Card=" & hexcard & vbTab & "Grp=" & UserGroup & vbTab & "Verify=0"
            Try
                If DeviceExpiryRule <> "0" Then
                    ' If the expiry dates cannot be parsed, the Try leaves the command without any
                    ' Expires field.
                    objCommand.DeviceCommand = objCommand.DeviceCommand & vbTab & "Expires=" & DeviceExpiryRule & vbTab & "StartDatetime=" & CDate(DeviceExpiryStartDate).ToString("yyyy-MM-dd") & vbTab & "EndDatetime=" & CDate(DeviceExpiryEndDate).ToString("yyyy-MM-dd")
                Else
                    objCommand.DeviceCommand = objCommand.DeviceCommand & vbTab & "Expires=" & DeviceExpiryRule
                End If

            Catch ex As Exception

            End Try
            objCommand.DeviceCommand = objCommand.DeviceCommand & vbLf
            objCommand.Type = "Add User"
            Dim DeviceExecuteDate As String = "1900-01-01"
            Dim TransactionDate As String = Now.ToString("yyyy-MM-dd HH:mm")
            objCommand.Title = objCommand.Type & " " & UserPin
            Dim objErrorObj1 As New Data.Common.ErrorObj
            Dim SerialNumber As String = CStr(DataRowView("SerialNumber"))
            If SerialNumber <> "" Then
                ' The library call receives the source and the URL captured before the loop.
                Manage.ServiceManagement.AddDeviceCommand(SerialNumber, objCommand, TransactionDate, DeviceExecuteDate, objErrorObj1, Source, PageRequestURL, 0)
            End If
        Next

        Return True
    End Function
   
    ''' <summary>
    ''' Same pattern as UpdateDeviceTransactionStamp, applied to the photo stamp.
    ''' </summary>
    Public Function UpdateDeviceAttendancePhotoStamp(ByVal SerialNumber As String, ByVal PhotoStamp As String, ByVal sSource As String) As Boolean
        Dim objErrorObj As New Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.ServiceManagement.UpdateDevicePhotoStampBySerialNumber(SerialNumber, PhotoStamp, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
        If objErrorObj.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function
    'This Function is added for MUAI Device log Upload
    Public Function AddAttendancePhoto(ByVal SerialNumber As String, ByVal strData As String, ByVal sSource As String, ByVal DirPath As String, ByVal Buffer As Byte(), ByVal DeviceId As Integer) As Boolean

        strData = strData.Replace(vbLf, vbCrLf)
        Dim TransArray() As String = strData.Split(New Char() {Chr(13)})
        Dim objErrorObj As New Data.Common.ErrorObj 

        If TransArray(3).Contains("CMD=uploadphoto") Then
            'UPLOAD PHOTOS TO SERVER
            Try
                objErrorObj = New Data.Common.ErrorObj
                Dim objDeviceLogs As New Data.Master.DeviceLogs
                Dim DeviceUsercode As String = TransArray(0).Replace("PIN=", "")
                Dim Arr() As String = DeviceUsercode.Split(New Char() {"-"})
                ' A name such as timestamp-code.jpg splits into two parts. The first is parsed as
                ' yyyyMMddHHmmss, and the second, without .jpg, is the employee code.
                If (Arr.Length = 2) Then


                    Dim PhotoSize As Integer = TransArray(2).Replace("size=", "")

                    objDeviceLogs.DeviceEmpCode = Arr(1).ToString.Replace(".jpg", "")
                    Dim strLogDate As Date = Date.ParseExact(Arr(0).ToString, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture)
                    objDeviceLogs.LogDateInString = strLogDate.ToString("yyyy-MM-dd HH:mm:ss")
                    objDeviceLogs.FileName = TransArray(0).Replace("PIN=", "")
                    Dim strPic As String = ""
                    ' The image is the last PhotoSize bytes of the buffer. For example, with a
                    ' 5000-byte buffer and a size of 3000, copying starts at byte 2000 and takes
                    ' 3000 bytes.
                    Dim startIndex As Integer = Buffer.Length - PhotoSize
                    Dim buffer1((Buffer.Length - startIndex - 1)) As Byte
                    System.Array.Copy(Buffer, startIndex, buffer1, 0, buffer1.Length)

                    ' The library also receives the parallel settings and the verification map
                    ' along with the cut-out image.
                    eTimeTrackLiteLibrary.Manage.ServiceManagement.UpdateAttendancePhoto(objDeviceLogs, buffer1, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString(), oParallelDatabaseDetails, dictVerifyMode)
                    ErrorOccured(objErrorObj, TransArray(0) & "/" & strData, SerialNumber, sSource, "AddAttendancePhoto", DirPath)

                Else
                    'Create Attendace Photo and insert into Device Blacklisted Logs.
                    Try
                        ' A name without exactly one dash is stored as a blacklisted log with
                        ' employee code "0", its time taken from the name without .jpg. Errors
                        ' here are ignored and True is returned, so the row is removed.
                        Dim PhotoSize As Integer = TransArray(2).Replace("size=", "")
                        objDeviceLogs.DeviceEmpCode = "0"
                        objDeviceLogs.DeviceId = DeviceId
                        objDeviceLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        Dim strLogDate As Date = Date.ParseExact(Arr(0).Replace(".jpg", "").ToString, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture)
                        objDeviceLogs.LogDateInString = strLogDate.ToString("yyyy-MM-dd HH:mm:ss")
                        objDeviceLogs.FileName = TransArray(0).Replace("PIN=", "")

                        Dim strPic As String = ""
                        Dim startIndex As Integer = Buffer.Length - PhotoSize
                        Dim buffer1((Buffer.Length - startIndex - 1)) As Byte
                        System.Array.Copy(Buffer, startIndex, buffer1, 0, buffer1.Length)
                        eTimeTrackLiteLibrary.Manage.ServiceManagement.AddBlacklistedLogs(objDeviceLogs, buffer1, objErrorObj, sSource, Application("GlobalPageRequestURL").ToString())
                    Catch ex As Exception

                    End Try
                    Return True
                End If

            Catch ex As Exception

                objErrorObj = New Data.Common.ErrorObj
                objErrorObj.Message = "AddUser: " & ex.Message
                ErrorOccured(objErrorObj, TransArray(0) & "/" & strData, SerialNumber, sSource, "AddAttendancePhoto", DirPath)
                Return False
            End Try
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds an INSERT and a matching SELECT for the configured external table and passes both,
    ''' with a connection string, to the library. A column is included when its configured name is
    ''' neither empty nor a single space, and the values are added in the same order. The error
    ''' comes back through ErrorMessage, and exceptions are reported the same way.
    ''' </summary>
    Public Sub UploadLogsToParallelDatabase(ByVal objDeviceLogs As Data.Master.DeviceLogs, ByRef ErrorMessage As String)
        Try
            Dim objErrorObj As New Data.Common.ErrorObj
            Dim objDevice As New Data.Master.Device
            objDevice.DeviceId = objDeviceLogs.DeviceId
            ' Device details supply the serial number and short name written below.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceDetailsById(objDevice, objErrorObj)
            Dim DBInsertQuery As String = "Insert Into " & oParallelDatabaseDetails.TableName & "("
            Dim DBSelectQuery As String = "Select 1 from " & oParallelDatabaseDetails.TableName

            Dim objErrorObj1 As New Data.Common.ErrorObj
            If oParallelDatabaseDetails.EmployeeCode <> "" And oParallelDatabaseDetails.EmployeeCode <> " " Then

                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.EmployeeCode & ","
                ' The employee code column opens the WHERE clause, and each later date or time
                ' column adds an AND condition to it.
                DBSelectQuery = DBSelectQuery & " where " & oParallelDatabaseDetails.EmployeeCode & "=" & ToSqlText(objDeviceLogs.DeviceEmpCode) & " "

            End If
            If oParallelDatabaseDetails.LogDateTime <> "" And oParallelDatabaseDetails.LogDateTime <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogDateTime & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogDateTime & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTimeFormat))
            End If
            If oParallelDatabaseDetails.LogDate <> "" And oParallelDatabaseDetails.LogDate <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogDate & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogDate & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateFormat))
            End If
            If oParallelDatabaseDetails.LogTime <> "" And oParallelDatabaseDetails.LogTime <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogTime & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogTime & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTimeFormat))
            End If

            If oParallelDatabaseDetails.DownloadDate <> "" And oParallelDatabaseDetails.DownloadDate <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.DownloadDate & ","
            End If

            '2nd Logtime and Logdate
            If oParallelDatabaseDetails.LogDateTime2 <> "" And oParallelDatabaseDetails.LogDateTime2 <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogDateTime2 & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogDateTime2 & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTime2Format))
            End If
            If oParallelDatabaseDetails.LogDate2 <> "" And oParallelDatabaseDetails.LogDate2 <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogDate2 & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogDate2 & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDate2Format))
            End If
            If oParallelDatabaseDetails.LogTime2 <> "" And oParallelDatabaseDetails.LogTime2 <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.LogTime2 & ","
                DBSelectQuery = DBSelectQuery & " and " & oParallelDatabaseDetails.LogTime2 & "=" & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTime2Format))
            End If

            If oParallelDatabaseDetails.Direction <> "" And oParallelDatabaseDetails.Direction <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.Direction & ","
            End If

            If oParallelDatabaseDetails.WorkCode <> "" And oParallelDatabaseDetails.WorkCode <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.WorkCode & ","
            End If

            If oParallelDatabaseDetails.SerialNumb <> "" And oParallelDatabaseDetails.SerialNumb <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.SerialNumb & ","
            End If

            If oParallelDatabaseDetails.DeviceShortName <> "" And oParallelDatabaseDetails.DeviceShortName <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.DeviceShortName & ","
            End If

            If oParallelDatabaseDetails.DeviceId <> "" And oParallelDatabaseDetails.DeviceId <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.DeviceId & ","
            End If

            If oParallelDatabaseDetails.VerifyMode <> "" And oParallelDatabaseDetails.VerifyMode <> " " Then
                DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.VerifyMode & ","
            End If

            If oParallelDatabaseDetails.IsReservedField1 <> 0 Then
                If oParallelDatabaseDetails.ReservedField1 <> "" And oParallelDatabaseDetails.ReservedField1 <> " " Then
                    DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.ReservedField1 & ","
                End If
            End If

            If oParallelDatabaseDetails.IsReservedField2 <> 0 Then
                If oParallelDatabaseDetails.ReservedField2 <> "" And oParallelDatabaseDetails.ReservedField2 <> " " Then
                    DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.ReservedField2 & ","
                End If
            End If

            ' Removes the trailing comma from the column list before closing it. For example,
            ' columns EmpCode and PunchTime give "Insert Into T(EmpCode,PunchTime) ".
            DBInsertQuery = DBInsertQuery.Remove(DBInsertQuery.LastIndexOf(","))
            DBInsertQuery = DBInsertQuery & ") "

            DBInsertQuery = DBInsertQuery & "Values("

            ' Values must be added in exactly the same order and under the same conditions as the
            ' column names above; otherwise they would land in the wrong columns.
            If oParallelDatabaseDetails.EmployeeCode <> "" And oParallelDatabaseDetails.EmployeeCode <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(objDeviceLogs.DeviceEmpCode) & ","

            End If
            If oParallelDatabaseDetails.LogDateTime <> "" And oParallelDatabaseDetails.LogDateTime <> " " Then
                Dim Result As String = CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTimeFormat)
                DBInsertQuery = DBInsertQuery & ToSqlText(Result) & ","
            End If
            If oParallelDatabaseDetails.LogDate <> "" And oParallelDatabaseDetails.LogDate <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateFormat)) & ","
            End If
            If oParallelDatabaseDetails.LogTime <> "" And oParallelDatabaseDetails.LogTime <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTimeFormat)) & ","
            End If
            If oParallelDatabaseDetails.DownloadDate <> "" And oParallelDatabaseDetails.DownloadDate <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(CDate(objDeviceLogs.DownloadDate).ToString(oParallelDatabaseDetails.DownloadDateFormat)) & ","
            End If
            '2nd logdate and Logtime
            If oParallelDatabaseDetails.LogDateTime2 <> "" And oParallelDatabaseDetails.LogDateTime2 <> " " Then
                Dim strResult22 As String = CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTime2Format)
                DBInsertQuery = DBInsertQuery & ToSqlText(strResult22) & ","
            End If
            If oParallelDatabaseDetails.LogDate2 <> "" And oParallelDatabaseDetails.LogDate2 <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDate2Format)) & ","
            End If
            If oParallelDatabaseDetails.LogTime2 <> "" And oParallelDatabaseDetails.LogTime2 <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(CDate(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTime2Format)) & ","
            End If

            If oParallelDatabaseDetails.Direction <> "" And oParallelDatabaseDetails.Direction <> " " Then
                Dim strDirection As String = ""
                ' Direction writes InValue for an in punch and OutValue for anything else,
                ' including altinout.
                DBInsertQuery = DBInsertQuery & ToSqlText(CStr(IIf(objDeviceLogs.DeviceDirection = "in", oParallelDatabaseDetails.InValue, oParallelDatabaseDetails.OutValue))) & ","
            End If

            If oParallelDatabaseDetails.WorkCode <> "" And oParallelDatabaseDetails.WorkCode <> " " Then
                ' The work code goes through ToSqlNumber, so a whole number is written bare and
                ' anything else is quoted.
                DBInsertQuery = DBInsertQuery & ToSqlNumber(CStr(objDeviceLogs.WorkCode)) & ","
            End If

            If oParallelDatabaseDetails.SerialNumb <> "" And oParallelDatabaseDetails.SerialNumb <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(objDevice.SerialNumber) & ","
            End If

            If oParallelDatabaseDetails.DeviceShortName <> "" And oParallelDatabaseDetails.DeviceShortName <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(objDevice.DeviceSName) & ","
            End If

            If oParallelDatabaseDetails.DeviceId <> "" And oParallelDatabaseDetails.DeviceId <> " " Then
                DBInsertQuery = DBInsertQuery & "'" & objDevice.DeviceId.ToString() & "',"
            End If

            If oParallelDatabaseDetails.VerifyMode <> "" And oParallelDatabaseDetails.VerifyMode <> " " Then
                DBInsertQuery = DBInsertQuery & ToSqlText(objDeviceLogs.VerifyModeName) & ","
            End If

            If oParallelDatabaseDetails.IsReservedField1 <> 0 Then
                If oParallelDatabaseDetails.ReservedField1 <> "" And oParallelDatabaseDetails.ReservedField1 <> " " Then
                    ' Reserved field values are inserted exactly as stored, without quoting.
                    DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.ReservedField1Value & ","
                End If
            End If

            If oParallelDatabaseDetails.IsReservedField2 <> 0 Then
                If oParallelDatabaseDetails.ReservedField2 <> "" And oParallelDatabaseDetails.ReservedField2 <> " " Then
                    DBInsertQuery = DBInsertQuery & oParallelDatabaseDetails.ReservedField2Value & ","
                End If
            End If


            DBInsertQuery = DBInsertQuery.Remove(DBInsertQuery.LastIndexOf(","))
            DBInsertQuery = DBInsertQuery & ") "

            Dim dbname As String = ""
            Dim constr As String = ""
            ' The stored password is decrypted with Encryption64 before it is placed in the
            ' connection string.
            Dim dbpwd As String = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(oParallelDatabaseDetails.DatabasePassword, "YOUR_ENCRYPTION_KEY")
            If oParallelDatabaseDetails.DatabaseType = "Oracle" Then
                dbname = "OraOLEDB.Oracle"
                ' Oracle uses the OraOLEDB provider with an inline TCP descriptor built from
                ' ServerName, Port and Service.
                Dim stringparameter As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & oParallelDatabaseDetails.ServerName & ")(PORT=" & oParallelDatabaseDetails.Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & oParallelDatabaseDetails.Service & ")))"
                constr = "Provider=" & dbname & ";User ID= " & Trim(oParallelDatabaseDetails.DatabaseUserName) & ";password= " & dbpwd & ";Data Source= " & stringparameter
            ElseIf oParallelDatabaseDetails.DatabaseType = "MS SQL Server" Then
                ' For SQL Server, an empty user name selects integrated security; otherwise a user
                ' id and password are used. The provider name starts as sqloledb and is passed to
                ' GetSQLProviderType, which may replace it.
                Dim authentication = IIf(oParallelDatabaseDetails.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")
                Dim objprovider As String = "sqloledb"
                eTimeTrackLiteLibrary.Utilities.CommonFunctions.GetSQLProviderType(objprovider)
                Dim provider As String = objprovider
                If authentication <> "Windows Authentication" Then
                    dbname = provider
                    constr = "Provider=" & dbname & ";Server=" & oParallelDatabaseDetails.ServerName & ";database=" & oParallelDatabaseDetails.DatabaseName & ";uid=" & oParallelDatabaseDetails.DatabaseUserName & ";password=" & dbpwd
                Else
                    dbname = provider
                    constr = "Provider=" & dbname & ";Server=" & oParallelDatabaseDetails.ServerName & ";database=" & oParallelDatabaseDetails.DatabaseName & ";Integrated Security  = true;Integrated Security  = sspi"
                End If
            ElseIf oParallelDatabaseDetails.DatabaseType = "My Sql" Then

                ' MySQL uses an ODBC driver string and a separate library method below. Any other
                ' DatabaseType leaves the connection string empty.
                constr = "DRIVER={MySQL ODBC 5.1 Driver};" & _
                             "SERVER=" & oParallelDatabaseDetails.ServerName & ";" & _
                             "Port=" & oParallelDatabaseDetails.Port & ";" & _
                             "DATABASE=" & oParallelDatabaseDetails.DatabaseName & ";" & _
                             "UID=" & oParallelDatabaseDetails.DatabaseUserName & ";" & _
                             "PASSWORD=" & dbpwd & ";"
            End If

            objErrorObj1.Message = ""
            If oParallelDatabaseDetails.DatabaseType = "My Sql" Then
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelMySqlDatabase(DBInsertQuery, DBSelectQuery, constr, objErrorObj1)
            Else
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelDatabase(DBInsertQuery, DBSelectQuery, constr, objErrorObj1)
            End If
            ErrorMessage = objErrorObj1.Message

        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Quotes a value as an SQL string literal by doubling single quotes, and for MySQL also
    ''' doubling backslashes; for example, O'Brien becomes 'O''Brien'. It reads the Shared settings,
    ''' so they must be loaded first.
    ''' </summary>
    Private Shared Function ToSqlText(ByVal value As String) As String
        Dim text As String = Replace(value, "'", "''")
        If oParallelDatabaseDetails.DatabaseType = "My Sql" Then
            text = Replace(text, "\", "\\")
        End If
        Return "'" & text & "'"
    End Function
    ''' <summary>
    ''' Returns the trimmed value unquoted when it parses as a whole number in the invariant
    ''' culture; for example, " 10 " gives 10. Otherwise it falls back to a quoted text literal.
    ''' </summary>
    Private Shared Function ToSqlNumber(ByVal value As String) As String
        Dim number As Long
        If value IsNot Nothing AndAlso Long.TryParse(value.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, number) Then
            Return value.Trim()
        End If
        Return ToSqlText(value)
    End Function
    ''' <summary>
    ''' Builds one ADDUSER command shared by every device in the view. It holds the Base64 pin, the
    ''' Base64 name, the card, "0", and the decrypted photo when present, each followed by ";". A
    ''' photo that fails to decrypt is left out. The command is queued for each SerialNumber with
    ''' the "MUAI" type.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserToMAIDevice(ByVal UserPin As String, ByVal UserName As String, ByVal Card As String, ByVal Face As String, ByVal objdataview As DataView)
        Dim objErrorObj As New Data.Common.ErrorObj
        Dim objCommand As New Data.Master.DeviceCommand
        Dim hexcard As String = ""
        If Card <> "" Then
            hexcard = Card
        End If
        objCommand.Title = "Add User"
        objCommand.Type = "ADDUSER"
        Dim DeviceExecuteDate As String = "1900-01-01"
        Dim TransactionDate As String = Now.ToString("yyyy-MM-dd HH:mm")
        objCommand.Title = objCommand.Title & " " & UserPin
        objCommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) & ";"
        objCommand.DeviceCommand &= eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserName) & ";"
        objCommand.DeviceCommand &= Card & ";"
        objCommand.DeviceCommand &= "0;"
        Try
            If Face <> "" Then
                Dim strDecryptedFace As String = ""
                strDecryptedFace = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(Face, "YOUR_ENCRYPTION_KEY")
                Dim strPhoto As String = strDecryptedFace
                If strPhoto <> "" Then
                    objCommand.DeviceCommand = objCommand.DeviceCommand & strPhoto & ";"
                End If
            End If
        Catch ex As Exception

        End Try
        For Each DataRowView As DataRowView In objdataview
            Dim SerialNumber As String = CStr(DataRowView("SerialNumber"))
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objCommand, TransactionDate, DeviceExecuteDate, objErrorObj, 0, "MUAI")
        Next
    End Sub
#End Region

End Class
End Namespace
