Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>
    ''' What the site's device endpoints and Global's background loop call. sSource names the
    ''' Settings.txt that DatabaseConnection already reads from the base directory, and URL the
    ''' site's address; the connection comes from DatabaseConnection either way.
    ''' </summary>
    Partial Public Class ServiceManagement
        ''' <summary>
        ''' Shared, so there is one value for the whole process, starting empty, which every request
        ''' and Global's loop see alike.
        ''' </summary>
        Public Shared CurrentPageURL As String = ""

        ''' <summary>
        ''' The caller must pass a dictionary that already exists, because it is filled in place and
        ''' not created here. Each key is the mode id as text. Assigning through the indexer
        ''' overwrites a key that is already there, so a repeated call refreshes the names instead
        ''' of throwing. There is no Try, so a database error goes straight to the caller. The
        ''' filled dictionary is what AddDeviceLogsForWebMonthwise passes on to ParseAttendanceLogs.
        ''' </summary>
        Public Shared Sub GetVerificationMode(ByRef dictVerifyMode As Dictionary(Of String, String), sSource As String, URL As String)
            For Each row As DataRow In DatabaseConnection.GetTable("SELECT VerificationModeId, VerificationModeName FROM VerificationModes").Rows
                dictVerifyMode(row(0).ToString()) = CStr(row(1))
            Next
        End Sub

        ''' <summary>
        ''' Only a pass-through: sSource and URL are not forwarded, and errors come back in objError
        ''' from MasterSettingsManagement.
        ''' </summary>
        Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, sSource As String, URL As String, IsLicenseDetails As Boolean)
            MasterSettingsManagement.GetMasterSettingsDetails(objMasterSettings, objError, IsLicenseDetails)
        End Sub

        ''' <summary>
        ''' Makes the same call with the same arguments as GetMasterSettingsDetails, so the two give
        ''' identical results.
        ''' </summary>
        Public Shared Sub GetMasterSettingsDetails1(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, sSource As String, URL As String, IsLicenseDetails As Boolean)
            MasterSettingsManagement.GetMasterSettingsDetails(objMasterSettings, objError, IsLicenseDetails)
        End Sub

#Region "Dumps of what devices push, for Global's loop"
        ''' <summary>
        ''' Kind decides which reader gets the row back later: "" is read by
        ''' GetDeviceTransactionDump and "MUAI" by GetMUAIDeviceTransactionDump. A row with any
        ''' other Kind is returned by neither of the readers here.
        ''' </summary>
        Public Shared Sub AddTransactionToDB(Name As String, Data As String, SettingsFile As String, URL As String, Kind As String)
            DatabaseConnection.Execute("INSERT INTO DeviceTransactionDump (DeviceTransactionName, DeviceTransactionData, Kind) VALUES (@Name, @Data, @Kind)", "@Name", Name, "@Data", Data, "@Kind", Kind)
        End Sub

        ''' <summary>
        ''' Works like AddTransactionToDB, with the same Kind split between GetDeviceUserDump ("")
        ''' and GetMUAIDeviceUserDump ("MUAI").
        ''' </summary>
        Public Shared Sub AddUsersToDB(Name As String, Data As String, SettingsFile As String, URL As String, Kind As String)
            DatabaseConnection.Execute("INSERT INTO DeviceUserDump (DeviceUserName, DeviceUserData, Kind) VALUES (@Name, @Data, @Kind)", "@Name", Name, "@Data", Data, "@Kind", Kind)
        End Sub

        ''' <summary>
        ''' The photo dump has no Kind column, so every photo lands in the one queue that
        ''' GetAttendancePhotoDump reads.
        ''' </summary>
        Public Shared Sub AddAttendancePhotoToDB(Name As String, Data As Byte(), SettingsFile As String, URL As String)
            DatabaseConnection.Execute("INSERT INTO AttendancePhotoDump (AttendancePhotoName, AttendancePhotoData) VALUES (@Name, @Data)", "@Name", Name, "@Data", Data)
        End Sub

        Private Shared Function Dump(sql As String, Kind As String) As DataSet
            Dim data As New DataSet()
            data.Tables.Add(DatabaseConnection.GetTable(sql, "@Kind", Kind))
            Return data
        End Function

        ''' <summary>
        ''' Rows come in ascending id order, so the loop can handle them in sequence and then remove
        ''' each one by id through DeleteTransaction.
        ''' </summary>
        Public Shared Sub GetDeviceTransactionDump(ByRef DeviceData As DataSet, sSource As String, URL As String)
            DeviceData = Dump("SELECT DeviceTransactionId, DeviceTransactionName, DeviceTransactionData FROM DeviceTransactionDump WHERE Kind=@Kind ORDER BY DeviceTransactionId", "")
        End Sub

        ''' <summary>
        ''' Same query as GetDeviceTransactionDump, but it reads only the rows stored with Kind
        ''' "MUAI".
        ''' </summary>
        Public Shared Sub GetMUAIDeviceTransactionDump(ByRef DeviceData As DataSet, sSource As String, URL As String)
            DeviceData = Dump("SELECT DeviceTransactionId, DeviceTransactionName, DeviceTransactionData FROM DeviceTransactionDump WHERE Kind=@Kind ORDER BY DeviceTransactionId", "MUAI")
        End Sub

        Public Shared Sub GetDeviceUserDump(ByRef UserData As DataSet, sSource As String, URL As String)
            UserData = Dump("SELECT DeviceUserId, DeviceUserName, DeviceUserData FROM DeviceUserDump WHERE Kind=@Kind ORDER BY DeviceUserId", "")
        End Sub

        ''' <summary>
        ''' Same query as GetDeviceUserDump, but it reads only the rows stored with Kind "MUAI".
        ''' </summary>
        Public Shared Sub GetMUAIDeviceUserDump(ByRef UserData As DataSet, sSource As String, URL As String)
            UserData = Dump("SELECT DeviceUserId, DeviceUserName, DeviceUserData FROM DeviceUserDump WHERE Kind=@Kind ORDER BY DeviceUserId", "MUAI")
        End Sub

        Public Shared Sub GetAttendancePhotoDump(ByRef PhotoData As DataSet, sSource As String, URL As String)
            PhotoData = Dump("SELECT AttendancePhotoId, AttendancePhotoName, AttendancePhotoData FROM AttendancePhotoDump WHERE @Kind='' ORDER BY AttendancePhotoId", "")
        End Sub

        ''' <summary>
        ''' Deleting an id that is already gone touches no rows and raises nothing, so repeating the
        ''' call after a retry does no harm.
        ''' </summary>
        Public Shared Sub DeleteTransaction(DeviceTransactionId As Integer, sSource As String, URL As String)
            DatabaseConnection.Execute("DELETE FROM DeviceTransactionDump WHERE DeviceTransactionId=@Id", "@Id", DeviceTransactionId)
        End Sub

        Public Shared Sub DeleteUser(DeviceUserId As Integer, sSource As String, URL As String)
            DatabaseConnection.Execute("DELETE FROM DeviceUserDump WHERE DeviceUserId=@Id", "@Id", DeviceUserId)
        End Sub

        Public Shared Sub DeleteAttendancePhoto(AttendancePhotoId As Integer, sSource As String, URL As String)
            DatabaseConnection.Execute("DELETE FROM AttendancePhotoDump WHERE AttendancePhotoId=@Id", "@Id", AttendancePhotoId)
        End Sub
#End Region

#Region "Devices and their activation"
        ''' <summary>
        ''' The master id arrives as text and is turned into a number with Val, which reads only the
        ''' leading numeric part. For example, "12" gives 12, and "" or "abc" gives 0. "12.6"
        ''' becomes 12.6 under Val and then 13 under CInt.
        ''' </summary>
        Public Shared Sub GetDeviceIdBySerialNumber(SerialNumber As String, ByRef DeviceId As Integer, ByRef objError As ErrorObj, sSource As String, URL As String, ByRef MasterId As Integer, ByRef FaceDeviceType As String, ByRef ActivationCode As String)
            Dim master As String = "0"
            DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, DeviceId, master, FaceDeviceType, objError, ActivationCode)
            MasterId = CInt(Val(master))
        End Sub

        ''' <summary>The activation code that a device with this serial number must carry to be served.</summary>
        Public Shared Sub GetActualDeviceActivationCode(SerialNumber As String, ByRef ActivationCode As String)
            ' The code depends only on the serial number plus a fixed text appended to it, so the
            ' expected code can be worked out again at any time without reading anything stored.
            ActivationCode = EncryptPassword.getEncryptedPassword(SerialNumber & "ENCRYPTION_KEY_PLACEHOLDER")
        End Sub

        ''' <summary>
        ''' Despite the name, the device is found by DeviceId; the serial number plays no part.
        ''' </summary>
        Public Shared Sub UpdateDeviceActivationCodeBySerialNumber(DeviceId As Integer, ActivationCode As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.UpdateDeviceActivationCodeByDeviceId(DeviceId, ActivationCode, objError)
        End Sub

        Public Shared Sub UpdateDeviceValidActivationStaus(SerialNumber As String, Status As String, sSource As String, URL As String)
            DeviceManagement.UpdateDeviceValidActivationStatus(SerialNumber, Status)
        End Sub

        ''' <summary>
        ''' TransactionStamp is ByRef, so whatever DeviceManagement leaves in it goes back to the
        ''' endpoint.
        ''' </summary>
        Public Shared Sub UpdateDeviceTransactionStampBySerialNumber(SerialNumber As String, ByRef TransactionStamp As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, TransactionStamp, objError)
        End Sub

        ''' <summary>
        ''' Works like the transaction stamp, for the operation stamp.
        ''' </summary>
        Public Shared Sub UpdateDeviceOpStampBySerialNumber(SerialNumber As String, ByRef OpStamp As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber, OpStamp, objError)
        End Sub

        ''' <summary>
        ''' Works like the transaction stamp, for the photo stamp.
        ''' </summary>
        Public Shared Sub UpdateDevicePhotoStampBySerialNumber(SerialNumber As String, ByRef PhotoStamp As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.UpdateDevicePhotoStampBySerialNumber(SerialNumber, PhotoStamp, objError)
        End Sub

        Public Shared Sub GetSlaveDeviceListByMaster(ByRef objDataView As DataView, DeviceId As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.GetSlaveDeviceListByMaster(objDataView, DeviceId, objError)
        End Sub

        ''' <summary>
        ''' CommandId is ByRef, so the id that DeviceManagement assigns reaches the caller.
        ''' </summary>
        Public Shared Sub AddDeviceCommand(SerialNumber As String, objCommand As DeviceCommand, CreationDate As String, ExecutionDate As String, ByRef objError As ErrorObj, sSource As String, URL As String, ByRef CommandId As Integer)
            DeviceManagement.AddDeviceCommand(SerialNumber, objCommand, CreationDate, ExecutionDate, objError, CommandId)
        End Sub

        Public Shared Sub AddDeviceOperationLogs(OperationCode As Integer, OperationTime As String, SerialNumber As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.AddDeviceOperationLogs(OperationCode, OperationTime, SerialNumber, objError)
        End Sub
#End Region

#Region "Punches and attendance photos"
        ''' <summary>Stores the punches of an ATTLOG push in their monthly tables, with their verification mode's name.</summary>
        Public Shared Sub AddDeviceLogsForWebMonthwise(DeviceId As Integer, ByRef strData As String, ByRef isDirty As Boolean, ByRef objError As ErrorObj, objParallelDatabaseDetails As ParallelDatabaseDetails, sSource As String, SerialNumber As String, URL As String, MasterId As Integer, ByRef dictVerifyMode As Dictionary(Of String, String))
            ' strData is parsed into one DeviceLogs per punch, and dictVerifyMode supplies the
            ' names of the verification modes.
            Try
                For Each objLog As DeviceLogs In DeviceManagement.ParseAttendanceLogs(DeviceId, strData, dictVerifyMode)
                    ' isDirty is only ever set to True here and never cleared, so the caller must
                    ' start it at False. A log that InsertLog reports as not inserted is neither
                    ' flagged nor sent to the parallel database.
                    If DeviceManagement.InsertLog(objLog) Then
                        isDirty = True
                        ' A punch is exported only after it has been stored, so the parallel
                        ' database gets the same punches that were kept here.
                        DeviceManagement.ExportToParallelDatabase(objParallelDatabaseDetails, objLog)
                    End If
                Next
            Catch ex As Exception
                ' An exception stops the loop partway through. Punches already inserted stay
                ' stored, and isDirty still reflects them.
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Keeps the photo on the punch of that employee code at that time.</summary>
        Public Shared Sub UpdateAttendancePhoto(objLog As DeviceLogs, Photo As Byte(), ByRef objError As ErrorObj, sSource As String, URL As String, objParallelDatabaseDetails As ParallelDatabaseDetails, ByRef dictVerifyMode As Dictionary(Of String, String))
            Try
                ' The parsed date picks the monthly table through DeviceLogsTable. A photo of a
                ' March punch, for example, is written into March's table.
                Dim logDate As Date = CDate(objLog.LogDateInString)
                ' The match is on device user id and the exact LogDate. If no punch matches, no
                ' rows change and no error is reported.
                DatabaseConnection.Execute("UPDATE " & DeviceManagement.DeviceLogsTable(logDate) & " SET AttendancePhoto=@Photo, FileName=@File WHERE UserId=@UserId AND LogDate=@LogDate",
                    "@Photo", Photo, "@File", objLog.FileName, "@UserId", objLog.DeviceEmpCode, "@LogDate", logDate)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Keeps the photo of somebody the device did not know.</summary>
        Public Shared Sub AddBlacklistedLogs(objLog As DeviceLogs, Photo As Byte(), ByRef objError As ErrorObj, sSource As String, URL As String)
            Try
                ' Unlike UpdateAttendancePhoto, this adds a new row instead of updating a punch,
                ' because there is no known user to match. Both dates are parsed from text with
                ' CDate, so an unreadable date ends up in objError.
                DatabaseConnection.Execute("INSERT INTO BlacklistedLogs (DeviceId, LogDate, DownloadDate, FileName, Photo) VALUES (@DeviceId, @LogDate, @Download, @File, @Photo)",
                    "@DeviceId", objLog.DeviceId, "@LogDate", CDate(objLog.LogDateInString), "@Download", CDate(objLog.DownloadDate), "@File", objLog.FileName, "@Photo", Photo)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
#End Region

#Region "Employees as the devices hold them"
        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(sSource As String, DeviceCode As String, UserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef EmployeeOptionsId As Integer, URL As String, DeviceId As String, MasterId As String, ByRef DeviceExpiryRule As String, ByRef DeviceExpiryRuleId As Integer)
            DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(DeviceCode, UserId, EmployeeId, objError, EmployeeOptionsId, DeviceId, MasterId, DeviceExpiryRule, DeviceExpiryRuleId)
        End Sub

        Public Shared Sub InsertToDeviceUsers(sSource As String, DeviceId As String, EmployeeId As Integer, UserGroup As String, ByRef objError As ErrorObj, URL As String)
            DeviceManagement.InsertIntoDeviceUsers(DeviceId, EmployeeId, UserGroup, objError)
        End Sub

        Public Shared Sub SaveEmployeePrivilege(EmployeeId As Integer, Privilege As String, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.SaveEmployeePrivilege(EmployeeId, Privilege, objError)
        End Sub

        ''' <summary>
        ''' As DeviceManagement.SaveEmployeeBioForWeb, with the user's expiry rule; a fingerprint
        ''' is also sent to the slave devices.
        ''' </summary>
        Public Shared Sub SaveEmployeeBioForWeb(sSource As String, EmployeeId As Integer, EmployeeName As String, Password As String, CardNumber As String, GroupId As Integer, Templates As ArrayList, Face As String, VerifyType As String, ByRef objError As ErrorObj, URL As String, objSlaves As DataView, DeviceCode As String, DeviceExpiryRule As String, DeviceExpiryStartDate As String, DeviceExpiryEndDate As String, FingerIndex As Integer)
            ' The face argument is passed as "". If the base save reports an error, the method
            ' returns before the expiry rule or the slaves are touched.
            DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, EmployeeName, Password, CardNumber, GroupId, Templates, "", VerifyType, objError, FingerIndex)
            If objError.Message <> "" Then Return
            Try
                ' FingerIndex -1 marks a save that carries no fingerprint, and only then is the
                ' expiry rule stored. Val turns a non-numeric rule into 0, and If(x, "") stores
                ' Nothing dates as "".
                If FingerIndex = -1 Then
                    DatabaseConnection.Execute("UPDATE Employees SET DeviceExpiryRule=@Rule, DeviceExpiryStartDate=@Start, DeviceExpiryEndDate=@End WHERE EmployeeId=@Id",
                        "@Rule", CInt(Val(DeviceExpiryRule)), "@Start", If(DeviceExpiryStartDate, ""), "@End", If(DeviceExpiryEndDate, ""), "@Id", EmployeeId)
                Else
                    For Each template As String In Templates
                        ' For example, DeviceCode "7", FingerIndex 3 and template "ABCD" give
                        ' "DATA FP PIN=7", "FID=3", "Size=4", "Valid=1" and "TMP=ABCD", separated
                        ' by tabs. Size is the length of the template text.
                        SendToSlaves(objSlaves, "Add Fingerprint", DeviceCode, "DATA FP PIN=" & DeviceCode & vbTab & "FID=" & FingerIndex & vbTab & "Size=" & template.Length & vbTab & "Valid=1" & vbTab & "TMP=" & template)
                    Next
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Faces from the device (kept encrypted, as given); also sent to the slave devices.</summary>
        Public Shared Sub SaveEmployeeFace(sSource As String, EmployeeId As Integer, Templates As List(Of BioDataBioTemplate), ByRef objError As ErrorObj, URL As String, objSlaves As DataView, DeviceCode As String)
            Try
                For Each bio As BioDataBioTemplate In Templates
                    ' The template is stored as received, still encrypted, while the slaves get
                    ' the decrypted text. That is why SIZE counts the decrypted characters.
                    DeviceManagement.SaveBio(EmployeeId, "Face", bio.BiodataIndex, bio.BiodataTemplate, bio.Version)
                    Dim face As String = Encryption64.Decrypt(bio.BiodataTemplate, "YOUR_ENCRYPTION_KEY")
                    SendToSlaves(objSlaves, "Add Face", DeviceCode, "DATA FACE PIN=" & DeviceCode & vbTab & "FID=" & bio.BiodataIndex & vbTab & "SIZE=" & face.Length & vbTab & "VALID=1" & vbTab & "TMP=" & face)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The photo face of an Android device (kept encrypted, as given); also sent to the slave devices.</summary>
        Public Shared Sub SaveEmployeeAndroidFace(sSource As String, EmployeeId As Integer, Templates As List(Of BioDataBioTemplate), ByRef objError As ErrorObj, URL As String, objSlaves As DataView, DeviceCode As String)
            Try
                For Each bio As BioDataBioTemplate In Templates
                    ' Stored the same way as in SaveEmployeeFace. What differs is the command: a
                    ' BIOPHOTO update with Type=9 instead of a FACE record.
                    DeviceManagement.SaveBio(EmployeeId, "Face", bio.BiodataIndex, bio.BiodataTemplate, bio.Version)
                    Dim photo As String = Encryption64.Decrypt(bio.BiodataTemplate, "YOUR_ENCRYPTION_KEY")
                    SendToSlaves(objSlaves, "Add Face", DeviceCode, "DATA UPDATE BIOPHOTO PIN=" & DeviceCode & vbTab & "Type=9" & vbTab & "Size=" & photo.Length & vbTab & "Content=" & photo)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Fingerprint and palm templates of the BIODATA form; also sent to the slave devices.</summary>
        Public Shared Sub SaveEmployeeBioData(sSource As String, EmployeeId As Integer, Templates As List(Of BioDataBioTemplate), ByRef objError As ErrorObj, URL As String, objSlaves As DataView, DeviceCode As String)
            Try
                For Each bio As BioDataBioTemplate In Templates
                    ' The template's own Biotype and Valid are kept, and the command title becomes
                    ' "Add " plus that type, for example "Add Palm".
                    DeviceManagement.SaveBio(EmployeeId, bio.Biotype, bio.BiodataIndex, bio.BiodataTemplate, bio.Version, bio.Valid)
                    ' The fields No, Duress, MinorVer and Format are always sent as 0. The rest
                    ' come from the template, and Tmp carries it exactly as received.
                    SendToSlaves(objSlaves, "Add " & bio.Biotype, DeviceCode, "DATA UPDATE BIODATA Pin=" & DeviceCode & vbTab & "No=0" & vbTab & "Index=" & bio.BiodataIndex & vbTab &
                        "Valid=" & bio.Valid & vbTab & "Duress=0" & vbTab & "Type=" & bio.BiodataType & vbTab & "MajorVer=" & bio.Version & vbTab & "MinorVer=0" & vbTab & "Format=0" & vbTab & "Tmp=" & bio.BiodataTemplate)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The user's photo from the device (Base64); also sent to the slave devices.</summary>
        Public Shared Sub SaveEmployeeBioPic(sSource As String, EmployeeId As Integer, Photo As String, ByRef objError As ErrorObj, URL As String, objSlaves As DataView, DeviceCode As String)
            Try
                ' Invalid Base64 throws a FormatException before anything is saved or sent, and
                ' the Catch turns it into objError.
                DatabaseConnection.Execute("UPDATE Employees SET BIOPhotoPic=@Photo WHERE EmployeeId=@Id", "@Photo", Convert.FromBase64String(Photo), "@Id", EmployeeId)
                ' Size is the length of the Base64 text, not of the stored bytes. For example,
                ' "QUJD" gives Size=4 while 3 bytes are stored.
                SendToSlaves(objSlaves, "Add User Pic", DeviceCode, "DATA UPDATE USERPIC PIN=" & DeviceCode & vbTab & "Size=" & Photo.Length & vbTab & "Content=" & Photo)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Queues the same data command for each slave device of the list.</summary>
        Private Shared Sub SendToSlaves(objSlaves As DataView, Type As String, DeviceCode As String, Command As String)
            ' Nothing means there are no slaves, so nothing is queued. An empty view queues
            ' nothing as well.
            If objSlaves Is Nothing Then Return
            For Each slave As DataRowView In objSlaves
                ' Each slave gets its own ErrorObj. What one slave's call reports stays with that
                ' call, and the loop goes on to the next slave.
                Dim objError As New ErrorObj
                ' Each command is the text "C:UniqueId:", then the data, then a line feed, with
                ' the creation time given to the minute. The literal 0 fills the ByRef CommandId
                ' slot, so the id that is assigned is not kept.
                DeviceManagement.AddDeviceCommand(CStr(slave("SerialNumber")), New DeviceCommand With {.Title = Type & " " & DeviceCode, .Type = Type,
                    .DeviceCommand = "C:UniqueId:" & Command & vbLf}, Now.ToString("yyyy-MM-dd HH:mm"), "1900-01-01", objError, 0)
            Next
        End Sub
#End Region
    End Class
End Namespace
