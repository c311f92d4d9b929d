Imports System.IO
Imports System.Text
Imports eTimeTrackLiteLibrary
Imports System.Web.HttpContext
Imports System.Threading
Imports System.io.file

Partial Public Class cdata
    Inherits System.Web.UI.Page


#Region "Variable Declaration"

    ''' <summary>
    ''' Parallel export settings shared by every request in the application domain. The object is
    ''' created empty on first use and is filled by GetParallelDatabaseExportDetails only in "Web
    ''' Application" mode. AddMonthwiseDeviceLogs passes it to the library on each attendance
    ''' upload.
    ''' </summary>
    Private Shared oParallelDatabaseDetails As eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails

    'Purpose	:   Declare the page level varibles

    Private Shared ErrorMessage As String = ""
    ''' <summary>
    ''' Guards the check-and-set of Working, so that two concurrent uploads cannot both see it as
    ''' False and both start processing.
    ''' </summary>
    Private Shared Lock As New Object
    ''' <summary>
    ''' True while one POST is being processed in "Web Application" mode. Every exit path of that
    ''' processing sets it back to False, including the paths that end the response early.
    ''' </summary>
    Private Shared Working As Boolean = False
    ''' <summary>
    ''' Time at which Working was last set. Page_Load clears Working when this is more than two
    ''' minutes away from now. For example, set at 10:00 and checked at 10:03 gives a difference of
    ''' 3, which is greater than 2, so a request that died while holding the flag stops blocking
    ''' uploads.
    ''' </summary>
    Private Shared WorkingTime As Date = "1900-01-01"
    ''' <summary>
    ''' Processing mode read from master settings. "Web Application" parses and stores uploads
    ''' inside the request. Any other value, including "" when the setting cannot be read, hands the
    ''' raw body to ServiceManagement.
    ''' </summary>
    Private Shared IsWebServiceOrApplication As String = ""
#End Region

    ''' <summary>
    ''' Endpoint that devices call with their serial number in SN. A GET gets back the option lines
    ''' that tell the device its last stored stamps and its upload timing. A POST carries attendance
    ''' or operation records, which are processed according to IsWebServiceOrApplication.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objErrorObj As New Data.Common.ErrorObj

        ' Math.Abs makes a clock that moved backwards also count as stale. The two-minute limit is
        ' the only way the flag is released if no request clears it.
        If Math.Abs(DateDiff(DateInterval.Minute, WorkingTime, Now)) > 2 Then
            Working = False
        End If

        ' Created lazily so that the object handed to the library on uploads is not Nothing, even
        ' when the export settings were never loaded.
        If oParallelDatabaseDetails Is Nothing Then oParallelDatabaseDetails = New eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails
        ' The current request URL is stored on the shared DatabaseConnection before any library
        ' call in this request.
        DatabaseConnection.CurrentURL = Request.Url.ToString()
        ' The mode and the parallel export settings are re-read only for non-postback requests.
        ' Otherwise the shared fields keep the values from an earlier request.
        If Not IsPostBack Then
            Dim oMasterSettings As New eTimeTrackLiteLibrary.Data.Admin.MasterSettings
            Manage.MasterSettingsManagement.GetMasterSettingsDetails(oMasterSettings, objErrorObj, False)
            Try
                ' A settings object whose mode is Nothing makes ToString throw. The catch turns
                ' that into "", which selects the service path.
                IsWebServiceOrApplication = oMasterSettings.IsServiceOrWebApplication.ToString
            Catch ex As Exception
                IsWebServiceOrApplication = ""
            End Try
            If IsWebServiceOrApplication = "Web Application" Then
                'For Parallel Database Export
                GetParallelDatabaseExportDetails()
            End If
        End If
        ' Every reply in this handler is plain text, with lines ended by a carriage return.
        Response.ContentType = "text/plain"
        Dim objErrorObject As New Data.Common.ErrorObj
        Dim strSerialNumber As String = Request.QueryString("SN")
        Dim valid As Boolean = True
        objErrorObject = New Data.Common.ErrorObj
        If valid Then
            ' The device's last ping time is stored before any GET or POST handling. If the
            ' library reports an error, the redirect ends the request, so no options or OK are
            ' sent.
            If Not UpdateDeviceLastPing(strSerialNumber) Then
                Response.Redirect("aaaaaaaaaaa.aspx")
            End If
            ' A GET is answered with options only. SendOptionsToDevice ends the response itself.
            If Request.HttpMethod = "GET" Then
                Dim PushVersion As String = ""
                ' Whether pushver is present decides which of the two option formats
                ' SendOptionsToDevice writes.
                If Not Request.QueryString("pushver") Is Nothing Then
                    PushVersion = Request.QueryString("pushver")
                End If
                SendOptionsToDevice(strSerialNumber, PushVersion)

            ElseIf Request.HttpMethod = "POST" Then
                If IsWebServiceOrApplication = "Web Application" Then
                    'For Web Application
                    Dim alreadyWorking As Boolean
                    ' The read and the set of Working happen under one lock. Only the request that
                    ' changed False to True goes on to process; all others see alreadyWorking as
                    ' True.
                    SyncLock Lock
                        alreadyWorking = Working
                        If Not alreadyWorking Then
                            Working = True
                            WorkingTime = Now
                        End If
                    End SyncLock
                    If alreadyWorking = True Then
                        ' A concurrent upload is redirected instead of getting "OK", so its data
                        ' is not acknowledged.
                        Response.Redirect("aaaaaaaaaaa.aspx")
                    Else
                      ' Response.End and Response.Redirect both end the request by aborting the
                      ' thread, so the lines after them do not run. The Finally block is what
                      ' clears Working on those paths.
                      Try
                        Dim strOperation As String = ""
                        Dim length As Integer = Request.InputStream.Length
                        ' The whole body must already be available. If the stream length differs
                        ' from Content-Length, the device gets "Error Occured" and the request
                        ' ends.
                        If Request.InputStream.Length <> Request.ContentLength Then
                            Working = False
                            Response.Write("Error Occured" & vbCr)
                            Response.Flush()
                            Response.End()
                        End If
                        Dim path As String = ""
                        ' A Stamp parameter marks attendance or operation-log data, which
                        ' UpdateLogs handles. An OpStamp parameter marks user and fingerprint
                        ' operations, which UpdateOperations handles. Both helpers write "OK" and
                        ' end the response themselves on success.
                        If Not Request.QueryString("Stamp") Is Nothing Then
                            path = AppDomain.CurrentDomain.BaseDirectory & "\DeviceInfo\" & "stamp_" & Request.QueryString("Stamp").ToString & "_" & strSerialNumber & "_" & Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff") & ".txt"
                            UpdateLogs()
                        ElseIf Not Request.QueryString("OpStamp") Is Nothing Then
                            path = AppDomain.CurrentDomain.BaseDirectory & "\DeviceInfo\" & "opstamp_" & Request.QueryString("OpStamp").ToString & "_" & strSerialNumber & "_" & Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff") & ".txt"
                            UpdateOperations()
                        End If
                        ' Reached only when neither parameter is present, or when a helper
                        ' returned early because the body was empty. The device still gets "OK" in
                        ' both cases.
                        Working = False
                        Response.Write("OK" & vbCr)
                        Response.Flush()
                        Response.End()
                      Finally
                        Working = False
                      End Try
                    End If
                Else

                    ' Service mode does not parse the body here. The raw text is stored together
                    ' with a generated name and the settings file path, to be processed elsewhere.
                    Dim strOperation As String = ""
                    Dim length As Integer = Request.InputStream.Length
                    If Request.InputStream.Length <> Request.ContentLength Then
                        Response.Write("Error Occured" & vbCr)
                        Response.Flush()
                        Response.End()
                    End If

                    ' New Byte(length - 1) allocates exactly length bytes. A zero-length body
                    ' gives an empty array, the loop does not run and the string is empty.
                    Dim receivedBuffer As Byte() = New Byte(length - 1) {}
                    '-----------------------------------------------------------------
                    Dim ba_index As Integer = 0

                    ' reading the received BYTE from stream
                    While ba_index < length
                        ' Read may return fewer bytes than requested. Each call therefore asks for
                        ' at most 2048 bytes at the current offset and adds the count actually
                        ' read.
                        ba_index += Request.InputStream.Read(receivedBuffer, ba_index, Math.Min(2048, length - ba_index))
                    End While
                    Dim totalBytes As Integer = Request.ContentLength '
                    ' Encoding.ASCII maps every byte above 127 to '?', so only 7-bit text survives
                    ' into the stored data.
                    Dim receivedString As String = Encoding.ASCII.GetString(receivedBuffer)


                    Try
                        Dim StrSettingsFile As String = ""
                        Dim StrSettingsFolder As String = ""
                        Dim strUrl As String = AppDomain.CurrentDomain.BaseDirectory
                        strUrl = strUrl.Substring(1, strUrl.LastIndexOf(IO.Path.DirectorySeparatorChar))
                        StrSettingsFolder = AppDomain.CurrentDomain.BaseDirectory & ""


                        ' Looks in the application base directory for files whose names end in
                        ' "Settings.txt" and keeps the full path of the one named exactly
                        ' "Settings.txt". If there is none, StrSettingsFile stays "".
                        Dim directory As New DirectoryInfo(StrSettingsFolder)
                        Dim array As FileInfo() = directory.GetFiles("*Settings.txt")
                        For Each fileInfo As FileInfo In array
                            If fileInfo.Name = "Settings.txt" Then
                                StrSettingsFile = fileInfo.FullName
                            End If
                        Next
                        Dim obj As New Manage.DeviceManagement
                        Dim TransStamp As String = ""
                        ' The generated name has the form "stamp_" or "opstamp_", then the device
                        ' stamp, the serial number and the server time down to the 100-nanosecond
                        ' tick. This keeps names from consecutive uploads of the same device
                        ' distinct.
                        If Not Request.QueryString("Stamp") Is Nothing Then
                            TransStamp = "stamp_" & Request.QueryString("Stamp").ToString & "_" & strSerialNumber & "_" & Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff")
                            ' Attendance bodies go to AddTransactionToDB and operation bodies to
                            ' AddUsersToDB. A request with neither parameter stores nothing but
                            ' still gets "OK".
                            Manage.ServiceManagement.AddTransactionToDB(TransStamp, receivedString, StrSettingsFile, System.Web.HttpContext.Current.Request.Url.ToString(), "")
                        ElseIf Not Request.QueryString("OpStamp") Is Nothing Then
                            TransStamp = "opstamp_" & Request.QueryString("OpStamp").ToString & "_" & strSerialNumber & "_" & Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff")
                            Manage.ServiceManagement.AddUsersToDB(TransStamp, receivedString, StrSettingsFile, System.Web.HttpContext.Current.Request.Url.ToString(), "")
                        End If
                    Catch ex As Exception
                        ' Any exception while storing ends the request with a redirect, so the
                        ' device does not get "OK" for that body.
                        Response.Redirect("aaaaaaaaaaa.aspx")
                    End Try
                    Response.Write("OK" & vbCr)
                    Response.Flush()
                    Response.End()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the body and dispatches on the table parameter. ATTLOG records go to the month-wise
    ''' attendance store and advance the device's transaction stamp. OPERLOG records are stored as
    ''' operation logs. Any failure redirects before "OK" is written.
    ''' </summary>
    Sub UpdateLogs()
        Dim strSerialNumber As String = Request.QueryString("SN")
        Dim objErrorObject As New Data.Common.ErrorObj
        Dim strLine As String = ""
        Dim length As Integer = Request.InputStream.Length
        If Request.InputStream.Length <> Request.ContentLength Then
            Working = False
            Response.Write("Error Occured" & vbCr)
            Response.Flush()
            Response.End()
        End If

        ' The loop stops either when length bytes have arrived or when Read returns 0. A stream
        ' that ends early therefore leaves the rest of the buffer as zero bytes instead of
        ' looping.
        Dim receivedBuffer As Byte() = New Byte(length - 1) {}
        Dim ba_index As Integer = 0
        Dim red_byte As Integer = 1
        While ba_index < length And red_byte <> 0
            red_byte = Request.InputStream.Read(receivedBuffer, ba_index, Math.Min(2048, length - ba_index))
            ba_index = ba_index + red_byte
        End While

        ' An empty body returns without writing anything. Page_Load then clears the flag and
        ' answers "OK".
        If ba_index = 0 Then
            Working = False
            Exit Sub
        End If

        Dim totalBytes As Integer = Request.ContentLength '
        Dim receivedString As String = Encoding.ASCII.GetString(receivedBuffer)
        Dim key As String = Request.QueryString.GetKey(1)
        Dim tableName As String = Request.QueryString("table")

        ' For ATTLOG the device id must be resolved first. The library call stores the rows and
        ' reports through devicelog whether anything changed.
        If tableName = "ATTLOG" Then
            Dim strStamp As String = Request.QueryString("Stamp")
            Dim devicelog As Boolean = False

            objErrorObject = New Data.Common.ErrorObj
            Dim DeviceId As Integer = 0
            ' A lookup error redirects. A lookup that succeeds with DeviceId 0 stores nothing and
            ' still ends with "OK".
            If GetDeviceIdBySerialNumber(strSerialNumber, DeviceId) Then
                If DeviceId > 0 Then
                    If AddMonthwiseDeviceLogs(DeviceId, receivedString, devicelog, IsErrorOccured:=False, SerialNo:=strSerialNumber) Then
                        If devicelog Then
                            ' The transaction stamp is advanced only after the rows were stored
                            ' and only when the library reported a change. A failed store leaves
                            ' the old stamp in the database, and SendOptionsToDevice reports that
                            ' stamp back to the device.
                            If Not UpdateDeviceTransactionStamp(strSerialNumber, strStamp) Then
                                Working = False
                                Response.Redirect("aaaaaaaaaaa.aspx")
                            End If
                        End If
                    Else
                        Working = False
                        Response.Redirect("aaaaaaaaaaa.aspx")
                    End If

                End If
            Else
                Working = False
                Response.Redirect("aaaaaaaaaaa.aspx")
            End If
            strLine = "OK:1" + vbCr
        ElseIf tableName = "OPERLOG" Then
            Dim strPhotoStamp As String = Request.QueryString("OpStamp")
            If AddDeviceOperationLogs(receivedString, strSerialNumber) Then
            Else
                Working = False
                Response.Redirect("aaaaaaaaaaa.aspx")
            End If
            strLine = "OK:1" + vbCr
        End If
        ' Working is cleared before Response.End because End aborts the thread and nothing after
        ' it runs.
        Working = False
        Response.Write("OK" & vbCr)
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' Handles an OpStamp upload in a fixed order: record the OPLOG lines, apply user, fingerprint
    ''' and delete operations, then store the new OpStamp. A failure at any step redirects before
    ''' the stamp is stored, so the next options reply still carries the previous OpStamp.
    ''' </summary>
    Sub UpdateOperations()
        Dim strSerialNumber As String = Request.QueryString("SN")
        Dim objErrorObject As New Data.Common.ErrorObj
        Dim strLine As String = ""
        Dim length As Integer = Request.InputStream.Length
        If Request.InputStream.Length <> Request.ContentLength Then
            Working = False
            Response.Write("Error Occured" & vbCr)
            Response.Flush()
            Response.End()
        End If

        Dim receivedBuffer As Byte() = New Byte(length - 1) {}
        Dim ba_index As Integer = 0
        Dim red_byte As Integer = 1
        While ba_index < length And red_byte <> 0
            red_byte = Request.InputStream.Read(receivedBuffer, ba_index, Math.Min(2048, length - ba_index))
            ba_index = ba_index + red_byte
        End While

        If ba_index = 0 Then
            Working = False
            Exit Sub
        End If

        Dim totalBytes As Integer = Request.ContentLength
        Dim receivedString As String = Encoding.ASCII.GetString(receivedBuffer)
        Dim key As String = Request.QueryString.GetKey(1)
        Dim strOpStamp As String = Request.QueryString("OpStamp")
        ' Operation-log rows are recorded before the operations are applied, so the log also holds
        ' lines whose operation later fails.
        If AddDeviceOperationLogs(receivedString, strSerialNumber) Then
        Else
            Working = False
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If
        Dim strData As String = Mid(receivedString, 1, 8)
        If ExecuteOperation(strSerialNumber, receivedString) Then
        Else
            Working = False
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If
        objErrorObject = New Data.Common.ErrorObj
        ' The OpStamp from the query string is stored only after every operation line succeeded.
        If UpdateDeviceOpStamp(strSerialNumber, strOpStamp) Then
        Else
            Working = False
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If

        strLine = "OK:1" + vbCr
        Working = False
        Response.Write("OK" & vbCr)
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' Converts the bytes from code page 936 to UTF-8 bytes with Encoding.Convert, then decodes
    ''' those UTF-8 bytes into a string.
    ''' </summary>
    Function GB2312ToUTF8(ByVal toConv As Byte()) As String
        Dim utf8 As Encoding = Encoding.UTF8
        Dim gb As Encoding = Encoding.GetEncoding(936)
        '将GB2312编码的byte[] 转换成 UTF-8的新编码的byte[]  
        Dim utf8Bytes As Byte() = Encoding.Convert(gb, utf8, toConv)
        '取出转化之后的字符串  
        Dim utf8String As String = System.Text.Encoding.UTF8.GetString(utf8Bytes)
        Return utf8String
    End Function

    ''' <summary>
    ''' Splits the body into lines and records each line whose first tab-separated column contains
    ''' "OPLOG". The number after "OPLOG " is the operation code, and the third column is its time,
    ''' rewritten as yyyy-MM-dd HH:mm:ss. The first stored error returns False and leaves the
    ''' remaining lines unprocessed.
    ''' </summary>
    Public Function AddDeviceOperationLogs(ByVal strdata As String, ByVal SerialNo As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim OPLOG As Integer = 0
        Dim OPERATION As String = ""
        Dim log As String = ""
        ' LF is turned into CRLF and the text is then split on CR. Every record ends at a CR, and
        ' the piece after the last CR is empty or incomplete, which is why the loop stops at
        ' Length - 2. For example "A\nB\n" gives "A", "\nB" and "\n", so only A and \nB are
        ' handled.
        strdata = strdata.Replace(vbLf, vbCrLf)
        Dim allmsgs() As String = strdata.Split(vbCr)
        For i As Integer = 0 To allmsgs.Length - 2
            Dim LogdataCol() As String = allmsgs(i).Split(vbTab)
            If LogdataCol(0).Contains("OPLOG") Then
                OPLOG = CInt(LogdataCol(0).Replace("OPLOG ", ""))
                OPERATION = CDate(LogdataCol(2)).ToString("yyyy-MM-dd HH:mm:ss")
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceOperationLogs(OPLOG, OPERATION, SerialNo, objErrorObject)
                ' ErrorOccured treats a "PRIMARY KEY" message as no error. A resent row that
                ' already exists therefore does not fail the batch.
                If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strdata) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Stores the server's local time, formatted as yyyy-MM-dd HH:mm:ss, as the device's last ping.
    ''' Returns True only when the library left the error message empty.
    ''' </summary>
    Function UpdateDeviceLastPing(ByVal SerialNumber As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim LastPing As String = Now.ToString("yyyy-MM-dd HH:mm:ss")
        eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceLastPingBySerialNumber(SerialNumber, LastPing, objErrorObject)
        If objErrorObject.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stores the attendance stamp for the device. Success is judged only by an empty error
    ''' message.
    ''' </summary>
    Function UpdateDeviceTransactionStamp(ByVal SerialNumber As String, ByVal TransactionStamp As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, TransactionStamp, objErrorObject)
        If objErrorObject.Message <> "" Then
            Return False
        Else
            Return True

        End If
    End Function

    ''' <summary>
    ''' Stores the operation stamp for the device. Success is judged only by an empty error message.
    ''' </summary>
    Function UpdateDeviceOpStamp(ByVal SerialNumber As String, ByVal OpStamp As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber, OpStamp, objErrorObject)
        If objErrorObject.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only DeviceId is passed back to the caller. The stamp and device-info variables are handed
    ''' to the library and not read afterwards. An empty error message means success, even when
    ''' DeviceId comes back as 0.
    ''' </summary>
    Function GetDeviceIdBySerialNumber(ByVal SerialNumber As String, ByRef DeviceId As Integer) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim TransactionStamp As String = "0"
        Dim OpStamp As String = "0"
        Dim strDeviceInfo As String = ""
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, DeviceId, TransactionStamp, OpStamp, objErrorObject, strDeviceInfo)
        If objErrorObject.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Parses attendance lines into DeviceLogs rows and inserts each one. Column 0 is the employee
    ''' code, column 1 the time, column 2 the punch direction and column 4 the work code. After each
    ''' insert it may copy the row to the parallel database, depending on ViewState.
    ''' </summary>
    Public Function AddDeviceLogs(ByVal DeviceId As Integer, ByVal strData As String, ByRef IsErrorOccured As Boolean) As Boolean
        Dim strEventPunchDirection As String = ""
        Dim log As Integer
        Dim LowVerificationValue As Boolean

        strData = strData.Replace(vbLf, vbCrLf)
        Dim allmsgs() As String = strData.Split(vbCr)

        Dim i As Integer = 0

        Try
            For i = 0 To allmsgs.Length - 2


                LowVerificationValue = False

                allmsgs(i) = allmsgs(i).Replace(vbTab, vbTab)

                Dim LogdataCol() As String = allmsgs(i).Split(vbTab)

                Dim objDeviceLogs As New eTimeTrackLiteLibrary.Data.Master.DeviceLogs
                Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objDeviceLogs.DeviceEmpCode = Trim(LogdataCol(0))
                objDeviceLogs.DeviceEmpCode = objDeviceLogs.DeviceEmpCode.Replace(vbLf, "")

                ' CDate parses the device time with the current culture. The result is rewritten
                ' as yyyy-MM-dd HH:mm:ss. An unparsable time throws, and the outer Catch turns
                ' that into False.
                objDeviceLogs.LogDateInString = CDate(LogdataCol(1)).ToString("yyyy-MM-dd HH:mm:ss")

                strEventPunchDirection = LogdataCol(2)
                ' The direction must be numeric for CInt to succeed. Only "0" maps to "in"; every
                ' other value, such as "1" or "4", maps to "out".
                objDeviceLogs.PunchDirectionId = CInt(strEventPunchDirection)

                If strEventPunchDirection = "0" Then
                    objDeviceLogs.DeviceDirection = "in"
                Else
                    objDeviceLogs.DeviceDirection = "out"
                End If

                'For getting workcode from device
                Try
                    ' Shorter lines have no fifth column. The resulting index exception is caught
                    ' and the work code defaults to "0".
                    objDeviceLogs.WorkCode = Trim(LogdataCol(4))
                Catch ex As Exception
                    objDeviceLogs.WorkCode = "0"
                End Try

                objDeviceLogs.DeviceId = DeviceId
                objDeviceLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm")

                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsForWeb(objDeviceLogs, objErrorObject)

                ' A PRIMARY KEY message passes as success. Any other message is logged with the
                ' line and the whole body, and the batch stops.
                If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData) Then
                    Return False
                End If
                If objErrorObject.Message = "duplicate" Then
                    LowVerificationValue = True
                End If

                'Code to upload logs to parallel database
                objErrorObject = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' An error from the employee lookup stops the batch and returns False without
                ' going through ErrorOccured, so it is not logged.
                eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objDeviceLogs.DeviceEmpCode, 1, log, objErrorObject, 0, "", 0, "", 0)
                If objErrorObject.Message <> "" Then
                    Return False
                End If

                ' Rows are exported only when the settings kept in ViewState enable parallel
                ' download and the previous export in this page left no error. Nothing = "" is
                ' True in Visual Basic, so the first row is exported. After one failed export, the
                ' later rows of the same batch are skipped.
                If CType(ViewState("oParallelDatabaseDetails"), eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails).IsParallelDatabaseDowload Then
                    If ViewState("ErrorMessage") = "" Then
                        UploadLogsToParallelDatabase(objDeviceLogs)
                    End If
                End If

            Next
        Catch ex As Exception
            ' Any exception during parsing is logged with a prefix naming the step and the line
            ' that was being processed at index i.
            Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            objErrorObject.Message = "AddDeviceLogsToDB: " & ex.Message
            ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData)
            Return False
        End Try

        Return True


    End Function

    ''' <summary>
    ''' Parsing and storage are done by the library, which receives the shared parallel export
    ''' settings and the serial number. isDirty is handed through so the caller can decide whether
    ''' to advance the transaction stamp.
    ''' </summary>
    Public Function AddMonthwiseDeviceLogs(ByVal DeviceId As Integer, ByVal strData As String, ByRef isDirty As Boolean, ByRef IsErrorOccured As Boolean, ByVal SerialNo As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsForWebMonthwise(DeviceId, strData, isDirty, objErrorObject, oParallelDatabaseDetails, SerialNo)

        '----------------------------------------------------------------------------------
        ' To keep track of exception come during upload like concurency

        If objErrorObject.Message <> "" Then
            ' ErrorOccured does not log "PRIMARY KEY" messages, so only other errors are recorded
            ' here. Rows that already exist count as success, so a device that resends a batch
            ' still gets its stamp advanced.
            ErrorOccured(objErrorObject, strData)
            If (objErrorObject.Message.Contains("PRIMARY KEY")) Then
                Return True
            End If
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The library fills a new settings object, which then replaces the shared one. On an exception
    ''' the message is kept and the exception is rethrown, so Page_Load fails and the shared
    ''' settings keep their previous value.
    ''' </summary>
    Sub GetParallelDatabaseExportDetails()
        Dim objParallelDatabaseDetails As New eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Try
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetParallelDatabaseDetailsForWeb(objParallelDatabaseDetails, objErrorObject)
            oParallelDatabaseDetails = objParallelDatabaseDetails
            ErrorMessage = objErrorObject.Message
        Catch ex As Exception
            ErrorMessage = ex.Message
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds an INSERT from the configured column names, skipping any column whose configured name
    ''' is empty. It also builds a SELECT 1 lookup on the employee code and the configured date and
    ''' time columns. Both statements and a connection string for the configured database type go to
    ''' the library. The outcome is stored in ViewState("ErrorMessage").
    ''' </summary>
    Sub UploadLogsToParallelDatabase(ByVal objDeviceLogs As Data.Master.DeviceLogs)
        ViewState("ErrorMessage") = ""
        Dim strQuery As String = ""

        ' Nine-character employee codes lose their first character, so "012345678" becomes
        ' "12345678". This happens before both the lookup and the insert use the code.
        If objDeviceLogs.DeviceEmpCode.Length = 9 Then
            objDeviceLogs.DeviceEmpCode = objDeviceLogs.DeviceEmpCode.Substring(1)
        End If


        Dim objParallelDatabaseDetails As eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails = ViewState("oParallelDatabaseDetails")

        Try
            strQuery = "Insert Into " & objParallelDatabaseDetails.TableName & "("
            Dim strWhere As String = "Select 1 from " & objParallelDatabaseDetails.TableName
            Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            If objParallelDatabaseDetails.EmployeeCode <> "" Then
                strQuery += objParallelDatabaseDetails.EmployeeCode & ","
                ' AsNumericLiteral throws for codes with anything but digits. The Catch below
                ' records the exception as an export error for this row.
                strWhere += " where " & objParallelDatabaseDetails.EmployeeCode & "=" & AsNumericLiteral(objDeviceLogs.DeviceEmpCode)
            End If
            If objParallelDatabaseDetails.LogDateTime <> "" Then
                strQuery += objParallelDatabaseDetails.LogDateTime & ","
                ' Every configured date or time column gets the same log time, written in that
                ' column's own format string. The lookup therefore compares values in the same
                ' form they are inserted.
                strWhere += " and " & objParallelDatabaseDetails.LogDateTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat) & "'"
            End If
            If objParallelDatabaseDetails.LogDate <> "" Then
                strQuery += objParallelDatabaseDetails.LogDate & ","
                strWhere += " and " & objParallelDatabaseDetails.LogDate & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat) & "'"
            End If
            If objParallelDatabaseDetails.LogTime <> "" Then
                strQuery += objParallelDatabaseDetails.LogTime & ","
                strWhere += " and " & objParallelDatabaseDetails.LogTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat) & "'"
            End If
            If objParallelDatabaseDetails.Direction <> "" Then
                strQuery += objParallelDatabaseDetails.Direction & ","
            End If
            If objParallelDatabaseDetails.WorkCode <> "" Then
                strQuery += objParallelDatabaseDetails.WorkCode & ","
            End If
            If objParallelDatabaseDetails.IsReservedField1 Then
                If objParallelDatabaseDetails.ReservedField1 <> "" Then
                    strQuery += objParallelDatabaseDetails.ReservedField1 & ","
                End If
            End If
            If objParallelDatabaseDetails.IsReservedField2 Then
                If objParallelDatabaseDetails.ReservedField2 <> "" Then
                    strQuery += objParallelDatabaseDetails.ReservedField2 & ","
                End If
            End If
            ' Drops the trailing comma. If no column is configured, LastIndexOf returns -1, Remove
            ' throws, and the Catch records the error.
            strQuery = strQuery.Remove(strQuery.LastIndexOf(","))
            strQuery += ") "
            strQuery += "Values("

            ' Values are appended in the same order and under the same conditions as the column
            ' list, so each value lines up with its column.
            If objParallelDatabaseDetails.EmployeeCode <> "" Then
                strQuery += AsNumericLiteral(objDeviceLogs.DeviceEmpCode) & ","
            End If
            If objParallelDatabaseDetails.LogDateTime <> "" Then
                strQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat) & "',"

            End If
            If objParallelDatabaseDetails.LogDate <> "" Then
                strQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat) & "',"
            End If
            If objParallelDatabaseDetails.LogTime <> "" Then
                strQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat) & "',"
            End If
            If objParallelDatabaseDetails.Direction <> "" Then
                Dim direction As String = ""
                ' The "in" or "out" direction is written as the configured InValue or OutValue
                ' text.
                strQuery += "'" + IIf(objDeviceLogs.DeviceDirection = "in", objParallelDatabaseDetails.InValue, objParallelDatabaseDetails.OutValue) + "',"
            End If
            If objParallelDatabaseDetails.WorkCode <> "" Then
                strQuery += AsNumericLiteral(objDeviceLogs.WorkCode) & ","
            End If
            If objParallelDatabaseDetails.IsReservedField1 Then
                If objParallelDatabaseDetails.ReservedField1 <> "" Then
                    ' Reserved field values are appended unquoted, so the stored value must
                    ' already be a literal the target database accepts.
                    strQuery += objParallelDatabaseDetails.ReservedField1Value & ","
                End If
            End If
            If objParallelDatabaseDetails.IsReservedField2 Then
                If objParallelDatabaseDetails.ReservedField2 <> "" Then
                    strQuery += objParallelDatabaseDetails.ReservedField2Value & ","
                End If
            End If
            strQuery = strQuery.Remove(strQuery.LastIndexOf(","))
            strQuery += ") "

            Dim strConnection As String = ""
            Dim strDriverName As String = ""
            ' The stored database password is decrypted with Encryption64 before it is placed in
            ' the connection string.
            Dim password As String = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(objParallelDatabaseDetails.DatabasePassword, "YOUR_ENCRYPTION_KEY")
            ' Only the type strings "Oracle", "MS SQL Server" and "My Sql" produce a connection
            ' string. Any other type leaves strConnection empty.
            If objParallelDatabaseDetails.DatabaseType = "Oracle" Then
                strDriverName = "OraOLEDB.Oracle"
                strConnection = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & objParallelDatabaseDetails.ServerName & ")(PORT=" & objParallelDatabaseDetails.Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & objParallelDatabaseDetails.Service & ")))"
                strConnection = "Provider=" & strDriverName & ";User ID= " & Trim(objParallelDatabaseDetails.DatabaseUserName) & ";password= " & password & ";Data Source= " & strConnection
            ElseIf objParallelDatabaseDetails.DatabaseType = "MS SQL Server" Then
                ' An empty user name selects integrated Windows security. Otherwise the user name
                ' and password go into the connection string.
                Dim strAuthentication As String = IIf(objParallelDatabaseDetails.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")
                Dim strProvider As String = "sqloledb"
                ' The provider name starts as "sqloledb" and is passed to GetSQLProviderType
                ' before it is used in the connection string.
                Utilities.CommonFunctions.GetSQLProviderType(strProvider)
                Dim strDriver As String = "" & strProvider & ""
                If strAuthentication <> "Windows Authentication" Then
                    strDriverName = "" & strDriver & ""
                    strConnection = "Provider=" & strDriverName & ";Server=" & objParallelDatabaseDetails.ServerName & ";database=" & objParallelDatabaseDetails.DatabaseName & ";uid=" & objParallelDatabaseDetails.DatabaseUserName & ";password=" & password & ""
                Else
                    strDriverName = "" & strDriver & ""
                    strConnection = "Provider=" & strDriverName & ";Server=" & objParallelDatabaseDetails.ServerName & ";database=" & objParallelDatabaseDetails.DatabaseName & ";Integrated Security  = true;Integrated Security  = sspi"
                End If
            ElseIf objParallelDatabaseDetails.DatabaseType = "My Sql" Then
                strConnection = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & objParallelDatabaseDetails.ServerName & ";Port=" & objParallelDatabaseDetails.Port & ";DATABASE=" & objParallelDatabaseDetails.DatabaseName & ";UID=" & objParallelDatabaseDetails.DatabaseUserName & ";PASSWORD=" & password & ";"
            End If
            objErrorObject.Message = ""

            ' "My Sql" uses an ODBC driver string and its own library call. The other types use
            ' OLE DB provider strings.
            If objParallelDatabaseDetails.DatabaseType = "My Sql" Then
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelMySqlDatabase(strQuery, strWhere, strConnection, objErrorObject)
            Else
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelDatabase(strQuery, strWhere, strConnection, objErrorObject)

            End If
            ' An empty message lets AddDeviceLogs export the next row. A non-empty message blocks
            ' the rest of the batch.
            ViewState("ErrorMessage") = objErrorObject.Message

        Catch ex As Exception
            ViewState("ErrorMessage") = ex.Message
            Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ' Export exceptions are logged under the device's serial number together with the
            ' query text built so far.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceErrorMessage(Request.QueryString("SN"), "Parallel Database export Error:- " & ex.Message, strQuery, Now.ToString("yyyy-MM-dd HH:mm"), objErrorObject)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts an optional leading minus followed by one or more ASCII digits, after trimming
    ''' spaces, and returns the trimmed text so it can go into SQL unquoted. " 42 " gives "42" and
    ''' "-7" gives "-7". "-", "1.5", "" and Nothing throw FormatException.
    ''' </summary>
    Private Shared Function AsNumericLiteral(ByVal value As String) As String
        Dim text As String = If(value Is Nothing, "", value.Trim())
        Dim digits As String = If(text.StartsWith("-"), text.Substring(1), text)
        If digits.Length = 0 Then
            Throw New FormatException("Invalid numeric value: " & text)
        End If
        For Each c As Char In digits
            If c < "0"c OrElse c > "9"c Then
                Throw New FormatException("Invalid numeric value: " & text)
            End If
        Next
        Return text
    End Function

    ''' <summary>
    ''' Answers a device GET with its stored attendance, operation and photo stamps and its time
    ''' zone, followed by fixed timing and flag options. It then ends the response.
    ''' </summary>
    Sub SendOptionsToDevice(ByVal SerialNumber As String, ByVal PushVersion As String)

        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim Obj As New eTimeTrackLiteLibrary.Data.Master.Device
        Dim Stamp As String = ""
        Dim OpStamp As String = ""
        Dim PhotoStamp As String = ""
        ' "330" is only the starting value. The library call receives it along with the serial
        ' number.
        Dim TZAdj As String = "330"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber(SerialNumber, Stamp, TZAdj, OpStamp, PhotoStamp, objErrorObject)
        ' A lookup error ends the request with a redirect instead of options.
        If (ErrorOccured(objErrorObject, "")) Then
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If
        Dim GetBuffer As String = "GET OPTION FROM: " + SerialNumber + vbCr
        ' A device whose OpStamp is "0" gets the format without pushver, whatever it sent.
        If OpStamp = "0" Then
            PushVersion = ""
        End If
        ' The format without pushver uses the Stamp, OpStamp and PhotoStamp keys, transfer times
        ' 18:20 and 18:25, and a blank line at the end.
        If PushVersion = "" Then
            Response.Write("Stamp=" & Stamp & vbCr)
            Response.Write("OpStamp=" & OpStamp & vbCr)
            Response.Write("PhotoStamp=" & PhotoStamp & vbCr)
            Response.Write("ErrorDelay=60" & vbCr)
            Response.Write("Delay=5" & vbCr)
            Response.Write("TransTimes=18:20;18:25" & vbCr)
            Response.Write("TransInterval=1" & vbCr)
            Response.Write("TransFlag=111111101101" & vbCr)
            Response.Write("Realtime=1" & vbCr)
            Response.Write("TimeOut=60" & vbCr)
            Response.Write("TimeZone=" & TZAdj & vbCr)
            Response.Write("Encrypt=0" & vbCr & vbCr)
        Else
            ' The pushver format repeats each stamp under an ATTLOGStamp or OPERLOGStamp key. For
            ' example Stamp "0", OpStamp "5" and pushver "2" take this first branch and send both
            ' stamps as stored.
            If Stamp = "0" Then
                Response.Write("Stamp=" & Stamp & vbCr)
                Response.Write("ATTLOGStamp=" & Stamp & vbCr)
                Response.Write("OpStamp=" & OpStamp & vbCr)
                Response.Write("OPERLOGStamp=" & OpStamp & vbCr)
            ElseIf OpStamp = "0" Then
                Response.Write("Stamp=" & "9999" & vbCr)
                Response.Write("ATTLOGStamp=" & "9999" & vbCr)
                Response.Write("OpStamp=" & OpStamp & vbCr)
                Response.Write("OPERLOGStamp=" & OpStamp & vbCr)
            Else
                Response.Write("Stamp=" & Stamp & vbCr)
                Response.Write("ATTLOGStamp=" & Stamp & vbCr)
                Response.Write("OpStamp=" & OpStamp & vbCr)
                Response.Write("OPERLOGStamp=" & OpStamp & vbCr)
            End If
            Response.Write("ATTPHOTOStamp=" & PhotoStamp & vbCr)
            Response.Write("ErrorDelay=60" & vbCr)
            Response.Write("Delay=5" & vbCr)
            Response.Write("TransTimes=18:20;18:30" & vbCr)
            Response.Write("TransInterval=1" & vbCr)
            Response.Write("TransFlag=111111101101" & vbCr)
            Response.Write("TimeOut=60" & vbCr)
            Response.Write("TimeZone=" & TZAdj & vbCr)
            Response.Write("Realtime=1" & vbCr)
            Response.Write("Encrypt=0" & vbCr & vbCr)
            ' Only the pushver format writes "ok" after the blank line that ends the options.
            Response.Write("ok")
        End If
        ' Flush sends the options, and End aborts the request so nothing after this call runs.
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' "PRIMARY KEY" messages count as no error and are not logged. Any other non-empty message is
    ''' logged with the device serial number, the data and the time to the minute, and returns True.
    ''' An empty message returns False.
    ''' </summary>
    Function ErrorOccured(ByVal objErrorObj As Data.Common.ErrorObj, ByVal StrData As String) As Boolean
        If objErrorObj.Message.Contains("PRIMARY KEY") Then
            Return False
        End If
        If objErrorObj.Message <> "" Then
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceErrorMessage(Request.QueryString("SN"), objErrorObj.Message, StrData, Now.ToString("yyyy-MM-dd HH:mm"), objErrorObj)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Dispatches each complete line by its first tab-separated column. "USER PIN" goes to
    ''' AddUsers, "FP PIN" to AddUserFPs, "OPLOG 9" to DeleteUsersByUserpin and "OPLOG 13" to
    ''' DeleteAllUsers. The checks run in that order, and the first failing line returns False and
    ''' skips the rest.
    ''' </summary>
    Function ExecuteOperation(ByVal SerialNumber As String, ByVal strData As String) As Boolean
        strData = strData.Replace(vbLf, vbCrLf)
        Dim allmsgs() As String = strData.Split(vbCr)
        For i As Integer = 0 To allmsgs.Length - 2
            Dim strOPLine() As String = allmsgs(i).Split(vbTab)
            If strOPLine(0).Contains("USER PIN") Then
                If AddUsers(SerialNumber, allmsgs(i)) Then
                Else
                    Return False
                End If
            ElseIf strOPLine(0).Contains("FP PIN") Then
                If AddUserFPs(allmsgs(i)) Then
                Else
                    Return False
                End If
            ElseIf strOPLine(0).Contains("OPLOG 9") Then
                If DeleteUsersByUserpin(allmsgs(i)) Then
                Else
                    Return False
                End If
            ElseIf strOPLine(0).Contains("OPLOG 13") Then
                If Not DeleteAllUsers() Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Function DeleteAllUsers() As Boolean
        Dim obj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        If ErrorOccured(obj, "") Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Takes one "USER PIN=" line and splits it into tab-separated fields. Column 1 is the name,
    ''' and the Passwd, Card, Grp and Pri fields are found by their prefix wherever they appear. The
    ''' user's password, card and group are saved for the matching employee, and the privilege is
    ''' saved separately when it differs. Device codes without an employee are skipped.
    ''' </summary>
    Function AddUsers(ByVal SerialNo As String, ByVal strData As String) As Boolean
        Dim Password As String = ""
        Dim Privilege As String = ""
        Dim CardNo As String = ""
        Dim GroupId As String = ""
        Dim TimeZone As String = ""
        Dim VerifyType As String = "9"
        Dim templateVal As New ArrayList

        strData = strData.Replace(vbLf, vbCrLf)
        Dim allmsgs() As String = strData.Split(vbCr)

        Dim i As Integer = 0
        Dim key As String
        Dim result As String

        Try
            For i = 0 To allmsgs.Length - 1


                ' Only the text before the first '=' is tested for "USER PIN", so a field value
                ' containing that text does not trigger a match.
                Dim Vals() As String = allmsgs(i).Split("="c)

                If Vals(0).Contains("USER PIN") Then
                    allmsgs(i) = allmsgs(i).Replace(vbTab, vbTab)

                    Dim LogdataCol() As String = allmsgs(i).Split(vbTab)

                    Dim objEmployee As New Data.Master.Employee

                    Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    objEmployee.DeviceCode = LogdataCol(0).Replace("USER PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    objEmployee.EmployeeName = Trim(LogdataCol(1).Replace("Name=", ""))

                    Dim ni As Integer = 0
                    Try
                        ' Fields are matched by content rather than by position, so their order on
                        ' the line does not matter. Fields containing "Vice" are deliberately
                        ' passed over.
                        While ni < LogdataCol.Length
                            If LogdataCol(ni).Contains("Passwd=") Then
                                Password = LogdataCol(ni).Replace("Passwd=", "")
                            ElseIf LogdataCol(ni).Contains("Vice") Then
                            ElseIf LogdataCol(ni).Contains("Card=") Then
                                CardNo = LogdataCol(ni).Replace("Card=", "")
                            ElseIf LogdataCol(ni).Contains("Grp=") Then
                                GroupId = LogdataCol(ni).Replace("Grp=", "")
                            ElseIf LogdataCol(ni).Contains("Pri=") Then
                                Privilege = LogdataCol(ni).Replace("Pri=", "")
                            End If
                            ni = ni + 1
                        End While
                    Catch ex As Exception
                    End Try

                    Dim intOldPrivilege As Integer = 0
                    Dim intNewPrivilege As Integer = 0
                    Dim EmployeeId As Integer = 0
                    Dim intDeviceType As Integer = 0

                    ' The privilege text is converted to an integer here. An empty or non-numeric
                    ' Pri makes the conversion throw, and the outer Catch returns False.
                    intDeviceType = Privilege

                    eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objEmployee.DeviceCode, 1, EmployeeId, objErrorObject, Privilege, intOldPrivilege, intNewPrivilege, "", 0)
                    If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData) Then
                        Return False
                    End If
                    ' EmployeeId 0 means no employee has this device code, and the line is skipped
                    ' without error.
                    If EmployeeId = 0 Then
                        Continue For
                    End If

                    objErrorObject = New Data.Common.ErrorObj

                    ' CInt(GroupId) throws when the line had no Grp field. The empty template list
                    ' and finger id -1 mark a save of user data without a fingerprint.
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, objEmployee.EmployeeName, Password, CardNo, CInt(GroupId), templateVal, TimeZone, VerifyType, objErrorObject, -1)

                    'For saving privilege
                    If intDeviceType <> CInt(Privilege) Then
                        Privilege = intDeviceType
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveEmployeePrivilege(EmployeeId, Privilege, objErrorObject)
                    End If
                    If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData) Then
                        Return False
                    End If

                End If

            Next
        Catch ex As Exception
            Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            objErrorObject.Message = "AddUser: " & ex.Message
            ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Takes one "FP PIN=" line whose fields sit at fixed positions: PIN, FID, Size, an ignored
    ''' column, and TMP. The template is saved for the matching employee under the given finger id,
    ''' with empty name, password and card and group 0. Device codes without an employee are
    ''' skipped.
    ''' </summary>
    Function AddUserFPs(ByVal strData As String) As Boolean
        Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim Password As String = ""
        Dim Privilege As String = ""
        Dim CardNo As String = ""
        Dim GroupId As Integer = 0
        Dim TimeZone As String = ""
        Dim Template As String = ""
        Dim TemplateSize As Integer = 0
        Dim VerifyType As String = "9"
        Dim Fid As String = ""


        strData = strData.Replace(vbLf, vbCrLf)
        Dim allmsgs() As String = strData.Split(vbCr)

        Dim i As Integer = 0
        Dim key As String
        Dim result As String

        Try
            For i = 0 To allmsgs.Length - 1

                Dim Vals() As String = allmsgs(i).Split("="c)

                If Vals(0).Contains("FP PIN") Then

                    Dim templateVal As New ArrayList

                    Dim objEmployee As New Data.Master.Employee

                    objErrorObject = New Data.Common.ErrorObj

                    allmsgs(i) = allmsgs(i).Replace(vbTab, vbTab)

                    Dim LogdataCol() As String

                    LogdataCol = allmsgs(i).Split(vbTab)

                    objEmployee.DeviceCode = LogdataCol(0).Replace("FP PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    Fid = LogdataCol(1).Replace("FID=", "")
                    ' The Size text is converted to an integer on assignment. A missing or
                    ' non-numeric size throws, and the Catch below returns False.
                    TemplateSize = LogdataCol(2).Replace("Size=", "")
                    ' The template size picks the verify type. For example Size=512 gives "9" and
                    ' Size=1200 gives "10".
                    If TemplateSize < 700 Then
                        VerifyType = "9"
                    Else
                        VerifyType = "10"
                    End If
                    Template = LogdataCol(4).Replace("TMP=", "")

                    templateVal.Add(Template)

                    Dim EmployeeId As Integer = 0

                    Dim intOldPrivilege As Integer = 0
                    Dim intNewPrivilege As Integer = 0
                    Dim intDeviceType As Integer = 0


                    eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objEmployee.DeviceCode, 1, EmployeeId, objErrorObject, 0, 0, 0, "", 0)
                    If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData) Then
                        Return False
                    End If
                    If EmployeeId = 0 Then
                        Continue For
                    End If

                    objErrorObject = New Data.Common.ErrorObj
                    Dim Name As String = ""

                    ' CInt(Fid) passes the finger index from the FID field. A non-numeric FID
                    ' throws and is logged by the Catch.
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, Name, Password, CardNo, GroupId, templateVal, TimeZone, VerifyType, objErrorObject, CInt(Fid))
                    If ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData) Then
                        Return False
                    End If

                End If

            Next
        Catch ex As Exception
            objErrorObject = New Data.Common.ErrorObj
            objErrorObject.Message = "AddUserFPs: " & ex.Message
            ErrorOccured(objErrorObject, allmsgs(i) & "/" & strData)
            Return False

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Handles an "OPLOG 9" line. Empty lines are skipped, and the employee code is read from the
    ''' fourth tab-separated column, then looked up.
    ''' </summary>
    Function DeleteUsersByUserpin(ByVal strData As String) As Boolean
        strData = strData.Replace(vbLf, vbCrLf)
        For Each strLine As String In strData.Split(vbCr)
            Dim OPLOG() As String
            OPLOG = strLine.Split(vbTab)
            ' Blank pieces produced by splitting on CR are skipped here, so only lines with text
            ' reach the column lookup.
            If OPLOG(0) <> "" Then
                Dim objErrorObject As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim EmployeeCode As String = Trim(OPLOG(3))
                Dim EmployeeId As Integer = 0
                Dim intDeviceType As Integer = 0
                Dim intOldPrivilege As Integer = 0
                Dim intNewPrivilege As Integer = 0

                eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(EmployeeCode, 1, EmployeeId, objErrorObject, 0, 0, 0, "", 0)

                objErrorObject = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                If ErrorOccured(objErrorObject, strLine & "/" & strData) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

End Class
