Imports System.Collections.Concurrent
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>Devices, their punches, users, templates and commands.</summary>
    Partial Public Class DeviceManagement
        ''' <summary>
        ''' Holds the monthly table names this process has already ensured; only the keys matter. A
        ''' concurrent dictionary is used because requests may add punches in parallel. The cache is
        ''' empty after a restart, so CREATE TABLE IF NOT EXISTS runs again once for each name.
        ''' </summary>
        Private Shared ReadOnly MadeTables As New ConcurrentDictionary(Of String, Boolean)

        ''' <summary>The monthly table DeviceLogs_M_YYYY that a punch at this time goes to, made when first used.</summary>
        Friend Shared Function DeviceLogsTable(logDate As Date) As String
            ' The month is not zero-padded, so month 3 gives "DeviceLogs_3_" followed by the
            ' four-digit year. Callers must build names the same way to reach the same table.
            Dim name As String = "DeviceLogs_" & logDate.Month & "_" & logDate.Year
            ' Two threads can both miss the cache and both run the CREATE. IF NOT EXISTS makes the
            ' second run harmless.
            If Not MadeTables.ContainsKey(name) Then
                ' The UNIQUE KEY over (DeviceId, UserId, LogDate) is what lets InsertLog's INSERT
                ' IGNORE drop a repeated punch. Removing it would let duplicates through.
                DatabaseConnection.Execute("CREATE TABLE IF NOT EXISTS " & name & " (" &
                    "DeviceLogId INT AUTO_INCREMENT PRIMARY KEY, DownloadDate DATETIME NULL, DeviceId INT NOT NULL, " &
                    "UserId VARCHAR(50) NOT NULL, LogDate DATETIME NOT NULL, Direction VARCHAR(20) NOT NULL DEFAULT '', " &
                    "WorkCode VARCHAR(20) NOT NULL DEFAULT '0', VerificationMode VARCHAR(50) NOT NULL DEFAULT '', " &
                    "IsApproved INT NOT NULL DEFAULT 0, BodyTemperature DECIMAL(6,2) NOT NULL DEFAULT 0, IsMaskOn INT NOT NULL DEFAULT 0, " &
                    "Latitude VARCHAR(30) NOT NULL DEFAULT '', Longitude VARCHAR(30) NOT NULL DEFAULT '', " &
                    "FileName VARCHAR(200) NOT NULL DEFAULT '', AttendancePhoto LONGBLOB NULL, LocationAddress VARCHAR(500) NOT NULL DEFAULT '', " &
                    "ApprovedBy VARCHAR(200) NOT NULL DEFAULT '', Remarks VARCHAR(500) NOT NULL DEFAULT '', " &
                    "UNIQUE KEY (DeviceId, UserId, LogDate))")
                MadeTables(name) = True
            End If
            Return name
        End Function

        ''' <summary>The monthly tables holding the punches from FromDate to ToDate, FromDate's month first.</summary>
        Friend Shared Iterator Function DeviceLogsTables(FromDate As Date, ToDate As Date) As IEnumerable(Of String)
            ' Starts on the first day of FromDate's month, so a mid-month FromDate still yields
            ' that month. The loop runs at least once, so even a ToDate earlier than FromDate
            ' yields one table. For example, day 20 of month 1 to day 5 of month 3 yields months
            ' 1, 2 and 3. Enumeration is lazy, and each table is created only when it is reached.
            Dim month As New Date(FromDate.Year, FromDate.Month, 1)
            Do
                Yield DeviceLogsTable(month)
                month = month.AddMonths(1)
            Loop While month <= ToDate
        End Function

        ''' <summary>Stores a punch in its monthly table; False when the same punch is already there.</summary>
        Friend Shared Function InsertLog(objLog As DeviceLogs) As Boolean
            ' CDate parses the stored string, and the month of the result picks both the table and
            ' the LogDate value.
            Dim logDate As Date = CDate(objLog.LogDateInString)
            ' When INSERT IGNORE hits the unique key, nothing is inserted, so a count of 0 means
            ' False. A blank DownloadDate becomes the current time, and a blank WorkCode becomes
            ' "0", matching the column default.
            Return DatabaseConnection.Execute("INSERT IGNORE INTO " & DeviceLogsTable(logDate) & " (DownloadDate, DeviceId, UserId, LogDate, Direction, WorkCode, VerificationMode) " &
                "VALUES (@Download, @DeviceId, @UserId, @LogDate, @Direction, @WorkCode, @Verify)",
                "@Download", If(objLog.DownloadDate = "", Now, CDate(objLog.DownloadDate)), "@DeviceId", objLog.DeviceId, "@UserId", objLog.DeviceEmpCode,
                "@LogDate", logDate, "@Direction", objLog.DeviceDirection, "@WorkCode", If(objLog.WorkCode = "", "0", objLog.WorkCode), "@Verify", objLog.VerifyModeName) > 0
        End Function

        ''' <summary>
        ''' The punches of an ATTLOG push: one a line, "PIN, time, status, verify mode, work code"
        ''' separated by tabs. Status 0, 3 and 4 are ins, the others outs.
        ''' </summary>
        Friend Shared Function ParseAttendanceLogs(DeviceId As Integer, strData As String, verifyModes As Dictionary(Of String, String)) As List(Of DeviceLogs)
            Dim logs As New List(Of DeviceLogs)
            ' Removing CR first lets both CRLF and LF payloads split into lines. A trailing
            ' newline leaves an empty line, which the next check skips.
            For Each line As String In strData.Replace(vbCr, "").Split(ChrW(10))
                Dim fields As String() = line.Split(ChrW(9))
                ' A line needs at least a PIN and a time; lines with a blank PIN are dropped.
                If fields.Length < 2 OrElse fields(0).Trim() = "" Then Continue For
                ' The time is rewritten as yyyy-MM-dd HH:mm:ss so that InsertLog and
                ' ExportToParallelDatabase can CDate it back. An unparsable time throws out of
                ' this function, and the whole batch is lost.
                Dim objLog As New DeviceLogs With {.DeviceId = DeviceId, .DeviceEmpCode = fields(0).Trim(),
                    .LogDateInString = CDate(fields(1)).ToString("yyyy-MM-dd HH:mm:ss"), .DownloadDate = Now.ToString("yyyy-MM-dd HH:mm:ss")}
                ' A missing status counts as "0", which is an in punch.
                Dim status As String = If(fields.Length > 2, fields(2).Trim(), "0")
                ' Val reads the leading number and gives 0 for text. For example, status "5" gives
                ' PunchDirectionId 5 and direction "out".
                objLog.PunchDirectionId = CInt(Val(status))
                objLog.DeviceDirection = If(status = "0" OrElse status = "3" OrElse status = "4", "in", "out")
                If fields.Length > 3 Then
                    objLog.VerifyMode = CInt(Val(fields(3)))
                    ' The verify mode is looked up by its number as text. An unknown mode leaves
                    ' VerifyModeName unset.
                    If verifyModes IsNot Nothing AndAlso verifyModes.ContainsKey(objLog.VerifyMode.ToString()) Then objLog.VerifyModeName = verifyModes(objLog.VerifyMode.ToString())
                End If
                ' A blank work code is left unset; InsertLog stores "0" in its place.
                If fields.Length > 4 AndAlso fields(4).Trim() <> "" Then objLog.WorkCode = fields(4).Trim()
                logs.Add(objLog)
            Next
            Return logs
        End Function

        Public Shared Sub AddDeviceLogsForWebMonthwise(DeviceId As Integer, ByRef strData As String, ByRef isDirty As Boolean, ByRef objError As ErrorObj, objParallelDatabaseDetails As ParallelDatabaseDetails, SerialNumber As String)
            Dim verifyModes As New Dictionary(Of String, String)
            ' Loads the verification mode names first so that each punch in strData can be named.
            ' The call then delegates with blank strings and 0 for the arguments this overload
            ' lacks.
            ServiceManagement.GetVerificationMode(verifyModes, "", "")
            ServiceManagement.AddDeviceLogsForWebMonthwise(DeviceId, strData, isDirty, objError, objParallelDatabaseDetails, "", SerialNumber, "", 0, verifyModes)
        End Sub

        Public Shared Sub AddDeviceLogs(ByRef objLog As DeviceLogs, ByRef objError As ErrorObj)
            Try
                ' The result of InsertLog is discarded, so a duplicate punch passes silently here,
                ' unlike in AddDeviceLogsForWeb.
                InsertLog(objLog)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Stores one punch; Message is "duplicate" when it was already stored.</summary>
        Public Shared Sub AddDeviceLogsForWeb(objLog As DeviceLogs, ByRef objError As ErrorObj)
            Try
                If Not InsertLog(objLog) Then objError.Message = "duplicate"
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Private Shared Function DeviceRow(SerialNumber As String) As DataRow
            ' Returns the first matching row, or Nothing when no device has this serial number.
            ' Callers use Nothing to report an unregistered device.
            Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM Devices WHERE SerialNumber=@SN", "@SN", SerialNumber)
            Return If(rows.Rows.Count = 0, Nothing, rows.Rows(0))
        End Function

        ''' <summary>
        ''' The device's id (0 when the serial number is unknown), its master flag, its face
        ''' device type and the activation code stored for it.
        ''' </summary>
        Public Shared Sub GetDeviceIdBySerialNumber(SerialNumber As String, ByRef DeviceId As Integer, ByRef MasterId As String, ByRef FaceDeviceType As String, ByRef objError As ErrorObj, ByRef ActivationCode As String)
            Try
                Dim row As DataRow = DeviceRow(SerialNumber)
                ' DeviceId is reset first, so an unknown serial number reads as 0 with no error
                ' message. The other outputs are left as the caller passed them.
                DeviceId = 0
                If row Is Nothing Then Return
                DeviceId = CInt(row("DeviceId"))
                MasterId = CStr(row("MasterId"))
                FaceDeviceType = CStr(row("FaceDeviceType"))
                ActivationCode = CStr(row("ActivationCode"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetDeviceDetailsById(ByRef objDevice As Device, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM Devices WHERE DeviceId=@Id", "@Id", objDevice.DeviceId)
                ' An unknown id leaves objDevice unchanged and sets no error. Only the listed
                ' columns are copied; ExportToParallelDatabase reads SerialNumber and DeviceSName
                ' from them.
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                objDevice.SerialNumber = CStr(row("SerialNumber"))
                objDevice.DeviceSName = CStr(row("DeviceSName"))
                objDevice.DeviceFName = CStr(row("DeviceFName"))
                objDevice.ConnectionType = CStr(row("ConnectionType"))
                objDevice.BaudRate = CStr(row("BaudRate"))
                objDevice.IpAddress = CStr(row("IpAddress"))
                objDevice.TimeZone = CStr(row("TimeZone"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber(SerialNumber As String, ByRef Stamp As String, ByRef TimeZone As String, ByRef OpStamp As String, ByRef PhotoStamp As String, ByRef objError As ErrorObj)
            Try
                Dim row As DataRow = DeviceRow(SerialNumber)
                If row Is Nothing Then
                    objError.Message = "Device " & SerialNumber & " is not registered."
                    Return
                End If
                Stamp = CStr(row("TransactionStamp"))
                OpStamp = CStr(row("OpStamp"))
                PhotoStamp = CStr(row("PhotoStamp"))
                ' An empty stored TimeZone keeps the value the caller passed in, so the caller's
                ' default still applies.
                If CStr(row("TimeZone")) <> "" Then TimeZone = CStr(row("TimeZone"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Sets one column of the device's row; an unknown serial number is an error.</summary>
        Private Shared Sub UpdateDevice(SerialNumber As String, column As String, value As Object, ByRef objError As ErrorObj)
            Try
                ' The column name goes into the SQL text, so only the fixed names passed by the
                ' wrappers below belong there. A zero count alone does not mean the device is
                ' unknown; DeviceRow then tells a missing device apart from an update that changed
                ' nothing.
                If DatabaseConnection.Execute("UPDATE Devices SET " & column & "=@Value WHERE SerialNumber=@SN", "@Value", value, "@SN", SerialNumber) = 0 AndAlso DeviceRow(SerialNumber) Is Nothing Then
                    objError.Message = "Device " & SerialNumber & " is not registered."
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateDeviceLastPingBySerialNumber(SerialNumber As String, ByRef LastPing As String, ByRef objError As ErrorObj)
            ' CDate runs before UpdateDevice's Try, so an unparsable LastPing throws to the caller
            ' instead of landing in objError.
            UpdateDevice(SerialNumber, "LastPing", CDate(LastPing), objError)
        End Sub

        Public Shared Sub UpdateDeviceTransactionStampBySerialNumber(SerialNumber As String, ByRef TransactionStamp As String, ByRef objError As ErrorObj)
            UpdateDevice(SerialNumber, "TransactionStamp", TransactionStamp, objError)
        End Sub

        Public Shared Sub UpdateDeviceOpStampBySerialNumber(SerialNumber As String, ByRef OpStamp As String, ByRef objError As ErrorObj)
            UpdateDevice(SerialNumber, "OpStamp", OpStamp, objError)
        End Sub

        Friend Shared Sub UpdateDevicePhotoStampBySerialNumber(SerialNumber As String, PhotoStamp As String, ByRef objError As ErrorObj)
            UpdateDevice(SerialNumber, "PhotoStamp", PhotoStamp, objError)
        End Sub

        Friend Shared Sub UpdateDeviceValidActivationStatus(SerialNumber As String, Status As String)
            ' Has no Try, so errors reach the caller. An unknown serial number updates nothing and
            ' is not reported.
            DatabaseConnection.Execute("UPDATE Devices SET ValidActivationStatus=@Status WHERE SerialNumber=@SN", "@Status", Status, "@SN", SerialNumber)
        End Sub

        Public Shared Sub UpdateDeviceActivationCodeByDeviceId(DeviceId As Integer, ActivationCode As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE Devices SET ActivationCode=@Code WHERE DeviceId=@Id", "@Code", ActivationCode, "@Id", DeviceId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>What the activation service is told about the device and the licence.</summary>
        Public Shared Sub CreateMetaDatatableForDeviceActivationService(ByRef CompData As DataTable, SerialNumber As String, objMasterSettings As MasterSettings)
            ' Adds columns only when they are missing, so repeated calls can collect rows in one
            ' table. Rows.Add fills by position, so the four values land in these columns only
            ' while the table holds just them, in this order.
            For Each column As String In {"SerialNumber", "LicenseKey", "ActivationCode", "ProductVersion"}
                If Not CompData.Columns.Contains(column) Then CompData.Columns.Add(column)
            Next
            ' The version sent is that of the assembly holding DeviceManagement.
            CompData.Rows.Add(SerialNumber, objMasterSettings.LiecenecKey, objMasterSettings.ActivationCode, GetType(DeviceManagement).Assembly.GetName().Version.ToString())
        End Sub

        Public Shared Sub AddDeviceOperationLogs(OperationCode As Integer, OperationTime As String, SerialNumber As String, ByRef objError As ErrorObj)
            Try
                ' CDate runs inside the Try, so an unparsable OperationTime ends in objError and
                ' no row is written.
                DatabaseConnection.Execute("INSERT INTO DeviceOperationLogs (SerialNumber, OperationCode, OperationTime) VALUES (@SN, @Code, @Time)",
                    "@SN", SerialNumber, "@Code", OperationCode, "@Time", CDate(OperationTime))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub AddDeviceErrorMessage(SerialNumber As String, Message As String, Data As String, ErrorTime As String, ByRef objError As ErrorObj)
            Try
                ' ErrorTime is stored as given. A Nothing serial number is stored as "".
                DatabaseConnection.Execute("INSERT INTO DeviceErrorMessages (SerialNumber, Message, Data, ErrorTime) VALUES (@SN, @Message, @Data, @Time)",
                    "@SN", If(SerialNumber, ""), "@Message", Message, "@Data", Data, "@Time", ErrorTime)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Queues a command for the device; CommandId is its id.</summary>
        Public Shared Sub AddDeviceCommand(SerialNumber As String, objCommand As DeviceCommand, CreationDate As String, ExecutionDate As String, ByRef objError As ErrorObj, ByRef CommandId As Integer, Optional Kind As String = "")
            Try
                ' LAST_INSERT_ID is per connection, so running it in the same batch as the INSERT
                ' yields this command's own id.
                Dim rows As DataTable = DatabaseConnection.GetTable("INSERT INTO DeviceCommands (SerialNumber, Title, Type, DeviceCommand, DeviceCommandFace, Kind, CreationDate) " &
                    "VALUES (@SN, @Title, @Type, @Command, @Face, @Kind, @Created); SELECT LAST_INSERT_ID()",
                    "@SN", SerialNumber, "@Title", objCommand.Title, "@Type", objCommand.Type, "@Command", objCommand.DeviceCommand,
                    "@Face", objCommand.DeviceCommandFace, "@Kind", Kind, "@Created", CDate(CreationDate))
                CommandId = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The device's pending commands, oldest first, at most MaxCount; they are marked "Sent".</summary>
        Public Shared Sub GetDeviceCommandsBySerialNumber(SerialNumber As String, ByRef DeviceCommands As ArrayList, ByRef objError As ErrorObj, Optional MaxCount As Integer = 1000)
            Try
                ' Ordering by id returns the oldest commands first. MaxCount is bound as the
                ' LIMIT.
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM DeviceCommands WHERE SerialNumber=@SN AND Status='Pending' ORDER BY DeviceCommandId LIMIT @Max", "@SN", SerialNumber, "@Max", MaxCount)
                For Each row As DataRow In rows.Rows
                    DeviceCommands.Add(New DeviceCommand With {.DeviceCommandId = CInt(row("DeviceCommandId")), .Title = CStr(row("Title")), .Type = CStr(row("Type")),
                        .DeviceCommand = CStr(row("DeviceCommand")), .DeviceCommandFace = If(IsDBNull(row("DeviceCommandFace")), "", CStr(row("DeviceCommandFace"))),
                        .CreationDate = CDate(row("CreationDate")).ToString("yyyy-MM-dd HH:mm:ss")})
                    ' Each command is marked Sent right after it is read, before the device runs
                    ' it, and ExecutionDate holds the send time until UpdateDeviceCommandStatus
                    ' overwrites it. A failure partway leaves the earlier commands marked and in
                    ' DeviceCommands, and the rest still Pending.
                    DatabaseConnection.Execute("UPDATE DeviceCommands SET Status='Sent', ExecutionDate=@Now WHERE DeviceCommandId=@Id", "@Now", Now, "@Id", row("DeviceCommandId"))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateDeviceCommandStatus(DeviceCommandId As Integer, Status As String, ExecutionDate As String, ByRef objError As ErrorObj)
            Try
                ' CDate runs inside the Try, so a bad ExecutionDate leaves the command's status
                ' unchanged and is reported in objError.
                DatabaseConnection.Execute("UPDATE DeviceCommands SET Status=@Status, ExecutionDate=@Date WHERE DeviceCommandId=@Id", "@Status", Status, "@Date", CDate(ExecutionDate), "@Id", DeviceCommandId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The devices whose master is this device: SerialNumber, FaceDeviceType, DeviceId.</summary>
        Public Shared Sub GetSlaveDeviceListByMaster(ByRef objDataView As DataView, DeviceId As String, ByRef objError As ErrorObj)
            Try
                ' DeviceId<>@Id leaves out a device that names itself as its own master. Val turns
                ' a non-numeric DeviceId into 0.
                objDataView = DatabaseConnection.GetTable("SELECT SerialNumber, FaceDeviceType, DeviceId FROM Devices WHERE MasterDeviceId=@Id AND DeviceId<>@Id", "@Id", CInt(Val(DeviceId))).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub InsertIntoDeviceUsers(DeviceId As String, EmployeeId As Integer, UserGroup As String, ByRef objError As ErrorObj)
            Try
                ' A repeat that hits a unique key only updates the group. A Nothing group is
                ' stored as "0".
                DatabaseConnection.Execute("INSERT INTO DeviceUsers (DeviceId, EmployeeId, UserGroup) VALUES (@DeviceId, @EmployeeId, @Group) ON DUPLICATE KEY UPDATE UserGroup=@Group",
                    "@DeviceId", CInt(Val(DeviceId)), "@EmployeeId", EmployeeId, "@Group", If(UserGroup, "0"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Finds the employee whose code in the device this is, making one when there is none:
        ''' EmployeeId, and the stored privilege and device expiry rule.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(DeviceCode As String, UserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef EmployeeOptionsId As Integer, DeviceId As String, MasterId As String, ByRef DeviceExpiryRule As String, ByRef DeviceExpiryRuleId As Integer)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, Privilege, DeviceExpiryRule FROM Employees WHERE EmployeeCodeInDevice=@Code", "@Code", DeviceCode)
                ' An unknown, non-empty code creates an employee that uses the code as its
                ' employee code, name and device code, with the incoming EmployeeOptionsId as its
                ' privilege. The employee is then read back. An empty unknown code returns with
                ' all outputs unchanged.
                If rows.Rows.Count = 0 AndAlso DeviceCode <> "" Then
                    DatabaseConnection.Execute("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, Privilege, DOJ) VALUES (@Code, @Code, @Code, @Privilege, CURDATE())",
                        "@Code", DeviceCode, "@Privilege", EmployeeOptionsId.ToString())
                    rows = DatabaseConnection.GetTable("SELECT EmployeeId, Privilege, DeviceExpiryRule FROM Employees WHERE EmployeeCodeInDevice=@Code", "@Code", DeviceCode)
                End If
                If rows.Rows.Count = 0 Then Return
                EmployeeId = CInt(rows.Rows(0)("EmployeeId"))
                ' The stored privilege is read with Val, so only its leading number counts. This
                ' replaces the EmployeeOptionsId the caller passed in.
                EmployeeOptionsId = CInt(Val(rows.Rows(0)("Privilege")))
                DeviceExpiryRuleId = CInt(rows.Rows(0)("DeviceExpiryRule"))
                DeviceExpiryRule = DeviceExpiryRuleId.ToString()
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(sSource As String, DeviceCode As String, UserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef EmployeeOptionsId As Integer, URL As String, DeviceId As String, MasterId As String, ByRef DeviceExpiryRule As String, ByRef DeviceExpiryRuleId As Integer)
            ' This overload ignores sSource and URL and answers like the shorter one.
            getEmployeeIdbyDeviceCodeForWeb(DeviceCode, UserId, EmployeeId, objError, EmployeeOptionsId, DeviceId, MasterId, DeviceExpiryRule, DeviceExpiryRuleId)
        End Sub

        ''' <summary>
        ''' With FingerIndex -1 stores the user as the device holds it (name when given,
        ''' password, card, group); otherwise the fingerprint template at that index.
        ''' </summary>
        Public Shared Sub SaveEmployeeBioForWeb(EmployeeId As Integer, EmployeeName As String, Password As String, CardNumber As String, GroupId As Integer, Templates As ArrayList, TimeZone As String, VerifyType As String, ByRef objError As ErrorObj, FingerIndex As Integer)
            Try
                ' FingerIndex -1 selects the user record. IF(@Name='') keeps the stored name when
                ' no name is given.
                If FingerIndex = -1 Then
                    DatabaseConnection.Execute("UPDATE Employees SET EmployeeName=IF(@Name='', EmployeeName, @Name), EmployeeDevicePassword=@Password, EmployeeRFIDNumber=@Card, EmployeeDeviceGroup=@Group WHERE EmployeeId=@Id",
                        "@Name", If(EmployeeName, ""), "@Password", If(Password, ""), "@Card", If(CardNumber, ""), "@Group", GroupId.ToString(), "@Id", EmployeeId)
                Else
                    ' Every template in the list is saved under the same FingerIndex.
                    For Each template As String In Templates
                        SaveBio(EmployeeId, "Fingerprint", FingerIndex, template, VerifyType)
                    Next
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>A face terminal's user: name, card and its face (index FaceIndex).</summary>
        Public Shared Sub SaveEmployeeBioForWebMUAIDevice(EmployeeId As Integer, EmployeeName As String, CardNumber As String, Face As String, FaceIndex As String, Version As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE Employees SET EmployeeName=IF(@Name='', EmployeeName, @Name), EmployeeRFIDNumber=@Card WHERE EmployeeId=@Id",
                    "@Name", If(EmployeeName, ""), "@Card", If(CardNumber, ""), "@Id", EmployeeId)
                ' A blank Face skips the face save. A non-numeric FaceIndex makes CInt throw,
                ' which ends in objError after the name and card are already updated.
                If Face <> "" Then SaveBio(EmployeeId, "Face", CInt(FaceIndex), Face, Version)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Friend Shared Sub SaveBio(EmployeeId As Integer, BioType As String, BioId As Integer, Bio As String, Version As String, Optional Valid As Integer = 1)
            ' An existing row for the same key gets its Bio, version and Valid replaced. There is
            ' no Try here, so callers' Try blocks catch errors. A Nothing version is stored as "".
            DatabaseConnection.Execute("INSERT INTO EmployeeBio (EmployeeId, BioType, BioId, Bio, BioVersion, Valid) VALUES (@Id, @Type, @BioId, @Bio, @Version, @Valid) " &
                "ON DUPLICATE KEY UPDATE Bio=@Bio, BioVersion=@Version, Valid=@Valid",
                "@Id", EmployeeId, "@Type", BioType, "@BioId", BioId, "@Bio", Bio, "@Version", If(Version, ""), "@Valid", Valid)
        End Sub

        Public Shared Sub SaveEmployeePrivilege(EmployeeId As Integer, Privilege As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE Employees SET Privilege=@Privilege WHERE EmployeeId=@Id", "@Privilege", Privilege, "@Id", EmployeeId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The photo enrolled for the employee with this code in the device, and the employee's name.</summary>
        Public Shared Sub GetEmployeeBioPicByEmployeeDeviceCode(DeviceCode As String, ByRef Description As String, ByRef objError As ErrorObj, ByRef BioImage As Byte())
            Try
                ' Takes the first employee with this device code. No match leaves both outputs
                ' unchanged, and a NULL photo leaves BioImage as the caller passed it.
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeName, BIOPhotoPic FROM Employees WHERE EmployeeCodeInDevice=@Code", "@Code", DeviceCode)
                If rows.Rows.Count = 0 Then Return
                Description = CStr(rows.Rows(0)("EmployeeName"))
                If Not IsDBNull(rows.Rows(0)("BIOPhotoPic")) Then BioImage = CType(rows.Rows(0)("BIOPhotoPic"), Byte())
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
