' Exposes SOAP web methods that check a caller's user name and password, resolve a device by its
' serial number, and queue text commands for that device through
' DeviceManagement.AddDeviceCommand. Two methods only read data back: GetCommandStatus returns a
' queued command's status, and GetTransactionsLog returns punch logs. Every public method follows
' the same order: encrypt the password, call CheckAuthorisedUser, look up the device, then call an
' ExecuteDeviceCommands_ helper. The helper builds the command string, queues it for the device,
' and, when its MasterId argument is "1", queues the same command for each slave of that device. A
' new ErrorObj is created before each step, so only the last step's Message decides the "success"
' or "failure" text. Command ids come back to the caller through ByRef parameters.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Xml
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' The attributes publish the class as an ASMX SOAP endpoint. For each WebMethod, ByRef parameters
''' become extra response elements that the client proxy reads back next to the string return value.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class WebAPIService : Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Adds one user record to one device. MUAI-type devices get the semicolon form. Other devices
    ''' get the DATA USER text with privilege "0", group "1" and expiry rule "0". No stored
    ''' biometrics are sent. The return value is one of "success", "failure", "Device Not Exists",
    ''' "Unathorised User" or the authorisation error text.
    ''' </summary>
    <WebMethod()> _
    Public Function AddEmployee(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal SerialNumber As String, _
                                ByVal UserName As String, _
                                ByVal UserPassword As String, ByRef CommandId As Integer) As String
        ' Setting an Integer to Nothing makes it 0. CommandId is therefore 0 on every early
        ' return, such as an unauthorised user or an unknown serial number.
        CommandId = Nothing
        ' CheckAuthorisedUser receives only the encrypted form. This line must stay ahead of that
        ' call, because the comparison uses whatever getEncryptedPassword produces.
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' The last argument is the constant 0 here. AddEmployeeByCompanyShortName passes a
        ' variable in this slot and forwards its value to the employee lookup.
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        ' A non-empty Message means the authorisation check itself failed. That text is returned
        ' to the caller as it is, before the authorised flag is tested.
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                ' A new error object is created before each later step, so that step's Message is
                ' read alone, without any error left over from an earlier call.
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                ' Fills intDeviceId, strDeviceId and strMasterId from SerialNumber. strMasterId is
                ' then tested for "MUAI" and passed on as the device-type string. strDeviceId is
                ' passed to the helpers in their MasterId slot, where only the text "1" makes them
                ' copy the command to slave devices.
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                ' An id of 0 means no device matched the serial number, and the method returns
                ' "Device Not Exists".
                If intDeviceId <> 0 Then
                    ' When the device type contains "MUAI", the user is sent as Base64 fields
                    ' separated by semicolons instead of the tab-separated DATA USER line.
                    If strMasterId.Contains("MUAI") Then
                        ' An empty table gives the MUAI command no face part, so only the PIN,
                        ' name, card and "0" fields are sent.
                        Dim objMAIFACEdatatable = New DataTable
                        objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        ' This helper keeps its own error object and never writes objErr, so
                        ' objErr keeps the new object from two lines up and the method returns
                        ' "success". An empty literal is passed for CommandIds, so the comma list
                        ' is thrown away. Only the first command id comes back, through CommandId.
                        ExecuteDeviceCommands_AddUserToMAIDevice(Trim(EmployeeCode), Trim(EmployeeName), CardNumber, SerialNumber, intDeviceId, strDeviceId, CommandId, "", objMAIFACEdatatable)

                    Else

                        Dim strPrivilage As String = ""
                        Dim strUserExpiryDate_Start = ""
                        Dim strUserExpiryDate_End = ""
                        objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        ' Assigning 0 to a String stores "0". The value goes into the helper's
                        ' DeviceExpiryRule slot; the literal "0" before it is the privilege.
                        ' Because the rule is "0", the helper appends only Expires=0 and never
                        ' reads the two expiry strings set below.
                        strPrivilage = 0
                        strUserExpiryDate_Start = "2000-01-01"
                        strUserExpiryDate_End = "2025-01-01"
                        ' Argument order: PIN, name, privilege, password (empty), card, group "1",
                        ' expiry rule, start, end, serial, device id, master flag. CommandId
                        ' receives the id of the command queued for this device.
                        ExecuteDeviceCommands_AddUser(EmployeeCode, EmployeeName, "0", "", CardNumber, "1", strPrivilage, strUserExpiryDate_Start, strUserExpiryDate_End, SerialNumber, intDeviceId, strDeviceId, CommandId, "", objErr)
                    End If

                    ' objErr now holds the result of the last AddDeviceCommand call, or of the
                    ' slave-list lookup when the helper copied the command to slaves.
                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If

                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
    ''' <summary>
    ''' Queues one delete command for EmployeeCode on the device, using the same
    ''' authorise-then-resolve order as AddEmployee. CommandId is a String here. VB converts it to
    ''' and from the helper's Integer ByRef parameter, so the caller gets the id as text, for
    ''' example "37", or "0" when nothing was queued.
    ''' </summary>
    <WebMethod()> _
    Public Function DeleteUser(ByVal APIKey As String, _
                               ByVal EmployeeCode As String, _
                               ByVal SerialNumber As String, _
                               ByVal UserName As String, _
                               ByVal UserPassword As String, ByRef CommandId As String) As String
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        ' Assigning 0 to the String makes it "0". Every early return, such as an unauthorised user
        ' or an unknown device, leaves this value.
        CommandId = 0
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    ' strMasterId fills the helper's FaceDeviceType slot. A type containing "MUAI"
                    ' gets the Base64 delete form; every other type gets the DATA DEL_USER text
                    ' line. The empty literal for CommandIds means slave ids are not returned.
                    ExecuteDeviceCommands_DeleteUser(EmployeeCode, SerialNumber, intDeviceId, strDeviceId, strMasterId, CommandId, "", objErr)
                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If
                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
    ''' <summary>
    ''' Changes whether an existing device user can use the device. Both directions rewrite the
    ''' user's PIN, name and group, and IsBlock only picks the group value. Slave copies are queued
    ''' when the master flag is "1", but only the master's id reaches CommandId.
    ''' </summary>
    <WebMethod()> _
    Public Function BlockUnblockUser(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal SerialNumber As String, ByVal IsBlock As Boolean, _
                                ByVal UserName As String, _
                                ByVal UserPassword As String, ByRef CommandId As String) As String
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        CommandId = 0
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                ' Unlike AddEmployee, this method has no MUAI branch, so every device type
                ' receives the DATA UPDATE USERINFO text form.
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    ' This helper takes CommandId directly and builds no comma-separated list, so
                    ' there is no CommandIds output to discard.
                    ExecuteDeviceCommands_BlockUnBlockUser(EmployeeCode, EmployeeName, SerialNumber, IsBlock, intDeviceId, strDeviceId, CommandId, objErr)
                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If
                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
    ''' <summary>
    ''' Looks up the stored status of a command queued earlier. No device lookup is made, so any
    ''' command id can be queried by any authorised user. The status text is returned unchanged when
    ''' one exists.
    ''' </summary>
    <WebMethod()> _
    Public Function GetCommandStatus(ByRef CommandId As String, ByVal UserName As String, ByVal UserPassword As String) As String
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim strCommandStatus As String = ""
        Dim bflagIsUserAuthorised = False
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' An empty strCommandStatus after a lookup without error means the id is unknown,
                ' and the method returns "Command Id Not Exists".
                eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.GetDeviceCommandStatus(CommandId, strCommandStatus, objErr)
                If objErr.Message = "" Then
                    If strCommandStatus <> "" Then
                        Return strCommandStatus
                    Else
                        Return "Command Id Not Exists"
                    End If
                Else
                    ' A lookup error returns the plain text "failure". The Message itself is not
                    ' passed on, unlike the authorisation error above.
                    Return "failure"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function

    ''' <summary>
    ''' Returns punch logs for one device between two times. The dates are validated before
    ''' authentication, so a malformed date is reported even to callers with wrong credentials. On
    ''' success strDataList holds one tab-separated line per punch and the return value is "Logs
    ''' Count:" followed by the row count.
    ''' </summary>
    <WebMethod()> _
    Public Function GetTransactionsLog(ByVal FromDateTime As String, ByVal ToDateTime As String, ByVal SerialNumber As String, _
                                       ByVal UserName As String, ByVal UserPassword As String, _
                                       ByRef strDataList As String) As String
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim strResult As String = ""
        Dim bflagIsUserAuthorised = False
        Try
            ' Assigning a String to a Date uses VB's implicit conversion under the current
            ' culture. Text that cannot be parsed is caught and returned inside a message that
            ' shows the expected layout.
            Dim dtFromdate As Date = FromDateTime
            ' Rewriting to yyyy-MM-dd HH:mm drops the seconds, so GetPunchLogs receives minute
            ' precision. A To time of 10:15:59 is sent as 10:15.
            FromDateTime = dtFromdate.ToString("yyyy-MM-dd HH:mm")
        Catch ex As Exception
            Return "FromDate (" & FromDateTime & ") is not valid date format(yyyy-MM-dd HH:mm)."
        End Try
        Try
            Dim dtTodate As Date = ToDateTime
            ToDateTime = dtTodate.ToString("yyyy-MM-dd HH:mm")
        Catch ex As Exception
            Return "ToDate (" & ToDateTime & ") is not valid date format(yyyy-MM-dd HH:mm)."
        End Try
        Try
            ' The check runs on the normalised values, so equal From and To values pass. Any
            ' exception here is swallowed and processing continues.
            If Convert.ToDateTime(FromDateTime) > Convert.ToDateTime(ToDateTime) Then
                Return "FromDateTime (" & FromDateTime & ") should be less than ToDateTime(" & ToDateTime & ")."
            End If
        Catch ex As Exception
        End Try
        ' Encryption comes after the date checks, because a bad date returns earlier and never
        ' uses the password.
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim dtDeviceLogs As New DataSet
                ' GetPunchLogs fills the DataSet for this serial number and range. Only its first
                ' table is read below.
                eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.GetPunchLogs(SerialNumber, FromDateTime, ToDateTime, dtDeviceLogs, objErr)
                ' When the first table has no rows, execution falls through to the final Return.
                ' The result is an empty string, and strDataList keeps whatever the caller sent.
                If dtDeviceLogs.Tables(0).Rows.Count > 0 Then
                    Dim sbLogs As New StringBuilder
                    Dim dtMain As DataTable = dtDeviceLogs.Tables(0)
                    ' DefaultView.ToTable copies the rows, in the view's current order, into a new
                    ' table before formatting.
                    dtMain = dtMain.DefaultView.ToTable
                    For i = 0 To dtMain.Rows.Count - 1
                        ' Each line is UserId, LogDate and Direction separated by tabs. LogDate is
                        ' turned into text, parsed again by CDate and written with seconds,
                        ' whatever form the column held. A row with UserId 1001 at 09:05:07 and
                        ' Direction "in" becomes 1001, tab, the date with 09:05:07, tab, in.
                        Dim strLog As String = dtMain.Rows(i).Item("UserId").ToString & Chr(9) & _
                            CDate(dtMain.Rows(i).Item("LogDate").ToString).ToString("yyyy-MM-dd HH:mm:ss") & Chr(9) & _
                            dtMain.Rows(i).Item("Direction").ToString
                        ' AppendLine ends every line with Environment.NewLine, including the last,
                        ' so callers splitting on line breaks get one trailing empty entry.
                        sbLogs.AppendLine(strLog)
                    Next
                    strDataList = sbLogs.ToString()
                    ' The count is taken from the copied table, so it always equals the number of
                    ' lines written to strDataList.
                    Return "Logs Count:" & dtMain.Rows.Count.ToString
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
        ' Reached only on the authorised path when no rows came back; strResult is still empty at
        ' this point.
        Return strResult
    End Function


    ''' <summary>
    ''' Like AddEmployee, but it first resolves the employee from EmployeeCode and CompanyCode so
    ''' that stored biometrics can go with the user record. MUAI devices get the face row with BioId
    ''' 121. Other devices get the DATA USER record with the given group, then one command per
    ''' stored fingerprint. CommandId ends as the id of the last command queued.
    ''' </summary>
    <WebMethod()> _
      Public Function AddEmployeeByCompanyShortName(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal GroupId As String, ByVal CompanyCode As String, ByVal SerialNumber As String, _
                                  ByVal UserName As String, _
                                  ByVal UserPassword As String, ByRef CommandId As Integer) As String
        ' Integer Nothing is 0, the CommandId every early return leaves behind.
        CommandId = Nothing
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim intEmployeeId As Integer = 0
        Dim intCompanyId As Integer = 0
        Dim intGroupId As Integer = 0
        ' Passed to CheckAuthorisedUser in the slot where the other methods pass 0, then forwarded
        ' to getEmployeeIdbyDeviceCodeForWebAPI.
        Dim intCheckDeviceCodeUniqueInCompany As Integer = 0
        ' The value intCheckDeviceCodeUniqueInCompany holds after this call is what the employee
        ' lookup below receives.
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, intCheckDeviceCodeUniqueInCompany)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                ' Examples of how GroupId becomes a number: "" becomes "1" here; text CInt cannot
                ' convert, such as "A", becomes 1 in the Catch; "5" gives 5. CInt rounds decimals,
                ' so "2.6" gives 3.
                If GroupId = "" Then
                    GroupId = "1"
                End If
                Try
                    intGroupId = CInt(GroupId)
                Catch ex As Exception
                    intGroupId = 1
                End Try
                ' Fills intEmployeeId and intCompanyId for the code and company. Its error object
                ' is replaced on the next line, so a failed lookup does not stop the request.
                ' intEmployeeId then stays 0, and the biometric filters below use EmployeeId 0.
                eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeIdbyDeviceCodeForWebAPI(EmployeeCode, CompanyCode, intCheckDeviceCodeUniqueInCompany, intEmployeeId, objErr, -1, intGroupId, EmployeeName, intCompanyId)
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                ' The device is looked up after the employee, so the employee lookup has already
                ' run even when the serial number is unknown.
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    If strMasterId.Contains("MUAI") Then
                        objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        Dim objMAIFACEdatatable = New DataTable
                        Dim objMAIFACEdataview As New DataView
                        ' A failure while reading the face row is swallowed, and the user is still
                        ' queued without face data.
                        Try
                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            Dim strBioFilterExp As String = ""
                            ' For employee 42 these two lines build " EmployeeId in (42) and
                            ' BioType = 'Face' and BioId=121 ". Only a face row with that BioId is
                            ' sent to MUAI devices.
                            strBioFilterExp = " EmployeeId in (" & intEmployeeId.ToString & ")"
                            strBioFilterExp = strBioFilterExp & " and BioType = '" & "Face" & "'" & " and BioId=121 "
                            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioWithFilterExperession(objMAIFACEdataview, strBioFilterExp, objErr)
                            objMAIFACEdatatable = objMAIFACEdataview.ToTable
                        Catch ex As Exception
                        End Try
                        objMAIFACEdatatable.Dispose()
                        ' Code and name are trimmed, but the card number is passed exactly as the
                        ' caller sent it.
                        ExecuteDeviceCommands_AddUserToMAIDevice(Trim(EmployeeCode), Trim(EmployeeName), CardNumber, SerialNumber, intDeviceId, strDeviceId, CommandId, "", objMAIFACEdatatable)
                    Else
                        Dim strPrivilage As String = ""
                        Dim strUserExpiryDate_Start = ""
                        Dim strUserExpiryDate_End = ""
                        objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        strPrivilage = 0
                        strUserExpiryDate_Start = "2000-01-01"
                        strUserExpiryDate_End = "2025-01-01"
                        ' Same argument layout as in AddEmployee, but the group comes from
                        ' intGroupId, and the privilege "0" again fills the expiry-rule slot, so
                        ' only Expires=0 is sent.
                        ExecuteDeviceCommands_AddUser(EmployeeCode, EmployeeName, "0", "", CardNumber, intGroupId.ToString, strPrivilage, strUserExpiryDate_Start, strUserExpiryDate_End, SerialNumber, intDeviceId, strDeviceId, CommandId, "", objErr)
                        ' Fingerprints are queued only after the user command was accepted, so a
                        ' device does not receive templates for a user whose record failed to
                        ' queue.
                        If objErr.Message = "" Then
                            ' For fingerprint
                            Try
                                Dim objFingerPrintView As New DataView
                                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                Dim strBioFilterExp As String = ""
                                strBioFilterExp = " EmployeeId in (" & intEmployeeId.ToString & ")"
                                ' Matches every stored fingerprint of the employee, whatever its
                                ' BioId, so all stored fingers are sent.
                                strBioFilterExp = strBioFilterExp & " and BioType = '" & "Fingerprint" & "'"
                                eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioWithFilterExperession(objFingerPrintView, strBioFilterExp, objErr)
                                ' One command per fingerprint row. Each call writes CommandId, so
                                ' the caller gets the id of the last fingerprint queued, or the
                                ' user command's id when none exist.
                                For Each drFingerPrintView As DataRowView In objFingerPrintView
                                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                    Dim strBioId As String = ""
                                    Dim strBioFingerPrint As String = ""
                                    Dim strBioFingerPrintVersion As String
                                    ' Column values are converted to String implicitly. BioId
                                    ' becomes the FID field, Bio the template and BioVersion the
                                    ' version text.
                                    strBioId = drFingerPrintView.Item("BioId")
                                    strBioFingerPrint = drFingerPrintView.Item("Bio")
                                    strBioFingerPrintVersion = drFingerPrintView.Item("BioVersion")
                                    ' strMasterId fills the FaceDeviceType slot; "Android" selects
                                    ' the BIODATA layout and every other value the FP layout.
                                    ExecuteDeviceCommands_AddUserFingerPrint(Trim(EmployeeCode), strBioId, strBioFingerPrint, strMasterId, strBioFingerPrintVersion, SerialNumber, intDeviceId, strDeviceId, CommandId, "", objErr)
                                Next
                            Catch ex As Exception
                            End Try

                        End If
                    End If

                    ' objErr holds the result of the last step run: the user command, or the last
                    ' fingerprint command. An exception in the fingerprint block leaves the last
                    ' new object, which reads as success.
                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If

                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
    ''' <summary>
    ''' Takes a JSON array of objects carrying EmployeeCode and queues a user set-up on one device
    ''' for each entry. Known employees get their stored record, photo, fingerprints, palms and
    ''' faces; unknown codes get a bare record named after the code. CommandIds collects every
    ''' queued id with a trailing comma, for example "15,16,17,". The method returns "success" once
    ''' the device exists, whatever happened to single employees.
    ''' </summary>
    <WebMethod()> _
    Public Function AddMultipleEmployees(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, _
                                         ByVal SerialNumber As String, ByVal UserName As String, _
                                         ByVal UserPassword As String, ByRef CommandIds As String) As String
        ' Starts the list empty so that the helpers' appended ids form the whole result.
        CommandIds = ""
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    Dim mylist = New List(Of EmployeesData)
                    ' Newtonsoft.Json maps the array onto List(Of EmployeesData). Only
                    ' EmployeeCode is read from each item, so other JSON properties have no effect
                    ' in this method.
                    mylist = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of EmployeesData))(EmployeesDataInJsonFormat)
                    ' An empty array skips the loop and still returns "success" with an empty
                    ' CommandIds.
                    If mylist.Count > 0 Then
                        For i = 0 To mylist.Count - 1
                            ' Trimmed so that padding in the JSON does not change the lookup by
                            ' code.
                            Dim strEmployeeCode As String = mylist(i).EmployeeCode.Trim
                            Dim strEmployeeName As String = ""
                            Dim strEmployeeDeviceGroup As String = ""
                            Dim strDeviceCardNumber As String = ""
                            Dim strDevicePassword As String = ""
                            Dim strDevicePrivilege As String = "0"
                            Dim strBase64StringOfImage As String = ""
                            Dim strDeviceExpiryRule As String = ""
                            Dim strDeviceExpirySartDate As String = ""
                            Dim strDeviceExpiryEndDate As String = ""
                            Dim objEmployee = New eTimeTrackLiteLibrary.Data.Master.Employee
                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            objEmployee.EmployeeCode = strEmployeeCode
                            ' Loads the stored employee by code into objEmployee. An EmployeeId
                            ' above 0 marks a match and selects the full set-up branch; otherwise
                            ' the bare-record branch runs.
                            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsByCode(objEmployee, objErr)
                            If objEmployee.EmployeeId > 0 Then
                                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                Dim objMAIFACEdataview As New DataView
                                Dim strBioFilterExp As String = ""
                                ' There is no BioType clause, so the view holds every biometric
                                ' row of this employee and is narrowed later with RowFilter.
                                strBioFilterExp = " EmployeeId in (" & objEmployee.EmployeeId & ")"
                                eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioWithFilterExperession(objMAIFACEdataview, strBioFilterExp, objErr)
                                Dim objMAIFACEdatatable As New DataTable
                                objMAIFACEdatatable = objMAIFACEdataview.ToTable

                                ' From here on the device PIN is the stored DeviceCode, not the
                                ' code from the JSON. The MUAI call below still uses
                                ' objEmployee.EmployeeCode.
                                strEmployeeCode = objEmployee.DeviceCode
                                strEmployeeName = objEmployee.EmployeeName
                                strDevicePassword = objEmployee.EmployeeDevicePassword
                                strEmployeeDeviceGroup = objEmployee.EmployeeDeviceGroup
                                strDeviceCardNumber = objEmployee.EmployeeRFIDNumber
                                Dim intEmployeeId = objEmployee.EmployeeId
                                strDeviceExpiryRule = objEmployee.DeviceExpiryRule
                                strDeviceExpirySartDate = objEmployee.DeviceExpirySartDate
                                strDeviceExpiryEndDate = objEmployee.DeviceExpiryEndDate
                                If (objEmployee.EmployeeEnrolledDevicePic IsNot Nothing) Then
                                    ' The stored picture bytes are sent as Base64 text, and
                                    ' ExecuteDeviceCommands_AddUserPic uses the length of that
                                    ' text as the SIZE field.
                                    strBase64StringOfImage = Convert.ToBase64String(objEmployee.EmployeeEnrolledDevicePic)
                                End If
                                ' The stored privilege replaces the "0" default, so known
                                ' employees keep their own device rights.
                                strDevicePrivilege = objEmployee.Privilege

                                If strMasterId.Contains("MUAI") Then
                                    Dim objMAIFACE_update_datatable = New DataTable
                                    Dim objBiodataFacedatatable = New DataTable

                                    Try
                                        ' CopyToDataTable throws when Select returns no rows. The
                                        ' empty Catch then leaves objMAIFACE_update_datatable as
                                        ' the empty table created above, and the user is added
                                        ' without a face.
                                        If objMAIFACEdataview.Count > 0 Then
                                            objBiodataFacedatatable = objMAIFACEdataview.ToTable
                                            objMAIFACE_update_datatable = objBiodataFacedatatable.Select("EmployeeId=" & intEmployeeId & " and BioType='Face' and BioId=121 ").CopyToDataTable
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                    ' The literal 0 fills FirstCommandId, so ids reach the caller
                                    ' only through CommandIds.
                                    ExecuteDeviceCommands_AddUserToMAIDevice(Trim(objEmployee.EmployeeCode), Trim(objEmployee.EmployeeName), objEmployee.EmployeeRFIDNumber, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objMAIFACE_update_datatable)
                                Else
                                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                    ' Here the expiry rule and both dates come from the stored
                                    ' employee. Any rule other than "0" adds Expires,
                                    ' StartDatetime and EndDatetime fields.
                                    ExecuteDeviceCommands_AddUser(Trim(strEmployeeCode), Trim(strEmployeeName), Trim(strDevicePrivilege), Trim(strDevicePassword), Trim(strDeviceCardNumber), Trim(strEmployeeDeviceGroup), strDeviceExpiryRule, strDeviceExpirySartDate, strDeviceExpiryEndDate, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                    ' The photo command is queued only when a picture was stored,
                                    ' and always after the user record it belongs to.
                                    If (strBase64StringOfImage <> "") Then
                                        'Add the User Photo in device.
                                        objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                        ExecuteDeviceCommands_AddUserPic(Trim(strEmployeeCode), strBase64StringOfImage, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                    End If
                                    ' Table is Nothing when the bio lookup left the view unbound.
                                    ' In that case no fingerprint, palm or face commands are sent.
                                    If (objMAIFACEdataview.Table IsNot Nothing) Then
                                        ' Add fingerprint if exists
                                        objMAIFACEdataview.RowFilter = " EmployeeId=" & intEmployeeId & " and BioType='Fingerprint' "
                                        For Each drFingerPrintView As DataRowView In objMAIFACEdataview
                                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                            Dim strBioId As String = ""
                                            Dim strBioFingerPrint As String = ""
                                            Dim strBioFingerPrintVersion As String = ""
                                            strBioId = drFingerPrintView.Item("BioId")
                                            strBioFingerPrint = drFingerPrintView.Item("Bio")
                                            strBioFingerPrintVersion = drFingerPrintView.Item("BioVersion")
                                            ExecuteDeviceCommands_AddUserFingerPrint(Trim(strEmployeeCode), strBioId, strBioFingerPrint, strMasterId, strBioFingerPrintVersion, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                        Next

                                        ' Add palm if exists
                                        objMAIFACEdataview.RowFilter = " EmployeeId=" & intEmployeeId & " and BioType='Palm' "
                                        ' Each palm row becomes its own BIODATA command carrying
                                        ' the row's BioId as the palm index.
                                        For Each drPalmView As DataRowView In objMAIFACEdataview
                                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                            Dim strBioId As String = ""
                                            Dim strBio As String = ""
                                            Dim strBioVersion As String = ""
                                            strBioId = drPalmView.Item("BioId")
                                            strBio = drPalmView.Item("Bio")
                                            strBioVersion = drPalmView.Item("BioVersion")
                                            ExecuteDeviceCommands_AddUserPalm(Trim(strEmployeeCode), strBioId, strBio, strBioVersion, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                        Next

                                        ' Kept False, so ExecuteDeviceCommands_AddUserFace never
                                        ' takes its FaceTMP skip for rows sent from here.
                                        Dim bflagIsFacedeviceTypeIsAndroidOrFaceTMP As Boolean = False


                                        ' Add face if exists
                                        bflagIsFacedeviceTypeIsAndroidOrFaceTMP = False

                                        objMAIFACEdataview.RowFilter = " EmployeeId=" & intEmployeeId & " and BioType='Face' "
                                        ' Sorting by BioId sends the face rows in BioId order
                                        ' rather than in table order.
                                        objMAIFACEdataview.Sort = "BioId"
                                        For Each drFaceView As DataRowView In objMAIFACEdataview
                                            Dim strBioFace As String
                                            ' A row with BioId "122" sends its Bio column
                                            ' unchanged. Every other face row is decrypted first.
                                            If drFaceView.Item("BioId").ToString() <> "122" Then
                                                Dim strBioFace1 As String = ""
                                                Dim strBioFace2 As String = ""
                                                Dim strBioFace_TST As String = ""
                                                ' When FaceBio1 or FaceBio2 cannot be read, the
                                                ' joined text stays empty and the loop continues.
                                                Try
                                                    strBioFace1 = drFaceView.Item("FaceBio1")
                                                    strBioFace2 = drFaceView.Item("FaceBio2")
                                                    strBioFace_TST = strBioFace1 & strBioFace2
                                                Catch ex As Exception
                                                End Try
                                                ' DBTypeCode selects the source. With "123", the
                                                ' halves FaceBio1 and FaceBio2 are joined and
                                                ' decrypted; otherwise the Bio column is decrypted.
                                                If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                                                    strBioFace = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(strBioFace_TST, "ENCRYPTION_KEY")
                                                Else
                                                    strBioFace = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(drFaceView.Item("Bio"), "ENCRYPTION_KEY")
                                                End If
                                            Else
                                                strBioFace = drFaceView.Item("Bio")
                                            End If
                                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                            Dim strBioId As String = ""
                                            Dim strBio As String = ""
                                            Dim strBioVersion As String = ""
                                            strBioId = drFaceView.Item("BioId")
                                            strBioVersion = drFaceView.Item("BioVersion")
                                            strBio = strBioFace
                                            ' Each face row becomes its own command. Its FID
                                            ' decides whether ExecuteDeviceCommands_AddUserFace
                                            ' sends a BIOPHOTO or a FACE command, and for which
                                            ' device types.
                                            ExecuteDeviceCommands_AddUserFace(Trim(strEmployeeCode), strBioId, strBioFace, bflagIsFacedeviceTypeIsAndroidOrFaceTMP, strMasterId, strBioVersion, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                        Next
                                    End If
                                End If
                            Else
                                ' Unknown employee: a minimal record is still queued, with the
                                ' code as both PIN and name, no card, group "1" and no expiry
                                ' dates.
                                Dim strPrivilage As String = ""
                                Dim strUserExpiryDate_Start = ""
                                Dim strUserExpiryDate_End = ""
                                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                strPrivilage = 0
                                strUserExpiryDate_Start = "2000-01-01"
                                strUserExpiryDate_End = "2025-01-01"
                                If strMasterId.Contains("MUAI") Then
                                    Dim objMAIFACE_update_datatable = New DataTable
                                    objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                                    ' The MUAI bare record gets an empty card and an empty face
                                    ' table, so the command carries only PIN, name, card and "0".
                                    ExecuteDeviceCommands_AddUserToMAIDevice(Trim(strEmployeeCode), Trim(strEmployeeCode), "", SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objMAIFACE_update_datatable)
                                Else
                                    ' As in AddEmployee, strPrivilage fills the DeviceExpiryRule
                                    ' slot with "0", so the two expiry strings are never sent.
                                    ExecuteDeviceCommands_AddUser(Trim(strEmployeeCode), Trim(strEmployeeCode), "0", "", "", "1", strPrivilage, strUserExpiryDate_Start, strUserExpiryDate_End, SerialNumber, intDeviceId, strDeviceId, 0, CommandIds, objErr)
                                End If
                            End If
                        Next
                    End If

                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
        ' Reached after the loop. Per-employee errors in objErr are not checked.
        Return "success"
    End Function
    ''' <summary>
    ''' Reads the same JSON shape as AddMultipleEmployees and queues one delete per listed code. The
    ''' employee table is not checked, so the JSON code itself is the PIN. Returns "success" once
    ''' the device exists, with every queued id in CommandIds.
    ''' </summary>
    <WebMethod()> _
   Public Function DeleteMultipleEmployees(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, _
                                        ByVal SerialNumber As String, ByVal UserName As String, _
                                        ByVal UserPassword As String, ByRef CommandIds As String) As String
        CommandIds = ""
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    Dim mylist = New List(Of EmployeesData)
                    mylist = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of EmployeesData))(EmployeesDataInJsonFormat)
                    If mylist.Count > 0 Then
                        For i = 0 To mylist.Count - 1
                            Dim strEmployeeCode As String = mylist(i).EmployeeCode.Trim
                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            ' strMasterId fills the FaceDeviceType slot, so MUAI devices get
                            ' Base64 deletes. The literal 0 means ids come back only through
                            ' CommandIds.
                            ExecuteDeviceCommands_DeleteUser(strEmployeeCode, SerialNumber, intDeviceId, strDeviceId, strMasterId, 0, CommandIds, objErr)
                        Next
                    End If
                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
        Return "success"
    End Function
    ''' <summary>
    ''' Queues a command asking the device to capture a fingerprint for EmployeeCode at
    ''' FingerIndexNumber. A device whose type contains "MUAI" gets no command. objErr then still
    ''' holds the object created after authorisation, so the call returns "success" with CommandId
    ''' 0.
    ''' </summary>
    <WebMethod()> _
    Public Function EnrollUserFP(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal FingerIndexNumber As Integer, ByVal isOverWrite As Boolean, _
                                       ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandId As Integer) As String
        CommandId = Nothing
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    If strMasterId.Contains("MUAI") Then
                    Else
                        Try
                            ' The Boolean becomes 1 or 0 for the OVERWRITE field.
                            Dim intIsOverWrite As Integer = 0
                            If isOverWrite = True Then
                                intIsOverWrite = 1
                            End If
                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
                            Dim dtNow = Now()
                            Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
                            Dim CreateTime As String = "1900-01-01"
                            objDevicecommand.Title = "Enroll User"
                            ' For EmployeeCode "E7", finger 3 and overwrite True, the text is
                            ' C:UniqueId:ENROLL_FP PIN=E7, tab, FID=3, tab, RETRY=2, tab,
                            ' OVERWRITE=1, then a line feed. DeviceField removes tabs and line
                            ' breaks from the code so it cannot split the fields.
                            objDevicecommand.DeviceCommand = "C:UniqueId:ENROLL_FP PIN=" & DeviceField(EmployeeCode) & Chr(9) & "FID=" & FingerIndexNumber.ToString & Chr(9) & "RETRY=2" & Chr(9) & "OVERWRITE=" & intIsOverWrite.ToString & Chr(10)
                            objDevicecommand.Type = "Enroll User"
                            ' Replaces the Title set a few lines up with the type plus the raw
                            ' code.
                            objDevicecommand.Title = objDevicecommand.Type & " " & EmployeeCode
                            ' CommandId receives the new id. Only this device is targeted; slaves
                            ' are not included.
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objErr, CommandId, "")

                        Catch ex As Exception
                            ' Any exception while building or queuing returns "Error" and leaves
                            ' CommandId at 0.
                            Return "Error"
                        End Try
                    End If

                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If

                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
    ''' <summary>
    ''' Same as EnrollUserFP except that the finger index is fixed and the command is labelled as a
    ''' face enrolment. MUAI devices again receive nothing and the call reports "success".
    ''' </summary>
    <WebMethod()> _
    Public Function EnrollUserFace(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal isOverWrite As Boolean, _
                                   ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandId As Integer) As String
        CommandId = Nothing
        UserPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
        Dim bflagIsUserAuthorised = False
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(bflagIsUserAuthorised, UserName, UserPassword, objErr, 0)
        If objErr.Message = "" Then
            If bflagIsUserAuthorised Then
                objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim bflagIsDeviceExists = False
                Dim intDeviceId = 0
                Dim strSerialNumber As String = ""
                Dim strInoutRecordNotes As String = ""
                Dim strDeviceId As String = "0"
                Dim strMasterId As String = "0"
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, intDeviceId, strDeviceId, strMasterId, objErr, strSerialNumber)
                If intDeviceId <> 0 Then
                    If strMasterId.Contains("MUAI") Then
                    Else
                        Try
                            Dim intIsOverWrite As Integer = 0
                            If isOverWrite = True Then
                                intIsOverWrite = 1
                            End If
                            objErr = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
                            Dim dtNow = Now()
                            Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
                            Dim CreateTime As String = "1900-01-01"
                            objDevicecommand.Title = "Enroll User"
                            ' Same ENROLL_FP text as EnrollUserFP, but with FID fixed at "111" and
                            ' RETRY=1. Only the Type and Title mark it as a face enrolment.
                            objDevicecommand.DeviceCommand = "C:UniqueId:ENROLL_FP PIN=" & DeviceField(EmployeeCode) & Chr(9) & "FID=" & "111" & Chr(9) & "RETRY=1" & Chr(9) & "OVERWRITE=" & intIsOverWrite.ToString & Chr(10)
                            objDevicecommand.Type = "Enroll User Face"
                            objDevicecommand.Title = objDevicecommand.Type & " " & EmployeeCode
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objErr, CommandId, "")

                        Catch ex As Exception
                            Return "Error"
                        End Try
                    End If

                    If objErr.Message = "" Then
                        Return "success"
                    Else
                        Return "failure"
                    End If

                Else
                    Return "Device Not Exists"
                End If
            Else
                Return "Unathorised User"
            End If
        Else
            Return objErr.Message
        End If
    End Function
#Region "Common Functions"
    ''' <summary>
    ''' Removes tab, CR and LF characters, which the device command text uses to separate fields and
    ''' lines. "Ann" &amp; vbTab &amp; "Lee" becomes "AnnLee". Nothing is returned unchanged, and VB
    ''' concatenation then treats it as an empty string.
    ''' </summary>
    Private Shared Function DeviceField(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace(vbTab, "").Replace(vbCr, "").Replace(vbLf, "")
    End Function

    ''' <summary>
    ''' Builds the DATA USER command, queues it for SerialNumber and, when MasterId is "1", queues
    ''' the same command for each slave of DeviceId. FirstCommandId gets the master's id, and
    ''' CommandIds gains every id above 0 followed by a comma. objError ends up holding the last
    ''' AddDeviceCommand result or the slave-list lookup error.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal UserName As String, ByVal Privilege As String, ByVal Password As String, ByVal Card As String, _
 ByVal UserGroup As String, ByVal DeviceExpiryRule As String, ByVal DeviceExpiryStartDate As String, ByVal DeviceExpiryEndDate As String, _
 ByVal SerialNumber As String, ByVal DeviceId As String, ByVal MasterId As String, ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim strCard As String = ""
        ' Every free-text field passes through DeviceField before concatenation. The expiry dates
        ' are exempt because they are reformatted through CDate.
        UserPin = DeviceField(UserPin)
        UserName = DeviceField(UserName)
        Privilege = DeviceField(Privilege)
        Password = DeviceField(Password)
        Card = DeviceField(Card)
        UserGroup = DeviceField(UserGroup)
        DeviceExpiryRule = DeviceField(DeviceExpiryRule)

        ' IsMatch looks for at least one letter or digit anywhere, so "12-34" and "AB12" are used
        ' unchanged. Only a card with no letter or digit at all goes through ConvertToHex. An
        ' empty card leaves the Card field empty.
        If Card <> "" Then
            If System.Text.RegularExpressions.Regex.IsMatch(Card, "[a-zA-Z0-9]") Then
                strCard = Card
            Else
                eTimeTrackLiteLibrary.Utilities.CommonFunctions.ConvertToHex(Card, strCard)
            End If
        End If
        ' Fields are tab-separated and end with a line feed, in the order PIN, Name, Pri, Passwd,
        ' Card, Grp.
        objDevicecommand.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & Chr(9) & "Name=" & UserName & Chr(9) & "Pri=" & Privilege & Chr(9) _
& "Passwd=" & Password & Chr(9) & "Card=" & strCard & Chr(9) & "Grp=" & UserGroup & Chr(10)
        Try
            ' Rule "0" appends only Expires=0. Any other rule appends the rule and both dates as
            ' yyyy-MM-dd. If either date fails CDate, the Catch drops every expiry field and the
            ' command is queued without them.
            If DeviceExpiryRule <> "0" Then
                objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand & Chr(9) & "Expires=" & DeviceExpiryRule & Chr(9) & "StartDatetime=" & CDate(DeviceExpiryStartDate).ToString("yyyy-MM-dd") & Chr(9) & "EndDatetime=" & CDate(DeviceExpiryEndDate).ToString("yyyy-MM-dd")
            Else
                objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand & Chr(9) & "Expires=" & DeviceExpiryRule
            End If
        Catch ex As Exception

        End Try
        objDevicecommand.Type = "Add User"
        ' CreateTime is the same fixed string in every AddDeviceCommand call in this class.
        ' CommandDateTime is the current local time to the minute.
        Dim CreateTime As String = "1900-01-01"
        Dim CommandDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        Dim intCommandId = 0
        ' With an empty serial number nothing is queued, and FirstCommandId and CommandIds are
        ' left as they were.
        If SerialNumber <> "" Then
            objDevicecommand.Title = objDevicecommand.Type & " " & UserPin
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
            ' Only ids above 0 are listed, so a failed queue adds nothing. Ids 15 and then 16 turn
            ' "" into "15,16,".
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            ' Only the exact text "1" starts the copy to slaves. The same command object, Title
            ' included, is queued under each slave's serial number.
            If MasterId = "1" Then
                Dim dtlist As New DataView
                ' The master's queue error is replaced here, so once slaves are processed the
                ' caller sees only slave-side errors.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    ' Reset for each slave, so an id from the previous device is not listed again
                    ' when this call returns none.
                    intCommandId = 0
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses the delete form by FaceDeviceType, then queues it for the master and, when MasterId
    ''' is "1", for each slave. The id bookkeeping is the same as in ExecuteDeviceCommands_AddUser.
    ''' Slaves receive the master's form whatever their own type.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_DeleteUser(ByVal UserPin As String, ByVal SerialNumber As String, ByVal DeviceId As String, _
                                                ByVal MasterId As String, ByVal FaceDeviceType As String, ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim CreateTime As String = "1900-01-01"
        Dim CommandDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If FaceDeviceType.Contains("MUAI") Then
            ' MUAI form: the Base64 of the PIN plus a semicolon. DeviceField is applied only in
            ' the text form below, not here.
            objDevicecommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) & ";"
            objDevicecommand.Type = "DELUSER"
            objDevicecommand.Title = "Delete User"
            objDevicecommand.Title = objDevicecommand.Title & " " & UserPin
        Else
            ' Text form: a single DEL_USER line keyed by the cleaned PIN.
            objDevicecommand.DeviceCommand = "C:UniqueId:DATA DEL_USER PIN=" & DeviceField(UserPin) & Chr(10)
            objDevicecommand.Type = "Delete User"
            objDevicecommand.Title = objDevicecommand.Type & " " & UserPin
        End If
        If SerialNumber <> "" Then
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            If MasterId = "1" Then
                Dim dtlist As New DataView
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    intCommandId = 0
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Blocking and unblocking both send DATA UPDATE USERINFO with the user's PIN and name. Only
    ''' the Grp value differs: 100 to block, 1 to unblock. No expiry or card fields are sent, so
    ''' only name and group are given for the user.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_BlockUnBlockUser(ByVal UserPin As String, ByVal UserName As String, ByVal SerialNumber As String, ByVal isBlock As Boolean, _
                                                       ByVal DeviceId As String, ByVal MasterId As String, ByRef CommandId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        UserPin = DeviceField(UserPin)
        UserName = DeviceField(UserName)
        If isBlock Then
            objDevicecommand.Type = "Block User"
            objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERINFO PIN=" & UserPin & Chr(9) & "Name=" & UserName & Chr(9) _
& "Grp=100" & Chr(10)
        Else
            objDevicecommand.Type = "Un Block User"
            objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERINFO PIN=" & UserPin & Chr(9) & "Name=" & UserName & Chr(9) _
& "Grp=1" & Chr(10)
        End If
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        If SerialNumber <> "" Then
            objDevicecommand.Title = objDevicecommand.Type & " " & UserPin
            ' CommandId receives the master's id directly, and no comma list is built.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, CommandId, "")
            If MasterId = "1" Then
                Dim dtlist As New DataView
                ' The master's error is replaced here, so after slave processing objError shows
                ' slave-side results only.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    ' The literal 0 fills the id parameter, so slave ids are discarded.
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, 0, "")
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prepares two textual forms of the same template: DATA UPDATE BIODATA in strFingerData and
    ''' DATA FP in strOutputXmlFP. For each device one form is chosen: "Android" gets BIODATA, any
    ''' other type gets FP. The master is judged by FaceDeviceType, each slave by its own
    ''' FaceDeviceType column.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFingerPrint(ByVal UserPin As String, ByVal FID As String, ByVal FingerPrint As String, _
                                ByVal FaceDeviceType As String, ByVal Version As String, ByVal SerialNumber As String, ByVal DeviceId As String, ByVal MasterId As String, _
                                ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        UserPin = DeviceField(UserPin)
        ' Size is the template string's character count; a 1400-character template gives
        ' Size=1400.
        Dim intTmpLen As Integer = FingerPrint.Length
        ' Version.Replace removes every ".0", so "10.0" gives MajorVer=10 and "12.0" gives
        ' MajorVer=12.
        Dim strFingerData = "C:UniqueId:DATA UPDATE BIODATA Pin=" & UserPin & Chr(9) & "No=" & FID & Chr(9) & "Index=0" & Chr(9) & "Valid=1" & Chr(9) _
& "Duress=0" & Chr(9) & "Type=1" & Chr(9) & "MajorVer=" & Version.Replace(".0", "") & Chr(9) & "MinorVer=0" & Chr(9) & "Format=0" & Chr(9) & "Tmp=" & FingerPrint & Chr(10)
        Dim strOutputXmlFP = "C:UniqueId:DATA FP PIN=" & UserPin & Chr(9) _
& "FID=" & FID & Chr(9) & "Valid=1" & Chr(9) & "Size=" & intTmpLen.ToString & Chr(9) _
                & "TMP=" & FingerPrint & Chr(10)
        objDevicecommand.DeviceCommand = strOutputXmlFP
        objDevicecommand.Type = "Add User Fingerprint"
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If SerialNumber <> "" Then
            objDevicecommand.Title = "Add User " & UserPin & " Fingerprint " & FID
            ' The comparison is exact, so only the text "Android" switches the master to the
            ' BIODATA form.
            If FaceDeviceType = "Android" Then
                objDevicecommand.DeviceCommand = strFingerData
            End If
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            If MasterId = "1" Then
                Dim dtlist As New DataView
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    ' Reset to the FP form for every slave, so one Android slave does not change
                    ' what later slaves receive.
                    objDevicecommand.DeviceCommand = strOutputXmlFP
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    If dr.Item("FaceDeviceType") = "Android" Then
                        objDevicecommand.DeviceCommand = strFingerData
                    End If
                    intCommandId = 0
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Queues the employee picture for the master and, when MasterId is "1", for each slave, with
    ''' the usual id bookkeeping. BioPhotoContent is the Base64 text, and its length becomes SIZE.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserPic(ByVal UserPin As String, ByVal BioPhotoContent As String, ByVal SerialNumber As String, ByVal DeviceId As String, ByVal MasterId As String, _
                                ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        UserPin = DeviceField(UserPin)
        ' With DBTypeCode "123" the command text stops after Content=, and the picture travels in
        ' DeviceFaceBio with DeviceFaceBioId "121". Otherwise the picture is written into the
        ' text, which ends with a line feed.
        If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
            objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERPIC PIN=" & UserPin & Chr(9) & "FileName=" & UserPin & ".jpg" & Chr(9) & "SIZE=" & BioPhotoContent.Length.ToString & Chr(9) & "Content="
            objDevicecommand.DeviceFaceBio = BioPhotoContent
            objDevicecommand.DeviceFaceBioId = "121"
        Else

            objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERPIC PIN=" & UserPin & Chr(9) & "FileName=" & UserPin & ".jpg" & Chr(9) & "SIZE=" & BioPhotoContent.Length.ToString & Chr(9) & "Content=" & BioPhotoContent & Chr(10)
        End If
        objDevicecommand.Type = "Add User Pic"
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If SerialNumber <> "" Then
            objDevicecommand.Title = objDevicecommand.Type & " " & UserPin
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            If MasterId = "1" Then
                Dim dtlist As New DataView
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    intCommandId = 0
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the palm template as DATA UPDATE BIODATA with Type=8, No=0 and the palm id in Index.
    ''' It goes to the master and, when MasterId is "1", to every slave without any device-type
    ''' check.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserPalm(ByVal UserPin As String, ByVal PalmID As String, ByVal Palm As String, _
                                ByVal Version As String, ByVal SerialNumber As String, ByVal DeviceId As String, ByVal MasterId As String, _
                                ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        UserPin = DeviceField(UserPin)
        ' MajorVer is cleaned the same way as for fingerprints: "10.0" becomes 10.
        objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" & UserPin & Chr(9) & "No=0" & Chr(9) & "Index=" & PalmID & Chr(9) _
& "Valid=1" & Chr(9) & "Duress=0" & Chr(9) & "Type=8" & Chr(9) & "MajorVer=" & Version.Replace(".0", "") & Chr(9) & "MinorVer=0" & Chr(9) & "Format=0" & Chr(9) & "Tmp=" & Palm & Chr(10)
        objDevicecommand.Type = "Add User Palm"
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If SerialNumber <> "" Then
            objDevicecommand.Title = "Add User " & UserPin & " Palm " & PalmID
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            If MasterId = "1" Then
                Dim dtlist As New DataView
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strError As String = ""
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                For Each dr As DataRowView In dtlist
                    Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                    intCommandId = 0
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queues one face template. FID "121" selects a BIOPHOTO command, which only Android and
    ''' FaceTMP devices receive. Any other FID selects a FACE command, which only devices whose type
    ''' contains neither of those names receive. foundAIBioDataRows lets FaceTMP devices skip the
    ''' BIOPHOTO. Ids are collected as in the other helpers.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFace(ByVal UserPin As String, ByVal FID As String, ByVal Face As String, ByVal foundAIBioDataRows As Boolean, _
                ByVal FaceDeviceType As String, ByVal Version As String, ByVal SerialNumber As String, ByVal DeviceId As String, ByVal MasterId As String, _
                ByRef FirstCommandId As Integer, ByRef CommandIds As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        UserPin = DeviceField(UserPin)
        ' Stays "0" unless the BIOPHOTO path below sets it to "121" together with DeviceFaceBio.
        objDevicecommand.DeviceFaceBioId = "0"
        ' FACE form, used when FID is not "121". SIZE is the constant 1648 whatever the template
        ' length.
        objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE FACE PIN=" & UserPin & Chr(9) & "FID=" & FID & Chr(9) & "SIZE=1648" & Chr(9) & "Valid=1" & Chr(9) & "TMP=" & Face & Chr(10)

        objDevicecommand.Type = "Add User Face"
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If SerialNumber <> "" Then
            ' FID "121" switches to DATA UPDATE BIOPHOTO. With DBTypeCode "123" the text stops at
            ' Content= and the face goes in DeviceFaceBio; otherwise the face is written into the
            ' text.
            If FID = "121" Then
                If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                    objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" & UserPin & Chr(9) & "FileName=" & UserPin & ".jpg" & Chr(9) & "Type=2" & Chr(9) & "SIZE=309520" & Chr(9) & "Content="
                Else
                    objDevicecommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" & UserPin & Chr(9) & "FileName=" & UserPin & ".jpg" & Chr(9) & "Type=2" & Chr(9) & "SIZE=309520" & Chr(9) & "Content=" & Face & Chr(10)
                End If
                ' These comparisons are exact, while the other branch uses Contains. With FID
                ' "121" and a master type that is neither "Android" nor "FaceTMP", nothing is
                ' queued, not even for slaves.
                If FaceDeviceType = "Android" Or FaceDeviceType = "FaceTMP" Then
                    objDevicecommand.Title = "Add User " & UserPin & " Face " & FID
                    objDevicecommand.DeviceFaceBio = Face
                    objDevicecommand.DeviceFaceBioId = "121"

                    ' Trace: type "FaceTMP" with foundAIBioDataRows True skips the master but
                    ' still checks slaves; with False, or with type "Android", the master is
                    ' queued.
                    If FaceDeviceType = "FaceTMP" And foundAIBioDataRows = True Then
                    Else
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                        If intCommandId > 0 Then
                            CommandIds = CommandIds & intCommandId & ","
                        End If
                        FirstCommandId = intCommandId
                    End If

                    If MasterId = "1" Then
                        Dim dtlist As New DataView
                        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        Dim strError As String = ""
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                        For Each dr As DataRowView In dtlist
                            Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")

                            ' Each slave is judged by its own FaceDeviceType, with the same
                            ' FaceTMP skip as the master.
                            If dr.Item("FaceDeviceType") = "Android" Or dr.Item("FaceDeviceType") = "FaceTMP" Then

                                If dr.Item("FaceDeviceType") = "FaceTMP" And foundAIBioDataRows = True Then
                                Else
                                    intCommandId = 0
                                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                                    If intCommandId > 0 Then
                                        CommandIds = CommandIds & intCommandId & ","
                                    End If
                                End If
                            End If

                        Next
                    End If


                End If
            Else
                ' FACE commands go only to devices whose type contains neither "Android" nor
                ' "FaceTMP". Any type containing either name receives nothing on this path.
                If (Not FaceDeviceType.Contains("Android")) AndAlso (Not FaceDeviceType.Contains("FaceTMP")) Then
                    objDevicecommand.Title = "Add User " & UserPin & " Face " & FID
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                    If intCommandId > 0 Then
                        CommandIds = CommandIds & intCommandId & ","
                    End If
                    FirstCommandId = intCommandId

                    If MasterId = "1" Then
                        Dim dtlist As New DataView
                        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                        Dim strError As String = ""
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                        For Each dr As DataRowView In dtlist
                            Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                            ' Slaves are filtered by their own FaceDeviceType, using the same
                            ' Contains tests as the master.
                            If Not dr.Item("FaceDeviceType").Contains("Android") AndAlso Not dr.Item("FaceDeviceType").Contains("FaceTMP") Then
                                intCommandId = 0
                                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "")
                                If intCommandId > 0 Then
                                    CommandIds = CommandIds & intCommandId & ","
                                End If
                            End If

                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the semicolon command for MUAI devices: Base64 PIN, Base64 name, card, "0" and an
    ''' optional face. It queues the command for the master and, only if that succeeded and MasterId
    ''' is "1", for each slave. Ids are added to CommandIds and FirstCommandId; errors stay inside.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserToMAIDevice(ByVal UserPin As String, ByVal UserName As String, ByVal Card As String, ByVal SerialNumber As String, _
                       ByVal DeviceId As String, ByVal MasterId As String, _
                        ByRef FirstCommandId As Integer, ByRef CommandIds As String, _
                       ByVal objMAIFACEdatatable As DataTable)
        ' A local error object is used because callers pass none, so failures here are invisible
        ' to them.
        Dim objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevicecommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim strCard As String = ""

        ' The card is used as given, without DeviceField or hex conversion.
        If Card <> "" Then
            strCard = Card
        End If
        objDevicecommand.Title = "Add User"
        objDevicecommand.Type = "ADDUSER"
        Dim CreateTime As String = "1900-01-01"
        Dim dtNow = Now()
        Dim CommandDateTime As String = dtNow.ToString("yyyy-MM-dd HH:mm")
        Dim intCommandId = 0
        If SerialNumber <> "" Then
            objDevicecommand.Title = objDevicecommand.Title & " " & UserPin
            ' The fields are joined with semicolons. For card "123" the text starts with the
            ' Base64 PIN, the Base64 name, then 123 and 0, each followed by a semicolon. A face,
            ' when present, follows with its own semicolon.
            objDevicecommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) & ";"
            objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand & eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserName) & ";"
            objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand _
                & strCard & ";"
            objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand & "0;"
            Try
                ' Only the first table row is used. Any exception while reading or decrypting is
                ' swallowed, so the user is still queued without a face.
                If objMAIFACEdatatable.Rows.Count > 0 Then
                    Dim strBioFace1 As String = ""
                    Dim strBioFace2 As String = ""
                    Dim strBioFace As String = ""
                    Dim strBioFace_TST As String = ""
                    Try
                        strBioFace1 = objMAIFACEdatatable.Rows(0).Item("FaceBio1")
                        strBioFace2 = objMAIFACEdatatable.Rows(0).Item("FaceBio2")
                        strBioFace_TST = strBioFace1 & strBioFace2
                    Catch ex As Exception
                    End Try
                    ' Same DBTypeCode rule as in AddMultipleEmployees: with "123" the FaceBio1 and
                    ' FaceBio2 halves are joined and decrypted; otherwise the Bio column is
                    ' decrypted.
                    If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                        strBioFace = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(strBioFace_TST, "ENCRYPTION_KEY")
                    Else
                        strBioFace = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(objMAIFACEdatatable.Rows(0).Item("Bio"), "ENCRYPTION_KEY")
                    End If
                    Dim strFaceFinal As String = strBioFace
                    ' An empty decryption result adds nothing, and the command ends at "0;".
                    If strFaceFinal <> "" Then
                        objDevicecommand.DeviceCommand = objDevicecommand.DeviceCommand & strFaceFinal & ";"
                    End If
                End If
            Catch ex As Exception
            End Try

            intCommandId = 0
            ' The final "MUAI" argument marks the command for AddDeviceCommand. The text-command
            ' helpers pass "" in that position.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "MUAI")
            If intCommandId > 0 Then
                CommandIds = CommandIds & intCommandId & ","
            End If
            FirstCommandId = intCommandId
            ' Slaves are reached only when the master's command was queued without error.
            If objError.Message = "" Then
                If MasterId = "1" Then
                    Dim dtlist As New DataView
                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    Dim strError As String = ""
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(dtlist, DeviceId, objError)
                    For Each dr As DataRowView In dtlist
                        Dim strSlaveSerialNumber As String = dr.Item("SerialNumber")
                        intCommandId = 0
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSlaveSerialNumber, objDevicecommand, CommandDateTime, CreateTime, objError, intCommandId, "MUAI")
                        If intCommandId > 0 Then
                            CommandIds = CommandIds & intCommandId & ","
                        End If
                    Next
                End If
            End If
        End If

    End Sub


#End Region

End Class
