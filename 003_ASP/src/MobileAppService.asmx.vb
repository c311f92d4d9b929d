Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO

''' <summary>
''' Exposes the mobile attendance app's operations as ASMX web methods. Methods marked WebMethod are
''' callable by clients, and the rest are helpers called from them. Most web methods start by
''' resolving LoginName with GetEmployeesDetailsByLoginName and reading the first row of the first
''' table; a failed read is treated as an unknown user. Write operations return plain status
''' strings. List queries return JSON arrays built by JavaScriptSerializer; when the caller cannot
''' be resolved or a step throws, they return the list collected so far, usually empty.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class MobileAppService
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Shared, so one value is held for the whole application domain and seen by every request and
    ''' every instance of this service. The only writer in this class is
    ''' GetParallelDatabaseExportDetails. It replaces the value wholesale, and leaves the previous
    ''' value in place when its lookup throws.
    ''' </summary>
    Private Shared oParallelDatabaseDetails As eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails

    ''' <summary>
    ''' Validates a user name and password and returns a colon-joined string. The string is the
    ''' message filled in by CheckExistingUser, then ":yes" when the user has at least one
    ''' department in EmployeeDepartmentList or ":no" otherwise, then ":Done". For example, a
    ''' message "M" with two departments gives "M:yes:Done". A failed validation returns the fixed
    ''' text "Invalid UserName/Password", which callers can test for directly.
    ''' </summary>
    <WebMethod()> _
    Public Function CheckAuthorisedUser(ByVal UserName As String, ByVal UserPassword As String) As String

        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim strMessage As String = ""
        Dim blnExist As Boolean = False

        Dim objTempEmployee1 As New eTimeTrackLiteLibrary.Data.Master.Employee
        objTempEmployee1.LoginName = UserName
        ' Sets MigrateToOtherCryptography on the employee found by LoginName. The branch below
        ' uses that flag to choose how the plain password is hashed before comparison, so this
        ' call has to come first.
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.CheckForMigratedToOtherCryptography(objTempEmployee1, varError)
        ' Value 0 takes the remote hashing path. The activation web service hashes the password
        ' into LoginPassword, and the local hash is also placed in LoginNewPassword, so the user
        ' check receives both forms.
        If objTempEmployee1.MigrateToOtherCryptography = 0 Then
            Try
                Dim UserEncryptPassword As String = ""
                Dim Password As String = ""
                ' Timeout is in milliseconds, so the remote call gives up after 10 seconds. Any
                ' exception from the service is swallowed by the empty Catch. If it happens before
                ' the assignments, both password fields keep their initial values and the user
                ' check runs with them.
                Dim objDeviceActivationCodeWebService As New DeviceActivationReference.DeviceActivationCodeWebService
                objDeviceActivationCodeWebService.Timeout = 10000
                Password = objDeviceActivationCodeWebService.GetEncryptedMD5Password(UserPassword, UserEncryptPassword)
                ' An empty result from the service is handled like a failure: neither password
                ' field is set.
                If Password <> "" Then
                    objTempEmployee1.LoginPassword = Password
                    objTempEmployee1.LoginNewPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
                End If
            Catch ex As Exception

            End Try
        Else
            ' An empty password is not hashed, so LoginPassword keeps its initial value rather
            ' than holding a hash of an empty string.
            If UserPassword <> "" Then
                objTempEmployee1.LoginPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword)
            End If
        End If

        ' A fresh ErrorObj keeps any message left by the migration lookup from being read as a
        ' failure of the user check.
        varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' blnExist, strMessage and objTempEmployee1 are read back afterwards. This call therefore
        ' provides the existence flag, the first part of the reply, and the employee data used for
        ' the department lookup.
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.CheckExistingUser(UserName, objTempEmployee1.LoginPassword, blnExist, varError, strMessage, objTempEmployee1)
        If blnExist Then
            varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ' Fills EmployeeDepartmentList on the same employee object. Only its Count is used
            ' here, to choose between the ":yes" and ":no" suffix.
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objTempEmployee1, varError)
            If objTempEmployee1.EmployeeDepartmentList.Count > 0 Then
                strMessage = strMessage & ":yes"
            Else
                strMessage = strMessage & ":no"
            End If
            Return strMessage & ":Done"
        Else
            Return "Invalid UserName/Password"
        End If

    End Function

    ''' <summary>
    ''' Returns the login's employee code, then "|||", then the server's current time formatted as
    ''' yyyy-MM-dd HH:mm:ss. For example, code "E7" gives "E7|||" followed by that timestamp. When
    ''' the login resolves to no row, the indexing throws, the Catch swallows it, and an empty
    ''' string is returned.
    ''' </summary>
    <WebMethod()> _
    Public Function GetEmployeeDetailForQRCode(ByVal LoginName As String) As String
        Dim EmployeeCodeInDevice As String = ""
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim datasetTemp As New DataSet
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
        Dim strResult As String = ""
        Dim EmployeeId As Integer = 0
        Try
            ' Reads the EmployeeCode column, not EmployeeCodeInDevice. The timestamp is the
            ' server's local clock with no time-zone adjustment.
            EmployeeCodeInDevice = datasetTemp.Tables(0).Rows(0).Item("EmployeeCode").ToString & "|||" & Now.ToString("yyyy-MM-dd HH:mm:ss")
        Catch ex As Exception
        End Try
        Dim returnstring As String = EmployeeCodeInDevice
        Return returnstring
    End Function

    ''' <summary>
    ''' Records one attendance punch for the resolved employee. Steps in order: decode the photo,
    ''' check the employee's geofence (if any) against the supplied coordinates, shift the log time
    ''' by the mobile device's time zone, then write the log through AddDeviceLogsForWebMonthwise.
    ''' Possible replies: "Success", "Invalid Geofence Location.", "Log entry already exists.",
    ''' "Error while adding log record.", "Logged in employee not exists in DB.", or "Fail." for an
    ''' unexpected exception.
    ''' </summary>
    <WebMethod()> _
    Public Function MarkEmployeeAttendance(ByVal LoginName As String, ByVal Direction As String, ByVal fileName As String, ByVal Latitude As String, ByVal Longitude As String, ByVal PhotoBase64String As String, ByVal LocationAddress As String) As String
        Dim bytarrPhoto As Byte() = Nothing
        Try
            ' An empty or malformed Base64 string makes FromBase64String throw. The empty Catch
            ' leaves bytarrPhoto as Nothing, and the punch is still recorded without photo bytes.
            Dim theBytes = Convert.FromBase64String(PhotoBase64String)
            bytarrPhoto = theBytes
        Catch ex As Exception
        End Try
        Try

        Catch ex As Exception

        End Try

        Try
            Dim blnAddLog As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim strEmployeeCodeInDevice As String = ""
            Dim EmployeeId As Integer = 0
            Dim GeofenceId As Integer = 0
            ' The three reads run in order inside one Try, so when one fails, every value after it
            ' keeps its default. In particular, GeofenceId stays 0 when an earlier read throws,
            ' and the geofence check is then skipped.
            Try
                strEmployeeCodeInDevice = datasetTemp.Tables(0).Rows(0).Item("EmployeeCodeInDevice").ToString
                ' The value goes through ToString and is then narrowed implicitly to Integer.
                ' Non-numeric text throws here and is swallowed by the Catch below.
                EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                GeofenceId = datasetTemp.Tables(0).Rows(0).Item("GeofenceId").ToString
            Catch ex As Exception
            End Try

            Dim blnValid As Boolean = False

            ' An empty device code means the login did not resolve. Nothing is logged and the
            ' fixed not-found message is returned.
            If strEmployeeCodeInDevice <> "" Then

                Try
                    ' Zero means no geofence is assigned. The punch is accepted with blnValid
                    ' False and the location is not checked.
                    If GeofenceId > 0 Then
                        blnValid = False
                        Dim genObj As New eTimeTrackLiteLibrary.Data.Master.Geofence
                        genObj.GeofenceId = GeofenceId
                        eTimeTrackLiteLibrary.Manage.GeofenceManagement.GetGeofenceDetailsById(genObj, varError)

                        ' Locations is expected to hold entries separated by ':', each written as
                        ' "latitude,longitude,radius". For example, "12.9,77.6,100:13.0,77.7,250"
                        ' describes two circles with radii of 100 and 250 metres.
                        Dim strLocations As String = genObj.Locations

                        Dim GeofenceAllowedList As String() = strLocations.Split(":")
                        Dim strValid As String = "Invalid"
                        ' Circles are tested in the order they appear in Locations, and the first
                        ' one containing the punch ends the loop.
                        For loopLat As Integer = 0 To GeofenceAllowedList.Length - 1
                            Dim strLoc As String = GeofenceAllowedList(loopLat)
                            Dim GeoList As String() = strLoc.Split(",")

                            Dim strLaitude As String = GeoList(0).ToString
                            Dim strLongitude As String = GeoList(1).ToString
                            ' Declared Double despite its name, so the radius text is converted
                            ' here. A non-numeric radius throws into the Catch below.
                            Dim strMeter As Double = GeoList(2).ToString

                            Dim distance As Double = 0.0
                            ' GeoCoordinate takes Doubles, so the latitude and longitude strings
                            ' are converted implicitly. GetDistanceTo returns metres, which is why
                            ' the result is compared directly with the radius.
                            Dim sCoord As New System.Device.Location.GeoCoordinate(Latitude, Longitude)
                            Dim eCoord As New System.Device.Location.GeoCoordinate(strLaitude, strLongitude)
                            distance = sCoord.GetDistanceTo(eCoord)
                            ' The boundary is inclusive: a punch exactly 100 metres from the
                            ' centre of a 100-metre circle is accepted.
                            If distance <= strMeter Then
                                blnValid = True
                                strValid = "Valid"
                                Exit For
                            End If
                        Next

                        ' Returning here means no log row is written for a punch that falls
                        ' outside every circle.
                        If strValid = "Invalid" Then
                            Dim strResult As String = "Invalid Geofence Location."
                            Return strResult
                        End If
                    End If
                Catch ex As Exception

                End Try

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim deviceObj As New eTimeTrackLiteLibrary.Data.Master.Device
                ' DeviceId starts at 1. GetMobileDeviceId receives the object, and its DeviceId
                ' and TimeZone are read afterwards, so the log call gets whatever that lookup
                ' leaves on it.
                deviceObj.DeviceId = 1
                Dim LogAddDateTime As DateTime = Now
                Try
                    eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetMobileDeviceId(deviceObj, varError)

                    ' The server time is moved back 330 minutes, then forward by the device's
                    ' TimeZone in minutes. With TimeZone 330 the two steps cancel and the log time
                    ' equals Now. With TimeZone 0 it is Now minus 5 hours 30 minutes. With
                    ' TimeZone 60 it is Now minus 4 hours 30 minutes.
                    LogAddDateTime = Now.AddMinutes(-330)
                    LogAddDateTime = LogAddDateTime.AddMinutes(deviceObj.TimeZone)

                Catch exDevice As Exception
                    ' If the device lookup throws, the server's local time is used without any
                    ' shift.
                    LogAddDateTime = Now
                End Try

                ' When the client sends no file name, one is built from the server time and the
                ' device code in the form yyyyMMddHHmmss-code.jpg. Two punches by the same
                ' employee in the same second would therefore get the same name.
                If fileName = "" Then
                    fileName = DateTime.Now.ToString("yyyyMMddHHmmss") & "-" & strEmployeeCodeInDevice & ".jpg"
                End If
                ' blnAddLog is read back to tell whether the row was added, and varError carries
                ' the reason when it was not. blnValid passes the geofence result along with the
                ' log; it is True only when a circle matched.
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.AddDeviceLogsForWebMonthwise(deviceObj.DeviceId, "", strEmployeeCodeInDevice, LogAddDateTime, Direction, fileName, Latitude, Longitude, bytarrPhoto, LocationAddress, blnAddLog, varError, EmployeeId, blnValid)
                If Not blnAddLog Then

                    ' The error text is matched case-insensitively against "primary key" to tell a
                    ' duplicate log apart from other failures. Any other message produces the
                    ' generic error reply.
                    If varError.Message.ToLower.Contains("primary key") Then
                        Dim strResult As String = "Log entry already exists."
                        Return strResult
                    Else
                        Dim strResult As String = "Error while adding log record."
                        Return strResult
                    End If

                End If
            Else
                Dim strResult As String = "Logged in employee not exists in DB."
                Return strResult
            End If
        Catch ex As Exception
            ' Any exception not handled further in, for example from the login lookup or the log
            ' write, ends here with "Fail.". Geofence and device-lookup failures are handled
            ' inside and never reach this point.
            Dim strResult As String = "Fail."
            Return strResult
        End Try

        ' Reached only when the employee was found, the geofence passed or was absent, and
        ' blnAddLog came back True.
        Dim returnstring As String = "Success"
        Return returnstring
    End Function
    'Parallel Exports
    Public Sub GetParallelDatabaseExportDetails()
        Dim objParallelDatabaseDetails As New eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Try
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetParallelDatabaseDetailsForWeb(objParallelDatabaseDetails, varError)
            oParallelDatabaseDetails = objParallelDatabaseDetails
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Encodes a bitmap back into bytes in the image's own format, taken from RawFormat, so a JPEG
    ''' stays JPEG. The Using block disposes the MemoryStream after ToArray has copied its contents.
    ''' </summary>
    Public Shared Function ConvertToByteArray(ByVal value As System.Drawing.Bitmap) As Byte()
        Using stream As MemoryStream = New MemoryStream()
            value.Save(stream, value.RawFormat)
            Return stream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Returns attendance rows between FromDate and ToDate as a JSON array of EmployeeObj.
    ''' AccessType "self" limits rows to the caller. Any other value returns colleagues in the
    ''' caller's departments, excluding the caller, optionally narrowed by a substring of
    ''' EmployeeCode. The filter text is built here and handed to GetAttendanceDetails.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetAttendanceLogs(ByVal LoginName As String, ByVal FromDate As String, ByVal ToDate As String, ByVal AccessType As String, ByVal EmployeeCode As String) As String
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        ' Raising MaxJsonLength to Int32.MaxValue lets long lists serialize. The early-return
        ' paths use a new serializer with the default limit, and each of them serializes either an
        ' empty or a partly filled list.
        js.MaxJsonLength = Int32.MaxValue
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try

            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetDevice As New DataSet
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetDevice, varError)
            Dim EmployeeId As String = ""
            ' Any failure here, including no row for the login, leaves EmployeeId empty. The Else
            ' branch below then returns "[]".
            Try
                EmployeeId = datasetDevice.Tables(0).Rows(0).Item("EmployeeId").ToString
                objEmployee.EmployeeId = EmployeeId
                objEmployee.CompanyId = datasetDevice.Tables(0).Rows(0).Item("CompanyId").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If EmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj

                Dim strFilterExpression As String = ""

                ' The comparison is case-sensitive, so "Self" or "SELF" takes the department
                ' branch.
                If AccessType = "self" Then
                    strFilterExpression = " EmployeeId='" & EmployeeId & "' and   AttendanceLogId > 0 "
                Else
                    ' For CompanyId 1, departments 3 and 7, and caller 42, the built text is "
                    ' CompanyId=1 and  DepartmentId in(3,7) and  EmployeeId<>42 ". The loop leaves
                    ' a trailing comma, which Remove cuts at its last index before ") and " is
                    ' appended. With an empty department list there is no comma, so LastIndexOf
                    ' returns -1 and Remove throws; the outer Catch then returns an empty JSON
                    ' array.
                    strFilterExpression = " CompanyId=" & objEmployee.CompanyId & " and "

                    Dim arrDepartments As New ArrayList
                    arrDepartments = objEmployee.EmployeeDepartmentList
                    strFilterExpression = strFilterExpression & " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and "
                    strFilterExpression = strFilterExpression & " EmployeeId<>" & EmployeeId & " "

                    ' Both "All" and an empty EmployeeCode mean no code filter.
                    If EmployeeCode <> "" Then
                        If EmployeeCode <> "All" Then
                            ' Single quotes are doubled so a code containing a quote stays inside
                            ' the string literal. The % on both sides makes it a contains-match:
                            ' "E1" matches "E1", "E10" and "XE1".
                            strFilterExpression = strFilterExpression & " and  EmployeeCode Like '%" & EmployeeCode.Replace("'", "''") & "%' "
                        End If
                    End If

                End If

                ' Dates are parsed with the server's current culture and written between # marks
                ' as yyyy-MM-dd, the date-literal form of DataView.RowFilter expressions. Both
                ' ends are inclusive, so the same From and To returns that one day. An unparseable
                ' date throws into the outer Catch and yields an empty array.
                strFilterExpression = strFilterExpression & " and ( AttendanceDate >=#" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "#  And  AttendanceDate <=#" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# )"
                Dim datasetatt As New DataSet
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetAttendanceDetails(LoginName, strFilterExpression, datasetatt, varError)
                ' Assumes GetAttendanceDetails put at least one table into the dataset. If it did
                ' not, the index throws and the outer Catch returns what has been collected so
                ' far, here an empty array.
                If datasetatt.Tables(0).Rows.Count > 0 Then
                    For j As Integer = 0 To datasetatt.Tables(0).Rows.Count - 1
                        Dim objEmplo As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmplo.AttendanceDate = Convert.ToDateTime(datasetatt.Tables(0).Rows(j).Item("AttendanceDate").ToString).ToString("yyyy-MM-dd")
                        objEmplo.EmployeeCode = datasetatt.Tables(0).Rows(j).Item("EmployeeCode").ToString
                        objEmplo.EmployeeName = datasetatt.Tables(0).Rows(j).Item("EmployeeName").ToString
                        objEmplo.Status = datasetatt.Tables(0).Rows(j).Item("StatusCode").ToString
                        ' A date part of 1900-01-01 is shown as "-" instead of a clock time; any
                        ' other value is shown as HH:mm. OutTime below follows the same rule. A
                        ' DBNull value makes Convert.ToDateTime throw, which ends the whole call
                        ' through the outer Catch.
                        If Convert.ToDateTime(datasetatt.Tables(0).Rows(j).Item("Intime")).ToString("yyyy-MM-dd") = "1900-01-01" Then


                            objEmplo.InTime = "-"
                        Else
                            objEmplo.InTime = Convert.ToDateTime(datasetatt.Tables(0).Rows(j).Item("Intime")).ToString("HH:mm")
                        End If
                        If Convert.ToDateTime(datasetatt.Tables(0).Rows(j).Item("OutTime")).ToString("yyyy-MM-dd") = "1900-01-01" Then
                            objEmplo.OutTime = "-"
                        Else
                            objEmplo.OutTime = Convert.ToDateTime(datasetatt.Tables(0).Rows(j).Item("OutTime")).ToString("HH:mm")
                        End If
                        objEmplo.Duration = datasetatt.Tables(0).Rows(j).Item("Duration").ToString
                        objEmplo.Shift = datasetatt.Tables(0).Rows(j).Item("ShiftSName").ToString

                        objlistuser.Add(objEmplo)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If

        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        ' Serialization has its own Try. If it throws, for instance because the list exceeds the
        ' length limit, the caller gets the plain text "Maximum result length crossed." instead of
        ' JSON, so clients have to check for that string.
        Try
            Dim jsonTemp As String = js.Serialize(objlistuser)
            Return jsonTemp
        Catch ex As Exception
            Dim jsonTemp As String = "Maximum result length crossed."
            Return jsonTemp
        End Try
    End Function

    ''' <summary>
    ''' Returns raw punch records between FromDate and ToDate as JSON, newest first. Punches are
    ''' filtered by UserId, which holds the device code, rather than by EmployeeId, and Status can
    ''' add an approval filter. The date range is passed to GetPunchLogs as DateTime values rather
    ''' than written into the filter text.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetPunchLogs(ByVal LoginName As String, ByVal FromDate As String, ByVal ToDate As String, ByVal Status As String, ByVal AccessType As String, ByVal EmployeeCode As String) As String
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.MaxJsonLength = Int32.MaxValue
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try

            Dim blnExist As Boolean = False
            Dim objTempEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim EmployeeId As String = ""
            Try
                EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                objTempEmployee.EmployeeId = EmployeeId
                objTempEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                ' The device code is needed because punch rows carry it in UserId. It is used both
                ' for the "self" match and for excluding the caller in the department branch.
                objTempEmployee.DeviceCode = datasetTemp.Tables(0).Rows(0).Item("EmployeeCodeInDevice").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objTempEmployee, varError)
            Catch ex As Exception
            End Try
            If EmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""
                If AccessType = "self" Then
                    ' Quoted as a string because UserId is compared with the device code text.
                    strFilterExpression = " UserId='" & objTempEmployee.DeviceCode & "' and   DeviceLogId > 0 "
                Else
                    strFilterExpression = " CompanyId=" & objTempEmployee.CompanyId & " and "
                    Dim arrDepartments As New ArrayList
                    arrDepartments = objTempEmployee.EmployeeDepartmentList
                    strFilterExpression = strFilterExpression & " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and "
                    ' Excludes the caller's own punches from the department view, mirroring the
                    ' EmployeeId exclusion in the other queries.
                    strFilterExpression = strFilterExpression & " UserId<>'" & objTempEmployee.DeviceCode & "' "

                    If EmployeeCode <> "" Then
                        If EmployeeCode <> "All" Then
                            strFilterExpression = strFilterExpression & " and  EmployeeCode Like '%" & EmployeeCode.Replace("'", "''") & "%' "
                        End If
                    End If

                End If
                ' "All" adds nothing, and so does any value other than "Approved" or
                ' "NotApproved", so an unexpected Status returns both kinds.
                If Status = "All" Then
                ElseIf Status = "Approved" Then
                    ' IsApproved uses -1 for approved and 0 for not approved.
                    strFilterExpression = strFilterExpression & " and IsApproved=-1 "
                ElseIf Status = "NotApproved" Then
                    strFilterExpression = strFilterExpression & " and IsApproved=0 "
                End If


                Dim dtFromDate As DateTime = Nothing
                ' CDate parses with the current culture. A string it cannot read throws into the
                ' outer Catch, and the reply is an empty array.
                dtFromDate = CDate(FromDate)

                Dim dtTodate As DateTime = Nothing
                dtTodate = CDate(ToDate)

                Dim datasetdevicelogs As New DataSet
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetPunchLogs(LoginName, strFilterExpression, dtFromDate, dtTodate, datasetdevicelogs, varError)
                If datasetdevicelogs.Tables(0).Rows.Count > 0 Then
                    Dim DataTabletemp As DataTable = datasetdevicelogs.Tables(0)
                    ' Sorting the DefaultView and calling ToTable produces a new table in
                    ' LogDate-descending order. Iterating the original table would ignore the
                    ' sort.
                    DataTabletemp.DefaultView.Sort = "LogDate desc"
                    DataTabletemp = DataTabletemp.DefaultView.ToTable()

                    For j As Integer = 0 To DataTabletemp.Rows.Count - 1
                        Dim objEmplo As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmplo.LogDateTime = Convert.ToDateTime(DataTabletemp.Rows(j).Item("LogDate").ToString).ToString("yyyy-MM-dd HH:mm:ss")
                        objEmplo.Direction = DataTabletemp.Rows(j).Item("Direction").ToString
                        objEmplo.EmployeeCode = DataTabletemp.Rows(j).Item("EmployeeCode").ToString
                        objEmplo.EmployeeName = DataTabletemp.Rows(j).Item("EmployeeName").ToString
                        ' Only the text "0" counts as not approved. -1 and every other value,
                        ' including the empty string from DBNull, are reported as "Approved".
                        If DataTabletemp.Rows(j).Item("IsApproved").ToString = "0" Then
                            objEmplo.Status = "Not Approved"
                        Else
                            objEmplo.Status = "Approved"
                        End If
                        objlistuser.Add(objEmplo)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Try
            Dim jsonTemp As String = js.Serialize(objlistuser)
            Return jsonTemp
        Catch ex As Exception
            Dim jsonTemp As String = "Maximum result length crossed."
            Return jsonTemp
        End Try
    End Function


    ''' <summary>
    ''' Returns shift assignments that overlap FromDate..ToDate as JSON. Unlike the attendance
    ''' query, every piece here ends in " and ", and the final "EmployeeCode is Not Null" term
    ''' closes the chain. Each branch can therefore append pieces without handling the last
    ''' connector.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetShifts(ByVal LoginName As String, ByVal FromDate As String, ByVal ToDate As String, ByVal AccessType As String, ByVal EmployeeCode As String) As String
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.MaxJsonLength = Int32.MaxValue
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try

            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim EmployeeId As String = ""
            Try
                EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                objEmployee.EmployeeId = EmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If EmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""

                ' The three alternatives cover every overlap between an assignment and the
                ' requested range. With a request from day 10 to day 20: an assignment 12–25
                ' matches the first test (starts inside), 5–12 matches the second (ends inside),
                ' and 1–30 matches the third (spans the range). An assignment 1–9 matches none.
                strFilterExpression = " ((FromDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " FromDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "#) or " & _
                                      " (ToDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# ) or " & _
                                      " (FromDate <= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate >= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# )) and "

                ' Paired with the same trailing " and " as the date clause, so the scope
                ' conditions can follow directly.
                strFilterExpression = strFilterExpression & "   EmployeeShiftId > 0  and "

                If AccessType = "self" Then
                    strFilterExpression = strFilterExpression & " EmployeeId='" & EmployeeId & "' and "
                Else
                    strFilterExpression = strFilterExpression & " CompanyId=" & objEmployee.CompanyId & " and "

                    Dim arrDepartments As New ArrayList
                    arrDepartments = objEmployee.EmployeeDepartmentList
                    strFilterExpression = strFilterExpression & " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and "
                    strFilterExpression = strFilterExpression & " EmployeeId<>" & EmployeeId & " and "

                    If EmployeeCode <> "" Then
                        If EmployeeCode <> "All" Then
                            strFilterExpression = strFilterExpression & "  EmployeeCode Like '%" & EmployeeCode.Replace("'", "''") & "%' and  "
                        End If
                    End If

                End If
                ' Terminates the expression left open by the trailing "and" of the previous
                ' pieces. Without it the filter would end in a dangling "and" and fail to parse.
                strFilterExpression = strFilterExpression & "  EmployeeCode is Not Null "
                Dim datasetemployee As New DataSet
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetShiftDetails(LoginName, strFilterExpression, datasetemployee, varError)
                If datasetemployee.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To datasetemployee.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.ShiftCode = datasetemployee.Tables(0).Rows(i).Item("ShiftSName").ToString
                        objEmp.ShiftType = datasetemployee.Tables(0).Rows(i).Item("ShiftType").ToString
                        objEmp.FromDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Fromdate")).ToString("yyyy-MM-dd")
                        objEmp.ToDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Todate")).ToString("yyyy-MM-dd")
                        objEmp.EmployeeCode = datasetemployee.Tables(0).Rows(i).Item("EmployeeCode")
                        objEmp.EmployeeName = datasetemployee.Tables(0).Rows(i).Item("EmployeeName")
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Try
            Dim jsonTemp As String = js.Serialize(objlistuser)
            Return jsonTemp
        Catch ex As Exception
            Dim jsonTemp As String = "Maximum result length crossed."
            Return jsonTemp
        End Try
    End Function


    ''' <summary>
    ''' Returns leave entries overlapping the requested range as JSON, using the same overlap test
    ''' and scope rules as GetShifts. LeaveStatus "All" returns every entry, "Approved" returns only
    ''' IsApproved -1, and any other value returns only IsApproved 0. Each object carries the ids,
    ''' status and CreatedDate that the edit and delete methods take as input.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetEmployeeLeaveEntries(ByVal LoginName As String, ByVal FromDate As String, ByVal ToDate As String, ByVal AccessType As String, ByVal LeaveStatus As String, ByVal EmployeeCode As String) As String
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.MaxJsonLength = Int32.MaxValue
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim EmployeeId As String = ""
            Try
                EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                objEmployee.EmployeeId = EmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If EmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""

                strFilterExpression = " ((FromDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " FromDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "#) or " & _
                                      " (ToDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# ) or " & _
                                      " (FromDate <= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate >= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# )) and "
                If AccessType = "self" Then
                    strFilterExpression = strFilterExpression & " EmployeeId='" & EmployeeId & "' and "
                Else
                    strFilterExpression = strFilterExpression & " CompanyId=" & objEmployee.CompanyId & " and "

                    Dim arrDepartments As New ArrayList
                    arrDepartments = objEmployee.EmployeeDepartmentList
                    strFilterExpression = strFilterExpression & " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and "
                    strFilterExpression = strFilterExpression & " EmployeeId<>" & EmployeeId & " and "

                    If EmployeeCode <> "" Then
                        If EmployeeCode <> "All" Then
                            strFilterExpression = strFilterExpression & "  EmployeeCode Like '%" & EmployeeCode.Replace("'", "''") & "%' and  "
                        End If
                    End If

                End If
                ' Any value other than "All" and "Approved", including "NotApproved" or a
                ' misspelling, selects unapproved entries.
                If LeaveStatus <> "All" Then
                    If LeaveStatus = "Approved" Then
                        strFilterExpression = strFilterExpression & "  IsApproved= -1 and "
                    Else
                        strFilterExpression = strFilterExpression & "  IsApproved=0 and  "
                    End If
                End If

                ' Closes the chain of " and " pieces with a condition every stored entry meets.
                strFilterExpression = strFilterExpression & "  LeaveEntryId >0 "
                Dim datasetemployee As New DataSet
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveEntries(LoginName, strFilterExpression, datasetemployee, varError)
                If datasetemployee.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To datasetemployee.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.LeaveEntryId = datasetemployee.Tables(0).Rows(i).Item("LeaveEntryId")
                        objEmp.EmployeeId = datasetemployee.Tables(0).Rows(i).Item("EmployeeId")
                        objEmp.EmployeeCode = datasetemployee.Tables(0).Rows(i).Item("EmployeeCode").ToString
                        objEmp.EmployeeName = datasetemployee.Tables(0).Rows(i).Item("EmployeeName").ToString
                        objEmp.FromDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Fromdate")).ToString("yyyy-MM-dd")
                        objEmp.ToDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Todate")).ToString("yyyy-MM-dd")
                        objEmp.LeaveTypeCode = datasetemployee.Tables(0).Rows(i).Item("LeaveTypeSName").ToString
                        objEmp.LeaveStatus = datasetemployee.Tables(0).Rows(i).Item("LeaveStatus").ToString
                        objEmp.IsApproved = datasetemployee.Tables(0).Rows(i).Item("IsApproved").ToString
                        objEmp.Remarks = datasetemployee.Tables(0).Rows(i).Item("Remarks").ToString
                        objEmp.LeaveTypeId = datasetemployee.Tables(0).Rows(i).Item("LeaveTypeId").ToString
                        objEmp.ApprovedBy = datasetemployee.Tables(0).Rows(i).Item("ApprovedBy").ToString
                        ' Includes seconds. UpdateEmployeeLeave takes a CreatedDate string and
                        ' reformats it without seconds for its mail.
                        objEmp.CreatedDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("CreatedDate")).ToString("yyyy-MM-dd HH:mm:ss")
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Try
            Dim jsonTemp As String = js.Serialize(objlistuser)
            Return jsonTemp
        Catch ex As Exception
            Dim jsonTemp As String = "Maximum result length crossed."
            Return jsonTemp
        End Try
    End Function

    ''' <summary>
    ''' Computes allowance, days taken and balance per leave type for EmployeeId in LeaveYear, using
    ''' GetLeaveTypeDetails. LoginName is only checked to resolve to an employee. The figures are
    ''' computed for the EmployeeId argument, which may differ from the caller.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetEmployeeLeaveBalance(ByVal LoginName As String, ByVal EmployeeId As String, ByVal LeaveYear As String) As String
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim datasetatt As New DataSet
                Dim objTarget As New eTimeTrackLiteLibrary.Data.Master.Employee
                objTarget.EmployeeId = EmployeeId
                ' Loads the target employee so its Gender can decide which leave types get a
                ' default yearly limit.
                eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objTarget, varError)
                GetLeaveTypeDetails(EmployeeId, LeaveYear, objTarget.Gender, datasetatt, varError)
                If datasetatt.Tables(0).Rows.Count > 0 Then
                    For j As Integer = 0 To datasetatt.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.LeaveTypeId = datasetatt.Tables(0).Rows(j).Item("LeaveTypeId").ToString
                        objEmp.LeaveTypeCode = datasetatt.Tables(0).Rows(j).Item("LeaveTypeSName").ToString
                        objEmp.LeaveYear = datasetatt.Tables(0).Rows(j).Item("Year").ToString
                        objEmp.ActualLeaves = datasetatt.Tables(0).Rows(j).Item("ActualLeaves").ToString
                        objEmp.LeaveTaken = datasetatt.Tables(0).Rows(j).Item("LeaveTaken").ToString
                        objEmp.LeaveBalance = datasetatt.Tables(0).Rows(j).Item("LeaveBalance").ToString
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        ' Uses a serializer with the default MaxJsonLength; the list has one row per leave type.
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jsonTemp As String = js.Serialize(objlistuser)
        Return jsonTemp
    End Function

    ''' <summary>
    ''' Returns every leave type's id and short name as JSON once LoginName resolves to an employee.
    ''' The list is not filtered by the caller's gender.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetLeaveTypes(ByVal LoginName As String) As String

        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString

            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then

                Dim dtView As New DataView
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim datasetatt As New DataSet
                ' Fills a DataView. ToTable then copies its rows, in view order, into a standalone
                ' table that can be indexed like the other result sets.
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveTypes(dtView, varError)
                datasetatt.Tables.Add(dtView.ToTable)

                If datasetatt.Tables(0).Rows.Count > 0 Then
                    For j As Integer = 0 To datasetatt.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.LeaveTypeId = datasetatt.Tables(0).Rows(j).Item("LeaveTypeId").ToString
                        objEmp.LeaveTypeCode = datasetatt.Tables(0).Rows(j).Item("LeaveTypeSName").ToString
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jsonTemp As String = js.Serialize(objlistuser)
        Return jsonTemp
    End Function


    ''' <summary>
    ''' Returns the employees the caller can pick when acting for others. That is everyone in the
    ''' caller's departments except the caller, or just the caller when the department list is
    ''' empty. Only id, code and name are sent.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetEmployeesDetails(ByVal LoginName As String) As String
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""

                Dim arrDepartments As New ArrayList
                arrDepartments = objEmployee.EmployeeDepartmentList
                ' With departments 3 and 7 and caller 42, the filter is " DepartmentId in(3,7) and
                ' EmployeeId<>42 and   EmployeeId>0 ". With no departments it becomes
                ' "EmployeeId=42 and   EmployeeId>0". The empty list therefore never reaches
                ' Remove, which would fail with no comma present.
                If arrDepartments.Count > 0 Then
                    strFilterExpression = " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and EmployeeId<>" & objEmployee.EmployeeId & " and "
                Else
                    strFilterExpression = "EmployeeId=" & objEmployee.EmployeeId & " and "
                End If

                ' Closes the trailing "and" left by either branch.
                strFilterExpression = strFilterExpression & "  EmployeeId>0 "
                Dim datasetemployee As New DataSet
                Dim dtview As New DataView
                ' The company id is passed separately from the filter text, so the filter does not
                ' repeat it.
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDetailsWithFilterExperession(dtview, objEmployee.CompanyId, strFilterExpression, varError)
                datasetemployee.Tables.Add(dtview.ToTable)

                If datasetemployee.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To datasetemployee.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.EmployeeId = datasetemployee.Tables(0).Rows(i).Item("EmployeeId").ToString
                        objEmp.EmployeeCode = datasetemployee.Tables(0).Rows(i).Item("EmployeeCode").ToString
                        objEmp.EmployeeName = datasetemployee.Tables(0).Rows(i).Item("EmployeeName").ToString
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jsonTemp As String = js.Serialize(objlistuser)
        Return jsonTemp
    End Function


    ''' <summary>
    ''' Builds one row per leave type and adds four columns: ActualLeaves, Year, LeaveTaken and
    ''' LeaveBalance. The allowance comes from the employee's own summary when one exists for the
    ''' type. Otherwise it is YearlyLimit when the type's Gender matches or is "All", and 0 in all
    ''' other cases. Days taken are summed from the year's leave entries, scaled for partial days,
    ''' and the balance is allowance minus taken. The finished table is appended to varDatasetatt;
    ''' both callers pass a new dataset and read Tables(0).
    ''' </summary>
    Private Sub GetLeaveTypeDetails(ByVal EmployeeId As String, ByVal LeaveYear As String, ByVal Gender As String, ByRef varDatasetatt As DataSet, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim strDevice As String = "EmployeeId=" & EmployeeId
        Dim dtView As New DataView
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveTypes(dtView, objError)
        ' DataColumnCollection.Add with only a name creates String columns on the table behind the
        ' view. That is why the balance step converts with CDbl and stores the result back with
        ' CStr.
        dtView.Table.Columns.Add("ActualLeaves")
        dtView.Table.Columns.Add("Year")
        dtView.Table.Columns.Add("LeaveTaken")
        dtView.Table.Columns.Add("LeaveBalance")
        Dim dv1 As New DataView

        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeLeaveSummary(EmployeeId, LeaveYear, dv1, objError, "")
        ' When the employee has no per-type allowances at all, every type falls to the default
        ' rule in the Else branch.
        If dv1.Count > 0 Then
            Dim intRowCount As Integer = 0
            For intRowCount = 0 To dtView.Count - 1

                Dim intSourceRow As Integer = 0
                For intSourceRow = 0 To dv1.Count - 1
                    ' Exit For stops at the first summary row with the same LeaveTypeId. If a type
                    ' appears twice in the summary, only its first AllowedLeaves is used.
                    If dtView(intRowCount)("LeaveTypeId") = dv1(intSourceRow)("LeaveTypeId") Then
                        dtView(intRowCount)("ActualLeaves") = dv1(intSourceRow)("AllowedLeaves")
                        dtView(intRowCount)("Year") = LeaveYear
                        Exit For
                    End If
                Next
                ' When a For loop completes without Exit For, the counter holds one past the last
                ' index. With three summary rows and no match, intSourceRow ends at 3, equal to
                ' dv1.Count. This test therefore means "no per-employee allowance for this type".
                If dv1.Count = intSourceRow Then
                    ' Or evaluates both comparisons. The type applies when its Gender equals the
                    ' employee's or is "All". For example, a type with Gender "F" and YearlyLimit
                    ' 10 gives 10 to an employee with Gender "F" and 0 to one with "M".
                    If Gender = dtView(intRowCount)("Gender") Or dtView(intRowCount)("Gender") = "All" Then
                        dtView(intRowCount)("ActualLeaves") = dtView(intRowCount)("YearlyLimit")
                        dtView(intRowCount)("Year") = LeaveYear
                    Else
                        dtView(intRowCount)("ActualLeaves") = 0
                        dtView(intRowCount)("Year") = LeaveYear
                    End If
                End If
            Next
        Else
            Dim intRowCount As Integer = 0
            For intRowCount = 0 To dtView.Count - 1
                If Gender = dtView(intRowCount)("Gender") Or dtView(intRowCount)("Gender") = "All" Then
                    dtView(intRowCount)("ActualLeaves") = dtView(intRowCount)("YearlyLimit")
                    dtView(intRowCount)("Year") = LeaveYear
                Else
                    dtView(intRowCount)("ActualLeaves") = 0
                    dtView(intRowCount)("Year") = LeaveYear
                End If
            Next
        End If


        Dim ActualLeavesTaken As New DataView
        ' Returns the employee's leave entries for the year, one row per entry, each with
        ' LeaveTypeId, LeaveStatus and a date range. They are summed per type below.
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveSummary(EmployeeId, LeaveYear, ActualLeavesTaken, objError)
        Dim intRowCounttaken As Integer = 0
        If ActualLeavesTaken.Count > 0 Then
            For intRowCounttaken = 0 To dtView.Count - 1
                Dim intSourceRow As Integer = 0
                ' Reset for each leave type so the totals of different types do not mix.
                Dim leavecount As Double = 0
                For intSourceRow = 0 To ActualLeavesTaken.Count - 1
                    ' Each matching entry counts inclusive days. DateDiff is made absolute, so
                    ' reversed dates give the same length, and 1 is added, so a single-day entry
                    ' counts as 1. HalfDay divides by 2, QuarterDay divides by 4, "3/4Day"
                    ' multiplies by 0.75, and any other status counts full days. Example for one
                    ' type: a 3-day FullDay entry gives 3, a one-day HalfDay adds 0.5, and a
                    ' one-day QuarterDay adds 0.25, so LeaveTaken is 3.75.
                    If dtView(intRowCounttaken)("LeaveTypeId") = ActualLeavesTaken(intSourceRow)("LeaveTypeId") Then
                        If ActualLeavesTaken(intSourceRow)("LeaveStatus") = "HalfDay" Then
                            leavecount = leavecount + ((Math.Abs(DateDiff(DateInterval.Day, ActualLeavesTaken(intSourceRow)("FromDate"), ActualLeavesTaken(intSourceRow)("ToDate"))) + 1) / 2)
                        ElseIf ActualLeavesTaken(intSourceRow)("LeaveStatus") = "QuarterDay" Then
                            leavecount = leavecount + ((Math.Abs(DateDiff(DateInterval.Day, ActualLeavesTaken(intSourceRow)("FromDate"), ActualLeavesTaken(intSourceRow)("ToDate"))) + 1) / 4)
                        ElseIf ActualLeavesTaken(intSourceRow)("LeaveStatus") = "3/4Day" Then
                            leavecount = leavecount + ((Math.Abs(DateDiff(DateInterval.Day, ActualLeavesTaken(intSourceRow)("FromDate"), ActualLeavesTaken(intSourceRow)("ToDate"))) + 1) * 0.75)
                        Else
                            leavecount = leavecount + (Math.Abs(DateDiff(DateInterval.Day, ActualLeavesTaken(intSourceRow)("FromDate"), ActualLeavesTaken(intSourceRow)("ToDate"))) + 1)
                        End If
                    End If
                Next
                dtView(intRowCounttaken)("LeaveTaken") = leavecount
            Next
        Else
            ' No entries in the year means nothing taken for any type.
            For intRowCounttaken = 0 To dtView.Count - 1
                dtView(intRowCounttaken)("LeaveTaken") = 0
            Next
        End If

        Dim intRowCount2 As Integer = 0
        For intRowCount2 = 0 To dtView.Count - 1
            ' ActualLeaves "12" and LeaveTaken "3.75" give a LeaveBalance of "8.25". A negative
            ' result is stored as is, for instance "-1" when 13 days were taken against 12.
            dtView(intRowCount2)("LeaveBalance") = CStr(CDbl(dtView(intRowCount2)("ActualLeaves")) - CDbl(dtView(intRowCount2)("LeaveTaken")))
        Next

        ' ToTable copies the view, so the table added to the caller's dataset is independent of
        ' the one GetLeaveTypes produced.
        varDatasetatt.Tables.Add(dtView.ToTable)
    End Sub

    ''' <summary>
    ''' Returns, as a JSON string, the heads of the caller's own department who have notifications
    ''' enabled. Each head listed by GetDepartmentHeadListByDepartmentId is loaded again by id and
    ''' kept only when IsRecieveNotification is "-1". The reply carries each kept head's id and
    ''' name.
    ''' </summary>
    <WebMethod()> _
    Public Function GetDepartmentHeads(ByVal LoginName As String) As String
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                objEmployee.DepartmentId = datasetTemp.Tables(0).Rows(0).Item("DepartmentId").ToString
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then
                Dim arrlist As New ArrayList
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""
                ' Uses the single DepartmentId from the login row, not the caller's full
                ' department list.
                strFilterExpression = " CompanyId=" & objEmployee.CompanyId & " and DepartmentId=" & objEmployee.DepartmentId
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetDepartmentHeadListByDepartmentId(arrlist, strFilterExpression, varError)

                For Each obj As eTimeTrackLiteLibrary.Data.Common.RecordList In arrlist
                    Dim objemployeeHead As New eTimeTrackLiteLibrary.Data.Master.Employee
                    varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    objemployeeHead.EmployeeId = obj.Id
                    ' One lookup per head, reloading it by id so that IsRecieveNotification can be
                    ' read.
                    eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objemployeeHead, varError)
                    If objemployeeHead.IsRecieveNotification = "-1" Then
                        Dim tempobj As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        tempobj.EmployeeId = obj.Id
                        tempobj.EmployeeName = obj.Name
                        objlistuser.Add(tempobj)
                    End If
                Next

            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jsonTemp As String = js.Serialize(objlistuser)
        Return jsonTemp
    End Function

    ''' <summary>
    ''' Saves a new, unapproved leave request for EmployeeId and optionally mails the listed
    ''' department heads. The caller may act for EmployeeId only when it is themselves or someone in
    ''' one of their departments, as decided by CanModifyEmployeeEntry. Partial-day requests are
    ''' stored as a single day. Possible replies: the library's error text, "No sufficient balance
    ''' to apply leave.", the mail helper's text, or "Leave Request Submitted Successfully. ".
    ''' </summary>
    <WebMethod()> _
    Public Function ApplyEmployeeLeave(ByVal LoginName As String, ByVal EmployeeId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal LeaveTypeId As String, ByVal LeaveDurationStatus As String, ByVal Remarks As String, ByVal LeaveTypeName As String, ByVal DepartmentHeads As String) As String
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                objEmployee.EmployeeName = datasetTemp.Tables(0).Rows(0).Item("EmployeeName").ToString

                objEmployee.Gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeCode = datasetTemp.Tables(0).Rows(0).Item("EmployeeCode").ToString

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then
                ' Checked before anything is built, so an unauthorised call writes nothing.
                If Not CanModifyEmployeeEntry(LoginName, EmployeeId) Then
                    Return "Not authorised to apply leave for this employee."
                End If
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim objleaveentry As New eTimeTrackLiteLibrary.Data.Master.LeaveEntry
                Dim arrleaveformap As New ArrayList
                objleaveentry.LeaveEntryId = 0

                ' The From and To strings are parsed, reformatted as yyyy-MM-dd, and parsed again.
                ' This keeps only the date and drops any time part sent with the request.
                Dim dtFromDate As DateTime = CDate(FromDate)
                Dim strfromdate As String = dtFromDate.ToString("yyyy-MM-dd")
                dtFromDate = CDate(ToDate)
                Dim strToDate As String = dtFromDate.ToString("yyyy-MM-dd")

                objleaveentry.FromDate = CDate(strfromdate)
                objleaveentry.ToDate = CDate(strToDate)
                objleaveentry.Remarks = Remarks
                objleaveentry.IsApproved = 0
                objleaveentry.LeaveTypeId = LeaveTypeId
                objleaveentry.ApprovedBy = ""
                ' Every partial-day status forces ToDate to FromDate, so a HalfDay request
                ' spanning several days is stored as a single half day. A status outside the four
                ' handled values leaves LeaveStatus unset and keeps the requested ToDate.
                If LeaveDurationStatus = "FullDay" Then
                    objleaveentry.LeaveStatus = "FullDay"
                    objleaveentry.ToDate = CDate(strToDate)
                ElseIf LeaveDurationStatus = "3/4Day" Then
                    objleaveentry.LeaveStatus = "3/4Day"
                    objleaveentry.ToDate = CDate(strfromdate)
                ElseIf LeaveDurationStatus = "HalfDay" Then
                    objleaveentry.LeaveStatus = "HalfDay"
                    objleaveentry.ToDate = CDate(strfromdate)
                ElseIf LeaveDurationStatus = "QuarterDay" Then
                    objleaveentry.LeaveStatus = "QuarterDay"
                    objleaveentry.ToDate = CDate(strfromdate)
                End If
                Dim arrEmp As New ArrayList
                arrEmp.Add(EmployeeId)
                ' The entry is written for the one employee in EmployeeList. LastModifiedBy
                ' records the caller's name, not the target's.
                objleaveentry.EmployeeList = arrEmp
                objleaveentry.LastModifiedBy = objEmployee.EmployeeName

                If (objleaveentry.LeaveEntryId = 0) Then
                    eTimeTrackLiteLibrary.Manage.MobileServiceManagement.AddLeaveEntry(objleaveentry, arrleaveformap, varError)

                    ' Any message from AddLeaveEntry is returned to the client verbatim, before
                    ' the balance check and before any mail is sent.
                    If varError.Message <> "" Then
                        Dim strMessage As String = varError.Message
                        Return strMessage
                    End If
                    ' A non-empty arrleaveformap after the add is reported as insufficient
                    ' balance, and no mails are sent in that case.
                    If arrleaveformap.Count > 0 Then
                        Dim strMessage As String = "No sufficient balance to apply leave."
                        Return strMessage
                    End If

                    ' DepartmentHeads is a comma-separated list whose items start with an employee
                    ' code followed by ':'. An empty value means no mail at all.
                    If DepartmentHeads <> "" Then
                        Dim objLeaveEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
                        objLeaveEmployee.EmployeeId = EmployeeId
                        ' The mail describes the target employee, not the caller, so the target's
                        ' code, name and gender are loaded here.
                        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objLeaveEmployee, varError)
                        Dim strResponse As String = SendLeaveMailToDepartmentHead(objleaveentry, FromDate, ToDate, LeaveTypeId, LeaveTypeName, objLeaveEmployee.EmployeeId, objLeaveEmployee.EmployeeCode, objLeaveEmployee.EmployeeName, objLeaveEmployee.Gender, Remarks, DepartmentHeads)
                        ' The request is already saved at this point. A non-empty result from the
                        ' mail helper is returned instead of the success text, even though the
                        ' leave entry exists.
                        If strResponse = "" Then
                            Dim strMessage As String = "Leave Request Submitted Successfully. "
                            Return strMessage
                        Else
                            Dim strMessage As String = strResponse
                            Return strMessage
                        End If
                    Else
                        Dim strMessage As String = "Leave Request Submitted Successfully. "
                        Return strMessage
                    End If

                End If
            Else
                Dim strResult As String = "Logged in employee not exists in DB."
                Return strResult
            End If
        Catch ex As Exception
            Dim strResult As String = "Fail"
            Return strResult
        End Try

        Dim returnstring As String = "Success"
        Return returnstring
    End Function

    ''' <summary>
    ''' Deletes one leave entry by id after confirming that the caller owns it or can approve for
    ''' its owner. The id string is converted to Integer outside any Try, so a non-numeric id ends
    ''' the call with an exception instead of a reply string.
    ''' </summary>
    <WebMethod()> _
    Public Function DeleteLeaveEntry(ByVal LoginName As String, ByVal LeaveEntryId As String) As String
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim arrList As New ArrayList
        Dim Leave_Entry_Id As Integer = LeaveEntryId
        arrList.Add(Leave_Entry_Id)
        Dim datasetEntry As New DataSet
        ' Loads the entry by id to find its owner. The id is already an Integer, so only a number
        ' reaches the filter text.
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveEntries(LoginName, " LeaveEntryId=" & Leave_Entry_Id, datasetEntry, varError)
        ' OrElse stops at the first true test, so the row is indexed only when the lookup returned
        ' a table with at least one row. A missing entry gets the same refusal as a denied one.
        If datasetEntry.Tables.Count = 0 OrElse datasetEntry.Tables(0).Rows.Count = 0 OrElse Not CanModifyEmployeeEntry(LoginName, datasetEntry.Tables(0).Rows(0).Item("EmployeeId").ToString) Then
            Return "Not authorised to delete this leave entry."
        End If
        varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' The single-item list built above is passed, so exactly the checked entry is deleted.
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.DeleteLeaveEntryById(arrList, varError)
        If varError.Message <> "" Then
            Dim strMessage As String = varError.Message
            Return strMessage
        Else
            Dim strResult As String = "Leave Entry Deleted Successfully. "
            Return strResult
        End If
    End Function

    ''' <summary>
    ''' Returns True when the target employee's DepartmentId appears in the approver's
    ''' EmployeeDepartmentList. It returns False for the approver's own id, so nobody approves their
    ''' own entries, and False when the target cannot be loaded. For example, an approver with
    ''' departments 3 and 7 can approve an employee in department 7 but not one in department 5.
    ''' </summary>
    Private Function CanApproveForEmployee(ByVal objApprover As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal EmployeeId As String) As Boolean
        Dim objTarget As New eTimeTrackLiteLibrary.Data.Master.Employee
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        objTarget.EmployeeId = EmployeeId
        ' Compared before the lookup, so the self case costs no database call.
        If objTarget.EmployeeId = objApprover.EmployeeId Then
            Return False
        End If
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objTarget, varError)
        If varError.Message <> "" Then
            Return False
        End If
        ' The list is an ArrayList of Object, so each item is converted with CInt before being
        ' compared with the target's DepartmentId.
        For Each DepartmentId In objApprover.EmployeeDepartmentList
            If CInt(DepartmentId) = objTarget.DepartmentId Then
                Return True
            End If
        Next
        ' Reached when the approver has no departments or none of them matches.
        Return False
    End Function

    ''' <summary>
    ''' Decides whether LoginName may create, change or delete an entry owned by OwnerEmployeeId.
    ''' The answer is True for the owner and otherwise whatever CanApproveForEmployee decides. An
    ''' unknown login returns False before anything else is loaded. The department list is filled
    ''' before the return because CanApproveForEmployee reads it.
    ''' </summary>
    Private Function CanModifyEmployeeEntry(ByVal LoginName As String, ByVal OwnerEmployeeId As String) As Boolean
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim datasetTemp As New DataSet
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
        If datasetTemp.Tables.Count = 0 OrElse datasetTemp.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        objEmployee.EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
        objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
        ' The ids are compared as text, so OwnerEmployeeId has to match the stored id's text form,
        ' for example "42" and not "042". A mismatch falls through to the department test.
        Return objEmployee.EmployeeId.ToString = OwnerEmployeeId OrElse CanApproveForEmployee(objEmployee, OwnerEmployeeId)
    End Function

    ''' <summary>
    ''' Updates an existing leave entry and mails the employee about its new state. Any change needs
    ''' CanModifyEmployeeEntry, and setting IsApproved to True also needs CanApproveForEmployee, so
    ''' employees can edit their own leave but not approve it. PreviousApproved comes from the
    ''' client and is used only, together with IsApproved, to word the status in the mail.
    ''' </summary>
    <WebMethod()> _
    Public Function UpdateEmployeeLeave(ByVal LoginName As String, ByVal EmployeeId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal LeaveTypeId As String, ByVal LeaveTypeName As String, ByVal LeaveDurationStatus As String, ByVal Remarks As String, ByVal IsApproved As Boolean, ByVal ApprovedBy As String, ByVal LeaveEntryId As String, ByVal PreviousApproved As Boolean, ByVal CreatedDate As String) As String
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                objEmployee.EmployeeName = datasetTemp.Tables(0).Rows(0).Item("EmployeeName").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then
                If Not CanModifyEmployeeEntry(LoginName, EmployeeId) Then
                    Return "Not authorised to update this leave."
                End If
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim objleaveentry As New eTimeTrackLiteLibrary.Data.Master.LeaveEntry

                objleaveentry.LeaveEntryId = 0
                Dim dtFromDate As DateTime = CDate(FromDate)
                Dim strfromdate As String = dtFromDate.ToString("yyyy-MM-dd")
                dtFromDate = CDate(ToDate)
                Dim strToDate As String = dtFromDate.ToString("yyyy-MM-dd")

                ' LeaveEntryId arrives as text and is converted implicitly. A non-numeric value
                ' throws into the outer Catch, and the reply is "Fail".
                objleaveentry.LeaveEntryId = LeaveEntryId
                objleaveentry.FromDate = CDate(strfromdate)
                objleaveentry.ToDate = CDate(strToDate)
                objleaveentry.Remarks = Remarks
                ' Approval rights are checked only when IsApproved is True. Clearing approval
                ' needs just the modify right checked above.
                If IsApproved AndAlso Not CanApproveForEmployee(objEmployee, EmployeeId) Then
                    Return "Not authorised to approve this leave."
                End If
                If IsApproved Then
                    objleaveentry.IsApproved = -1
                Else
                    objleaveentry.IsApproved = 0
                End If

                objleaveentry.LeaveTypeId = LeaveTypeId
                objleaveentry.ApprovedBy = ""
                Dim strapprovalstatus As String = ""

                ' The approver's name is set only when approving. An unapproved entry is sent to
                ' the update with an empty ApprovedBy.
                If IsApproved Then
                    strapprovalstatus = "Approved"
                    objleaveentry.ApprovedBy = objEmployee.EmployeeName
                Else
                    strapprovalstatus = "Not Approved"
                    objleaveentry.ApprovedBy = ""
                End If
                ' Same normalisation as ApplyEmployeeLeave: partial-day statuses force the stored
                ' ToDate to FromDate.
                If LeaveDurationStatus = "FullDay" Then
                    objleaveentry.LeaveStatus = "FullDay"
                    objleaveentry.ToDate = CDate(strToDate)
                ElseIf LeaveDurationStatus = "3/4Day" Then
                    objleaveentry.LeaveStatus = "3/4Day"
                    objleaveentry.ToDate = CDate(strfromdate)
                ElseIf LeaveDurationStatus = "HalfDay" Then
                    objleaveentry.LeaveStatus = "HalfDay"
                    objleaveentry.ToDate = CDate(strfromdate)
                ElseIf LeaveDurationStatus = "QuarterDay" Then
                    objleaveentry.LeaveStatus = "QuarterDay"
                    objleaveentry.ToDate = CDate(strfromdate)
                End If
                Dim arrEmp As New ArrayList
                arrEmp.Add(EmployeeId)
                objleaveentry.EmployeeList = arrEmp
                objleaveentry.LastModifiedBy = objEmployee.EmployeeName
                objleaveentry.EmployeeId = EmployeeId

                ' The update and the employee mail happen only for a positive id.
                If (objleaveentry.LeaveEntryId > 0) Then
                    eTimeTrackLiteLibrary.Manage.MobileServiceManagement.UpdateLeaveEntryById(objleaveentry, varError)

                    ' The error text is returned before any mail is built, so the employee is
                    ' notified only of updates that saved without a message.
                    If varError.Message <> "" Then
                        Dim strErrorMessage As String = varError.Message
                        Return strErrorMessage
                    End If

                    Dim strDay As String = ""
                    ' CreatedDate only feeds the Date Applied field of the mail. A value CDate
                    ' cannot read leaves that field blank instead of failing the update.
                    Try
                        dtFromDate = CDate(CreatedDate)
                        Dim strdateadded As String = dtFromDate.ToString("yyyy-MM-dd HH:mm")
                        strDay = strdateadded
                    Catch ex As Exception
                        strDay = ""
                    End Try

                    ' Status text for the mail, by case: not approved before and approved now
                    ' gives "Approved"; approved before and not now gives "cancel"; not approved
                    ' in both gives "Not Approved"; approved in both keeps "Approved" from the
                    ' earlier assignment. GenerateLeaveTemplates turns "cancel" into the
                    ' "Cancelled By" label.
                    If PreviousApproved <> IsApproved Then
                        strapprovalstatus = "cancel"
                        If IsApproved Then
                            strapprovalstatus = "Approved"
                        End If
                    ElseIf PreviousApproved = IsApproved And IsApproved = False Then
                        strapprovalstatus = "Not Approved"
                    End If
                    ' Runs after the entry was saved, so it changes only the name shown in the
                    ' mail. The update received an empty ApprovedBy for an unapproved entry, but
                    ' the mail names the person who made the change.
                    If objleaveentry.ApprovedBy = "" Then
                        objleaveentry.ApprovedBy = objEmployee.EmployeeName
                    End If
                    Dim objTempEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
                    Dim varError12 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    objTempEmployee.EmployeeId = EmployeeId
                    eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objTempEmployee, varError12)
                    Dim totaldays As Integer = DateDiff(DateInterval.Day, CDate(FromDate), CDate(ToDate)) + 1
                    ' The mail uses the FromDate and ToDate strings as received, not the dates set
                    ' on the entry. A HalfDay update spanning two days is therefore mailed with
                    ' both days, while the update was given ToDate equal to FromDate. A date that
                    ' GenerateLeaveTemplates cannot parse throws after the update has been saved,
                    ' and the reply then becomes "Fail".
                    Dim strMessageleave As String = GenerateLeaveTemplates(objTempEmployee.EmployeeName, LeaveTypeName, strapprovalstatus, strDay, FromDate, totaldays, Remarks, objleaveentry.ApprovedBy, ToDate, objleaveentry.LeaveStatus)
                    ' EmployeeId is converted from String to the Integer parameter here. The
                    ' subject status is derived again inside from the same two flags.
                    SendLeaveMailToEmployee(EmployeeId, strMessageleave, IsApproved, PreviousApproved)
                    Dim strMessage As String = "Leave Entry Updated Successfully. "
                    Return strMessage
                End If

            Else
                Dim strResult As String = "Logged in employee not exists in DB."
                Return strResult
            End If

        Catch ex As Exception
            Dim strResult As String = "Fail"
            Return strResult
        End Try
        Dim returnstring As String = "Success"
        Return returnstring
    End Function

    ''' <summary>
    ''' Mails a leave request to each listed department head. It returns the result of the last
    ''' Sendmail call made, or an empty string when no head had an email address. Each
    ''' comma-separated item of DepartmentHeads is split on ':' and only the part before the first
    ''' ':' is used, as an employee code; for example, "E1:x,E2:y" looks up E1 and E2. The subject
    ''' and body are built once and shared by every recipient.
    ''' </summary>
    Public Function SendLeaveMailToDepartmentHead(ByVal objLeaveEntry As eTimeTrackLiteLibrary.Data.Master.LeaveEntry, ByVal FromDateVal As String, ByVal ToDateVal As String, ByVal LeaveTypeId As String, ByVal LeaveTypeName As String, ByVal EmployeeId As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal Gender As String, ByVal Remarks As String, ByVal DepartmentHeads As String) As String
        Dim strmessagesend As String = ""
        Dim strFromDate = FromDateVal
        Dim strToDate = ToDateVal
        ' The dates go into the subject exactly as the client sent them, whereas the OD version
        ' reformats them.
        Dim strSubject As String = LeaveTypeName & " Leave Applied By Employee '" & EmployeeCode & ":" & EmployeeName & "' from " & strFromDate & " To " & strToDate

        ' The body includes a leave summary table, so building it costs a leave-type lookup plus a
        ' full GetLeaveTypeDetails calculation for the employee.
        Dim strMessage As String = GenerateMailBodyContentForLeave(objLeaveEntry, EmployeeId, EmployeeCode, Gender, EmployeeName, LeaveTypeId, Remarks)
        strMessage = strMessage & "<br />" & "To Approve the Leave of <b>" & EmployeeName & "</b> , use Attendance Portal Link/MobileApp." & "<br />"

        'Send Mail
        Dim objTempMailManagementForUserCreation As String = ""
        Dim strfinalemail As String = ""
        Dim departmentheadsarray As String() = DepartmentHeads.Split(",")
        Dim loopi As Integer = 0
        ' String.Split returns at least one element, so this test always passes. An empty
        ' DepartmentHeads would produce one empty code, but the caller here only calls this method
        ' when DepartmentHeads is not empty.
        If departmentheadsarray.Length > 0 Then
            While loopi < departmentheadsarray.Length
                Dim EmployeeCodePEmail As String = departmentheadsarray(loopi).ToString
                Dim separator As Char() = ":".ToCharArray
                Dim words() As String = EmployeeCodePEmail.Split(separator)
                strfinalemail = ""
                strfinalemail = strMessage
                objTempMailManagementForUserCreation = "Attendance URL address"
                Dim objemp As New eTimeTrackLiteLibrary.Data.Master.Employee
                Dim error1 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objemp.EmployeeCode = words(0).ToString
                eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsByCode(objemp, error1)
                ' A head is skipped silently when the lookup reports an error or finds no email.
                ' Only heads with an address are mailed, and each send overwrites strmessagesend.
                If error1.Message = "" And objemp.Email <> "" Then
                    strmessagesend = eTimeTrackLiteLibrary.Manage.MailManagement.Sendmail(objemp.Email, strSubject, strfinalemail, True, False)
                End If
                loopi = loopi + 1
            End While
        End If
        Return strmessagesend

    End Function

    ''' <summary>
    ''' Builds the HTML body of the request mail sent to department heads. It contains a header, the
    ''' applicant's code and name, the leave type's full and short names with the duration status,
    ''' the stored From and To dates as dd-MMM-yyyy, and the remarks. A nested table then lists
    ''' allowed and taken leave for every type. Values are inserted into the markup as given.
    ''' </summary>
    Public Function GenerateMailBodyContentForLeave(ByVal objLeaveEntry As eTimeTrackLiteLibrary.Data.Master.LeaveEntry, ByVal EmployeeId As String, ByVal EmployeeCode As String, ByVal Gender As String, ByVal EmployeeName As String, ByVal LeaveTypeId As String, ByVal Remarks As String) As String
        Dim strmessage As String = ""

        strmessage = strmessage & "<table cellpadding='0' cellspacing='0' style='border-right: #CCCCCC thin solid; border-top: #CCCCCC thin solid; border-left: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid;font-family:Verdana; font-size: 13px;'>"
        strmessage = strmessage & "<tr>"
        strmessage = strmessage & "<td colspan='2' align='center'  style=' border-bottom: #CCCCCC thin solid; font-family:Verdana; font-size: 15px;background-color: #365167;color: White;'>&nbsp;<b>Leave Application </b>"
        strmessage = strmessage & "</td>"
        strmessage = strmessage & " </tr>"
        strmessage = strmessage & " <tr>"

        strmessage = strmessage & " <td align='right' style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;From:&nbsp;&nbsp;</b>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & " <td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & "&nbsp;&nbsp;" & EmployeeCode & ":" & EmployeeName
        strmessage = strmessage & "</td></tr>"

        strmessage = strmessage & "<tr>"
        strmessage = strmessage & " <td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' >"
        strmessage = strmessage & "<b>&nbsp;&nbsp; Leave Applied:&nbsp;&nbsp;</b> "
        strmessage = strmessage & " </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        Dim objLeaveType As New eTimeTrackLiteLibrary.Data.Master.LeaveType
        objLeaveType.LeaveTypeId = LeaveTypeId
        Dim objerror As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' The leave type is loaded by id so the mail can show both its full and short names.
        eTimeTrackLiteLibrary.Manage.LeaveTypeManagement.GetLeaveTypeDetailsById(objLeaveType, objerror)
        strmessage = strmessage & " &nbsp;&nbsp;" & objLeaveType.LeaveTypeFName & "(" & objLeaveType.LeaveTypeSName & ")" & "&nbsp;" & objLeaveEntry.LeaveStatus
        strmessage = strmessage & "</td> </tr>"

        strmessage = strmessage & "<tr>"

        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;From Date:&nbsp;&nbsp;</b>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        ' Uses the dates set on the entry, so a partial-day request shows the same day as From and
        ' To.
        strmessage = strmessage & "&nbsp;&nbsp;" & objLeaveEntry.FromDate.ToString("dd-MMM-yyyy")
        strmessage = strmessage & " </td></tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;To Date:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "   <td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & " &nbsp;&nbsp;" & objLeaveEntry.ToDate.ToString("dd-MMM-yyyy")
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' > <b>&nbsp;&nbsp;Remarks:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & " &nbsp;&nbsp;" & Remarks
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"


        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td colspan='2' align='center'  style=' border-top: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid; background-color: #365167; font-family:Verdana; font-size: 15px;color: White;'> &nbsp;<strong>Leave Summary </strong>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & " </tr>"
        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td colspan='2'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;' >"
        strmessage = strmessage & "  <table  cellpadding='0' cellspacing='0' >"
        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<th   style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ' >&nbsp;&nbsp;&nbsp;Leave Type&nbsp;&nbsp;&nbsp;</th>"
        strmessage = strmessage & "<th style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4; ' >&nbsp;&nbsp;&nbsp;Allowed Leave&nbsp;&nbsp;&nbsp;</th>"
        strmessage = strmessage & "<th style='  border-bottom: #CCCCCC 1px solid;width:360px;background-color: #cbe0f4;' >&nbsp;&nbsp;&nbsp;Leave Taken</th>"
        strmessage = strmessage & "</tr>"
        Dim datasetatt As New DataSet
        objerror = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' The summary uses the current calendar year of the server clock, not the year of the
        ' leave dates. A request for next January is mailed with this year's figures.
        GetLeaveTypeDetails(EmployeeId, Now.Year.ToString, Gender, datasetatt, objerror)
        Dim dtLeaveType As DataTable = datasetatt.Tables(0)
        For l As Integer = 0 To dtLeaveType.Rows.Count - 1
            strmessage = strmessage & " <tr>"
            strmessage = strmessage & "<td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;' >" & "&nbsp;&nbsp;" & dtLeaveType.Rows(l).Item("LeaveTypeSName").ToString & "&nbsp;&nbsp;" & "</td>"
            strmessage = strmessage & "<td   style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; ' >" & "&nbsp;&nbsp;" & dtLeaveType.Rows(l).Item("ActualLeaves").ToString & "&nbsp;&nbsp;" & "</td>"
            strmessage = strmessage & "<td   style='  border-bottom: #CCCCCC 1px solid;width:360px' >" & "&nbsp;&nbsp;" & dtLeaveType.Rows(l).Item("LeaveTaken").ToString & "&nbsp;&nbsp;" & "</td>"
            strmessage = strmessage & "</tr>"
        Next

        strmessage = strmessage & "</table>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & " </tr>"
        strmessage = strmessage & "</table>"

        Return strmessage
    End Function

    'Used to generate HTML Template which will be send to User On Leave Approving or GeneratingLeaveTemplate
    Public Function GenerateLeaveTemplates(ByVal EmpName As String, ByVal LeaveType As String, ByVal LeaveStatus As String, ByVal DateApplied As String, ByVal FromDate As String, ByVal Days As String, ByVal ApprovalRemarks As String, ByVal ApprovedBy As String, ByVal ToDate As String, ByVal LeaveAppliedFor As String) As String
        Dim StringMessage As String = ""

        ' IIf is a function, so both branches are always evaluated. That is harmless here because
        ' each branch is a string literal.
        Dim stringapprovalstaus As String = IIf(LeaveStatus = "cancel", "Cancelled By", IIf(LeaveStatus = "Not Approved", "Not Approved By", "Approved by"))
        StringMessage = StringMessage & "<table cellspacing='0' cellpadding='0' style='border-left: #999999 thin solid; border-right: #999999 thin solid; '>"
        StringMessage = StringMessage & "<tr style='background-color:#80C0FF;'>"
        StringMessage = StringMessage & "<td colspan='3' align='center' style='height: 26px'>"
        StringMessage = StringMessage & "&nbsp; <strong>" & EmpName & "</strong></td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	 height: 26px;'><b>Leave Type:&nbsp;</b>" & LeaveType & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	 height: 26px;'><b>LeaveStatus:&nbsp;</b>" & LeaveStatus & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Date Applied:&nbsp;</b>" & DateApplied & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"

        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>From Date:&nbsp;</b>" & CDate(FromDate).ToString("dd-MMM-yyyy") & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>To Date:&nbsp;</b>" & CDate(ToDate).ToString("dd-MMM-yyyy") & "&nbsp;&nbsp;</td>"
        ' LeaveAppliedFor is the duration status, such as "HalfDay", shown as given.
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Leave Applied:&nbsp;</b>" & LeaveAppliedFor & "</td>"
        StringMessage = StringMessage & "</tr>"

        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Approval Remarks</b></td>"
        StringMessage = StringMessage & "<td colspan='2' style='width:350px;font-family: Verdana;font-size: 11px;color: #000000;'>" & ApprovalRemarks & "</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>" & stringapprovalstaus & "</b></td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'>" & ApprovedBy & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr style='background-color:#80C0FF;'>"
        StringMessage = StringMessage & "<td colspan='3' align='center' style='height: 26px'>&nbsp; </td></tr>"
        StringMessage = StringMessage & "</table>"
        Return StringMessage
    End Function

    ''' <summary>
    ''' Mails MailContent to the employee with a subject ending in the new state. The state is
    ''' "Approved" when IsApproved is True, "Not Approved" when both flags are False, and
    ''' "Cancelled" when approval was removed. The address comes from GetEmployeeotherDetailsById.
    ''' Any exception from Sendmail is swallowed, so a failed send does not change the reply of the
    ''' calling web method.
    ''' </summary>
    Public Sub SendLeaveMailToEmployee(ByVal EmployeeId As Integer, ByVal MailContent As String, ByVal IsApproved As Boolean, ByVal PreviousApproved As Boolean)
        Dim Status As String = "Cancelled"
        If PreviousApproved = IsApproved And IsApproved = False Then
            Status = "Not Approved"
        ElseIf IsApproved Then
            Status = "Approved"
        End If
        Dim objTempEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        objTempEmployee.EmployeeId = EmployeeId
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsById(objTempEmployee, varError)

        Dim strsubject As String = "Your leave request has been " & Status
        Dim strmailid As String = ""
        strmailid = objTempEmployee.Email
        Try
            Dim objTempMailManagementForUserCreation As String = eTimeTrackLiteLibrary.Manage.MailManagement.Sendmail(strmailid, strsubject, MailContent, True, False)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the entries found by GetODEntries that overlap the requested range, as JSON. It uses
    ''' the same overlap test, scope rules and approval filter as GetEmployeeLeaveEntries. Each
    ''' object includes both begin/end time pairs, Duration, IsApproved and CreatedDate.
    ''' </summary>
    <WebMethod(), System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Function GetEmployeeODEntries(ByVal LoginName As String, ByVal FromDate As String, ByVal ToDate As String, ByVal AccessType As String, ByVal ODStatus As String, ByVal EmployeeCode As String) As String
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.MaxJsonLength = Int32.MaxValue
        Dim objlistuser As New List(Of eTimeTrackLiteLibrary.Manage.EmployeeObj)
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim EmployeeId As String = ""
            Try
                EmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                objEmployee.EmployeeId = EmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If EmployeeId <> "" Then

                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim strFilterExpression As String = ""

                ' Same three-way overlap test as for shifts and leave: an entry starts inside the
                ' range, ends inside it, or spans it.
                strFilterExpression = " ((FromDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " FromDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "#) or " & _
                                      " (ToDate >= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate <= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# ) or " & _
                                      " (FromDate <= #" & Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") & "# and " & _
                                      " ToDate >= #" & Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") & "# )) and "
                If AccessType = "self" Then
                    strFilterExpression = strFilterExpression & " EmployeeId='" & EmployeeId & "' and "
                Else
                    strFilterExpression = strFilterExpression & " CompanyId=" & objEmployee.CompanyId & " and "

                    Dim arrDepartments As New ArrayList
                    arrDepartments = objEmployee.EmployeeDepartmentList
                    strFilterExpression = strFilterExpression & " DepartmentId in("
                    For Each objDeptId As Integer In arrDepartments
                        strFilterExpression = strFilterExpression & objDeptId & ","
                    Next
                    ' As in the other queries, an empty department list leaves no comma to cut, so
                    ' Remove throws and the outer Catch returns an empty array.
                    strFilterExpression = strFilterExpression.Remove(strFilterExpression.LastIndexOf(",")) & ") and "
                    strFilterExpression = strFilterExpression & " EmployeeId<>" & EmployeeId & " and "

                    If EmployeeCode <> "" Then
                        If EmployeeCode <> "All" Then
                            strFilterExpression = strFilterExpression & "  EmployeeCode Like '%" & EmployeeCode.Replace("'", "''") & "%' and  "
                        End If
                    End If

                End If
                ' As with leave, any value other than "All" and "Approved" selects unapproved
                ' entries.
                If ODStatus <> "All" Then
                    If ODStatus = "Approved" Then
                        strFilterExpression = strFilterExpression & "  IsApproved= -1 and "
                    Else
                        strFilterExpression = strFilterExpression & "  IsApproved=0 and  "
                    End If
                End If

                ' Closes the trailing "and" with a condition every stored entry meets.
                strFilterExpression = strFilterExpression & "  SpecialEntryId >0 "
                Dim datasetemployee As New DataSet
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetODEntries(LoginName, strFilterExpression, datasetemployee, varError)
                If datasetemployee.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To datasetemployee.Tables(0).Rows.Count - 1
                        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeObj
                        objEmp.EmployeeCode = datasetemployee.Tables(0).Rows(i).Item("EmployeeCode").ToString
                        objEmp.EmployeeName = datasetemployee.Tables(0).Rows(i).Item("EmployeeName").ToString
                        objEmp.SpecialEntryId = datasetemployee.Tables(0).Rows(i).Item("SpecialEntryId").ToString
                        objEmp.SpecialType = datasetemployee.Tables(0).Rows(i).Item("SpecialType").ToString
                        objEmp.EmployeeId = datasetemployee.Tables(0).Rows(i).Item("EmployeeId").ToString
                        objEmp.FromDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Fromdate")).ToString("yyyy-MM-dd")
                        objEmp.ToDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("Todate")).ToString("yyyy-MM-dd")
                        objEmp.Duration = datasetemployee.Tables(0).Rows(i).Item("Duration").ToString
                        objEmp.BeginTime = datasetemployee.Tables(0).Rows(i).Item("BeginTime").ToString
                        objEmp.EndTime = datasetemployee.Tables(0).Rows(i).Item("EndTime").ToString
                        objEmp.BeginTime2 = datasetemployee.Tables(0).Rows(i).Item("BeginTime2").ToString
                        objEmp.EndTime2 = datasetemployee.Tables(0).Rows(i).Item("EndTime2").ToString
                        objEmp.IsApproved = datasetemployee.Tables(0).Rows(i).Item("IsApproved").ToString
                        objEmp.Remarks = datasetemployee.Tables(0).Rows(i).Item("Remarks").ToString
                        objEmp.CreatedDate = Convert.ToDateTime(datasetemployee.Tables(0).Rows(i).Item("CreatedDate")).ToString("yyyy-MM-dd HH:mm:ss")
                        objlistuser.Add(objEmp)
                    Next
                End If
            Else
                Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
                Return js1.Serialize(objlistuser)
            End If
        Catch ex As Exception
            Dim js1 As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return js1.Serialize(objlistuser)
        End Try
        Try
            Dim jsonTemp As String = js.Serialize(objlistuser)
            Return jsonTemp
        Catch ex As Exception
            Dim jsonTemp As String = "Maximum result length crossed."
            Return jsonTemp
        End Try
    End Function


    ''' <summary>
    ''' Saves a new, unapproved OD entry for EmployeeId with the given dates, times and duration,
    ''' then optionally mails the listed department heads. Authorisation works as for leave, but
    ''' there is no balance step; after saving, the only failure replies are a library error or the
    ''' mail helper's text. Library errors are returned with "::Error from Server" appended, so the
    ''' client can tell them apart from other replies.
    ''' </summary>
    <WebMethod()> _
    Public Function ApplyEmployeeOD(ByVal LoginName As String, ByVal EmployeeId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal Duration As String, ByVal Remarks As String, ByVal DepartmentHeads As String) As String
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                objEmployee.EmployeeName = datasetTemp.Tables(0).Rows(0).Item("EmployeeName").ToString
                objEmployee.Gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeCode = datasetTemp.Tables(0).Rows(0).Item("EmployeeCode").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            If loginEmployeeId <> "" Then
                If Not CanModifyEmployeeEntry(LoginName, EmployeeId) Then
                    Return "Not authorised to apply OD for this employee."
                End If
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim objSpecialentry As New eTimeTrackLiteLibrary.Data.Master.SpecialEntry
                Dim arrodformap As New ArrayList
                objSpecialentry.SpecialEntryId = 0

                ' Same date normalisation as for leave: parse, format as yyyy-MM-dd, and parse
                ' again, dropping any time part. BeginTime, EndTime and Duration are stored as the
                ' strings received.
                Dim dtFromDate As DateTime = CDate(FromDate)
                Dim strfromdate As String = dtFromDate.ToString("yyyy-MM-dd")
                dtFromDate = CDate(ToDate)
                Dim strToDate As String = dtFromDate.ToString("yyyy-MM-dd")

                objSpecialentry.FromDate = CDate(strfromdate)
                objSpecialentry.ToDate = CDate(strToDate)
                objSpecialentry.Remarks = Remarks
                objSpecialentry.IsApproved = 0
                objSpecialentry.BeginTime = BeginTime
                objSpecialentry.EndTime = EndTime
                objSpecialentry.Duration = Duration
                objSpecialentry.SpecialType = "OD"
                objSpecialentry.EmployeeId = EmployeeId
                ' EmployeeList holds just the one target employee, taken from the entry's
                ' EmployeeId.
                arrodformap.Add(objSpecialentry.EmployeeId)
                objSpecialentry.EmployeeList = arrodformap
                objSpecialentry.LastModifiedBy = objEmployee.EmployeeName
                objSpecialentry.ApprovedBy = ""


                If (objSpecialentry.SpecialEntryId = 0) Then
                    eTimeTrackLiteLibrary.Manage.MobileServiceManagement.AddODEntry(objSpecialentry, varError)

                    If varError.Message <> "" Then
                        Dim strMessage As String = varError.Message & "::Error from Server"
                        Return strMessage
                    End If

                    If DepartmentHeads <> "" Then
                        Dim objODEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
                        objODEmployee.EmployeeId = objSpecialentry.EmployeeId
                        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objODEmployee, varError)
                        ' The request is already saved at this point. A non-empty mail result
                        ' replaces the success text in the reply.
                        Dim strResponse As String = SendODMailToDepartmentHead(FromDate, ToDate, BeginTime, EndTime, objODEmployee.EmployeeId, objODEmployee.EmployeeCode, objODEmployee.EmployeeName, objODEmployee.Gender, Remarks, DepartmentHeads)
                        If strResponse = "" Then
                            Dim strMessage As String = "OD Request Submitted Successfully. "
                            Return strMessage
                        Else
                            Dim strMessage As String = strResponse
                            Return strMessage
                        End If
                    Else
                        Dim strMessage As String = "OD Request Submitted Successfully. "
                        Return strMessage
                    End If

                End If
            Else
                Dim strResult As String = "Logged in employee not exists in DB."
                Return strResult
            End If
        Catch ex As Exception
            Dim strResult As String = "Fail"
            Return strResult
        End Try

        Dim returnstring As String = "Success"
        Return returnstring
    End Function

    ''' <summary>
    ''' Deletes one OD entry after the same ownership check as DeleteLeaveEntry. The id is converted
    ''' to Integer outside any Try, so non-numeric input ends the call with an exception.
    ''' </summary>
    <WebMethod()> _
    Public Function DeleteODEntry(ByVal LoginName As String, ByVal ODEntryId As String) As String
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim arrList As New ArrayList
        Dim OD_Entry_Id As Integer = ODEntryId
        arrList.Add(OD_Entry_Id)
        Dim datasetEntry As New DataSet
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetODEntries(LoginName, " SpecialEntryId=" & OD_Entry_Id, datasetEntry, varError)
        ' Short-circuits so the row is indexed only when the lookup found it. "Not found" and "not
        ' allowed" give the same reply.
        If datasetEntry.Tables.Count = 0 OrElse datasetEntry.Tables(0).Rows.Count = 0 OrElse Not CanModifyEmployeeEntry(LoginName, datasetEntry.Tables(0).Rows(0).Item("EmployeeId").ToString) Then
            Return "Not authorised to delete this OD entry."
        End If
        varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.MobileServiceManagement.DeleteODEntryById(arrList, varError)
        If varError.Message <> "" Then
            Dim strMessage As String = varError.Message
            Return strMessage
        Else
            Dim strResult As String = "OD Entry Deleted Successfully. "
            Return strResult
        End If
    End Function

    ''' <summary>
    ''' Updates an OD entry and mails the employee, following the same rules as UpdateEmployeeLeave.
    ''' Any change needs the modify right, and approving also needs the approve right. The
    ''' approver's name is set only on approval, and the mail status is worded from PreviousApproved
    ''' and IsApproved.
    ''' </summary>
    <WebMethod()> _
    Public Function UpdateEmployeeOD(ByVal LoginName As String, ByVal EmployeeId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal Duration As String, ByVal Remarks As String, ByVal IsApproved As Boolean, ApprovedBy As String, ByVal ODEntryId As String, ByVal PreviousApproved As Boolean, ByVal CreatedDate As String) As String
        Try
            Dim blnExist As Boolean = False
            Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim datasetTemp As New DataSet
            Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, datasetTemp, varError)
            Dim loginEmployeeId As String = ""
            Dim gender As String = ""
            Try
                loginEmployeeId = datasetTemp.Tables(0).Rows(0).Item("EmployeeId").ToString
                gender = datasetTemp.Tables(0).Rows(0).Item("Gender").ToString
                objEmployee.EmployeeId = loginEmployeeId
                objEmployee.CompanyId = datasetTemp.Tables(0).Rows(0).Item("CompanyId").ToString
                objEmployee.EmployeeName = datasetTemp.Tables(0).Rows(0).Item("EmployeeName").ToString
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, varError)
            Catch ex As Exception
            End Try
            Dim strapprovalstatus As String = ""
            If loginEmployeeId <> "" Then
                If Not CanModifyEmployeeEntry(LoginName, EmployeeId) Then
                    Return "Not authorised to update this OD entry."
                End If
                varError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                Dim objSpecialentry As New eTimeTrackLiteLibrary.Data.Master.SpecialEntry
                objSpecialentry.SpecialEntryId = 0

                Dim dtFromDate As DateTime = CDate(FromDate)
                Dim strfromdate As String = dtFromDate.ToString("yyyy-MM-dd")
                dtFromDate = CDate(ToDate)
                Dim strToDate As String = dtFromDate.ToString("yyyy-MM-dd")

                ' ODEntryId is converted implicitly. Non-numeric text throws into the outer Catch
                ' and gives "Fail".
                objSpecialentry.SpecialEntryId = ODEntryId
                objSpecialentry.FromDate = CDate(strfromdate)
                objSpecialentry.ToDate = CDate(strToDate)
                objSpecialentry.Remarks = Remarks
                ' Clearing approval needs only the modify right checked above.
                If IsApproved AndAlso Not CanApproveForEmployee(objEmployee, EmployeeId) Then
                    Return "Not authorised to approve this OD entry."
                End If
                If IsApproved Then
                    objSpecialentry.IsApproved = -1
                Else
                    objSpecialentry.IsApproved = 0
                End If

                objSpecialentry.ApprovedBy = ""

                If IsApproved Then
                    objSpecialentry.ApprovedBy = objEmployee.EmployeeName
                Else
                    objSpecialentry.ApprovedBy = ""
                End If

                objSpecialentry.Duration = Duration
                objSpecialentry.BeginTime = BeginTime
                objSpecialentry.EndTime = EndTime
                objSpecialentry.Duration = Duration
                objSpecialentry.SpecialType = "OD"


                Dim arrEmp As New ArrayList
                arrEmp.Add(EmployeeId)
                objSpecialentry.EmployeeList = arrEmp
                objSpecialentry.LastModifiedBy = objEmployee.EmployeeName
                objSpecialentry.EmployeeId = EmployeeId

                If (objSpecialentry.SpecialEntryId > 0) Then
                    eTimeTrackLiteLibrary.Manage.MobileServiceManagement.UpdateODEntryById(objSpecialentry, varError)

                    If varError.Message <> "" Then
                        Dim strErrorMessage As String = varError.Message
                        Return strErrorMessage
                    End If

                    Dim strDay As String = ""
                    Try
                        dtFromDate = CDate(CreatedDate)
                        Dim strdateadded As String = dtFromDate.ToString("yyyy-MM-dd HH:mm")
                        strDay = strdateadded
                    Catch ex As Exception
                        strDay = ""
                    End Try

                    ' Same mapping as for leave, with one difference. Newly approved gives
                    ' "Approved", approval removed gives "cancel", and still unapproved gives "Not
                    ' Approved". Still approved keeps the empty initial value, which
                    ' GenerateODTemplates labels "Approved by" and shows as an empty status.
                    If PreviousApproved <> IsApproved Then
                        strapprovalstatus = "cancel"
                        If IsApproved Then
                            strapprovalstatus = "Approved"
                        End If
                    ElseIf PreviousApproved = IsApproved And IsApproved = False Then
                        strapprovalstatus = "Not Approved"
                    End If

                    ' Affects only the mail. The entry has already been updated with an empty
                    ' ApprovedBy when not approved.
                    If objSpecialentry.ApprovedBy = "" Then
                        objSpecialentry.ApprovedBy = objEmployee.EmployeeName
                    End If

                    Dim objTempEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
                    Dim varError12 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    objTempEmployee.EmployeeId = EmployeeId
                    eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(objTempEmployee, varError12)
                    Dim totaldays As Integer = DateDiff(DateInterval.Day, CDate(FromDate), CDate(ToDate)) + 1
                    ' Times come from the entry and dates from the raw request strings.
                    ' GenerateODTemplates parses all four with CDate, so an unreadable one throws
                    ' after the update and the reply becomes "Fail".
                    Dim strMessageod As String = GenerateODTemplates(objTempEmployee.EmployeeName, strapprovalstatus, strDay, FromDate, objSpecialentry.BeginTime, objSpecialentry.EndTime, Remarks, objSpecialentry.ApprovedBy, ToDate)
                    SendODMailToEmployee(EmployeeId, strMessageod, IsApproved, PreviousApproved)
                    Dim strMessage As String = "OD Entry Updated Successfully. "
                    Return strMessage
                End If
            Else
                Dim strResult As String = "Logged in employee not exists in DB."
                Return strResult
            End If
        Catch ex As Exception
            Dim strResult As String = "Fail"
            Return strResult
        End Try
        Dim returnstring As String = "Success"
        Return returnstring
    End Function

    ''' <summary>
    ''' Mails an OD request to each department head whose code is listed in DepartmentHeads. It uses
    ''' the same comma and colon parsing and the same return rule as the leave version: the result
    ''' of the last Sendmail, or empty if none was sent.
    ''' </summary>
    Public Function SendODMailToDepartmentHead(ByVal FromDateVal As String, ByVal ToDateVal As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal EmployeeId As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal Gender As String, ByVal Remarks As String, ByVal DepartmentHeads As String) As String
        Dim strmessagesend As String = ""
        Dim strFromDate = FromDateVal
        Dim strToDate = ToDateVal
        ' Unlike the leave subject, the dates are parsed and shown as dd-MMM-yyyy. An unreadable
        ' date throws back to ApplyEmployeeOD, whose Catch then replies "Fail" although the entry
        ' is already saved.
        Dim strSubject As String = " OD Applied By Employee '" & EmployeeCode & ":" & EmployeeName & "' from " & CDate(strFromDate).ToString("dd-MMM-yyyy") & " To " & CDate(strToDate).ToString("dd-MMM-yyyy")

        Dim strMessage As String = GenerateMailBodyContentForOD(FromDateVal, ToDateVal, BeginTime, EndTime, EmployeeId, EmployeeCode, Gender, EmployeeName, Remarks)
        strMessage = strMessage & "<br />" & "To Approve the OD of <b>" & EmployeeName & "</b> , use Attendance Portal Link/MobileApp." & "<br />"

        'Send Mail
        Dim objTempMailManagementForUserCreation As String = ""
        Dim strfinalemail As String = ""
        Dim departmentheadsarray As String() = DepartmentHeads.Split(",")
        Dim loopi As Integer = 0
        If departmentheadsarray.Length > 0 Then
            While loopi < departmentheadsarray.Length
                Dim EmployeeCodePEmail As String = departmentheadsarray(loopi).ToString
                Dim separator As Char() = ":".ToCharArray
                Dim words() As String = EmployeeCodePEmail.Split(separator)
                strfinalemail = ""
                strfinalemail = strMessage
                objTempMailManagementForUserCreation = "Attendance URL address"
                Dim objemp As New eTimeTrackLiteLibrary.Data.Master.Employee
                Dim error1 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objemp.EmployeeCode = words(0).ToString
                eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsByCode(objemp, error1)
                If error1.Message = "" And objemp.Email <> "" Then
                    strmessagesend = eTimeTrackLiteLibrary.Manage.MailManagement.Sendmail(objemp.Email, strSubject, strfinalemail, True, False)
                End If

                loopi = loopi + 1
            End While
        End If
        Return strmessagesend

    End Function

    ''' <summary>
    ''' Builds the HTML body of the OD request mail: applicant code and name, dates as dd-MMM-yyyy,
    ''' begin and end times on a 12-hour clock, and the remarks. There is no summary table, so
    ''' unlike the leave mail it makes no database calls; every value comes from the parameters.
    ''' </summary>
    Public Function GenerateMailBodyContentForOD(ByVal FromDateVal As String, ByVal ToDateVal As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal EmployeeId As String, ByVal EmployeeCode As String, ByVal Gender As String, ByVal EmployeeName As String, ByVal Remarks As String) As String
        Dim strmessage As String = ""

        strmessage = strmessage & "<table cellpadding='0' cellspacing='0' style='border-right: #CCCCCC thin solid; border-top: #CCCCCC thin solid; border-left: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid;font-family:Verdana; font-size: 13px;'>"
        strmessage = strmessage & "<tr>"
        strmessage = strmessage & "<td colspan='2' align='center'  style=' border-bottom: #CCCCCC thin solid; background-color: #365167;color: White;'>&nbsp;<b>OD Application </b>"
        strmessage = strmessage & "</td>"
        strmessage = strmessage & " </tr>"
        strmessage = strmessage & " <tr>"

        strmessage = strmessage & " <td align='right' style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;From:&nbsp;&nbsp;</b>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & " <td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & "&nbsp;&nbsp;" & EmployeeCode & ":" & EmployeeName
        strmessage = strmessage & "</td></tr>"

        strmessage = strmessage & "<tr>"

        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;From Date:&nbsp;&nbsp;</b>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & "&nbsp;&nbsp;" & CDate(FromDateVal).ToString("dd-MMM-yyyy")
        strmessage = strmessage & " </td></tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;To Date:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "   <td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & " &nbsp;&nbsp;" & CDate(ToDateVal).ToString("dd-MMM-yyyy")
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;Begin Time:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        ' "hh:mm tt" gives a 12-hour time with AM or PM, so "14:30" becomes "02:30 PM". The
        ' employee's update mail uses 24-hour HH:mm instead. Because of CDate, a time string it
        ' cannot read throws to the caller.
        strmessage = strmessage & " &nbsp;&nbsp;" & CDate(BeginTime).ToString("hh:mm tt")
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;End Time:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & " &nbsp;&nbsp;" & CDate(EndTime).ToString("hh:mm tt")
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"

        strmessage = strmessage & " <tr>"
        strmessage = strmessage & "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;Remarks:&nbsp;&nbsp;</b>"
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >"
        strmessage = strmessage & " &nbsp;&nbsp;" & Remarks
        strmessage = strmessage & "   </td>"
        strmessage = strmessage & "  </tr>"

        strmessage = strmessage & "</table>"
        strmessage = strmessage & " </td>"
        strmessage = strmessage & " </tr>"
        strmessage = strmessage & "</table>"

        Return strmessage

    End Function

    ''' <summary>
    ''' Builds the HTML mail sent to an employee when their OD entry is updated. ODStatus is shown
    ''' as the status and also picks the label: "cancel" gives "Cancelled By", "Not Approved" gives
    ''' "Not Approved By", and anything else, including the empty string, gives "Approved by". Dates
    ''' are shown as dd-MMM-yyyy and times as 24-hour HH:mm, all parsed with CDate.
    ''' </summary>
    Public Function GenerateODTemplates(ByVal EmpName As String, ByVal ODStatus As String, ByVal DateApplied As String, ByVal FromDate As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal ApprovalRemarks As String, ByVal ApprovedBy As String, ByVal ToDate As String) As String
        Dim StringMessage As String = ""

        Dim stringapprovalstaus As String = IIf(ODStatus = "cancel", "Cancelled By", IIf(ODStatus = "Not Approved", "Not Approved By", "Approved by"))
        StringMessage = StringMessage & "<table cellspacing='0' cellpadding='0' style='border-left: #999999 thin solid; border-right: #999999 thin solid; '>"
        StringMessage = StringMessage & "<tr style='background-color:#80C0FF;'>"
        StringMessage = StringMessage & "<td colspan='3' align='center' style='height: 26px'>"
        StringMessage = StringMessage & "&nbsp; <strong>" & EmpName & "</strong></td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;	 height: 26px;'><b>OD Status:&nbsp;</b>" & ODStatus & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Date Applied:&nbsp;</b>" & DateApplied & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"

        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>From Date:&nbsp;</b>" & CDate(FromDate).ToString("dd-MMM-yyyy") & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>To Date:&nbsp;</b>" & CDate(ToDate).ToString("dd-MMM-yyyy") & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"

        StringMessage = StringMessage & "<tr>"

        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Begin Time:&nbsp;</b>" & CDate(BeginTime).ToString("HH:mm") & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>End Time:&nbsp;</b>" & CDate(EndTime).ToString("HH:mm") & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"

        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>Approval Remarks</b></td>"
        StringMessage = StringMessage & "<td colspan='2' style='width:350px;font-family: Verdana;font-size: 11px;color: #000000;'>" & ApprovalRemarks & "</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'><b>" & stringapprovalstaus & "</b></td>"
        StringMessage = StringMessage & "<td style='font-family: Verdana;font-size: 11px;color: #000000;	height: 26px;'>" & ApprovedBy & "&nbsp;&nbsp;</td>"
        StringMessage = StringMessage & "</tr>"
        StringMessage = StringMessage & "<tr style='background-color:#80C0FF;'>"
        StringMessage = StringMessage & "<td colspan='3' align='center' style='height: 26px'>&nbsp; </td></tr>"
        StringMessage = StringMessage & "</table>"
        Return StringMessage
    End Function

    ''' <summary>
    ''' Mails the OD update to the employee, using the same subject rule as SendLeaveMailToEmployee.
    ''' The subject ends in "Approved" when now approved, "Not Approved" when both flags are False,
    ''' and "Cancelled" when approval was removed. Exceptions from Sendmail are swallowed, so a
    ''' failed send does not change the caller's reply.
    ''' </summary>
    Public Sub SendODMailToEmployee(ByVal EmployeeId As Integer, ByVal MailContent As String, ByVal IsApproved As Boolean, ByVal PreviousApproved As Boolean)
        Dim Status As String = "Cancelled"
        If PreviousApproved = IsApproved And IsApproved = False Then
            Status = "Not Approved"
        ElseIf IsApproved Then
            Status = "Approved"
        End If
        Dim objTempEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        objTempEmployee.EmployeeId = EmployeeId
        Dim varError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsById(objTempEmployee, varError)

        Dim strsubject As String = "Your OD request has been " & Status
        Dim strmailid As String = ""
        strmailid = objTempEmployee.Email
        Try
            Dim objTempMailManagementForUserCreation As String = eTimeTrackLiteLibrary.Manage.MailManagement.Sendmail(strmailid, strsubject, MailContent, True, False)
        Catch ex As Exception

        End Try


    End Sub

End Class
