Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Utilities

''' <summary>
''' Holds a single employee code as a settable property.
''' </summary>
Public Class EmployeesData
    Public Property EmployeeCode As String
End Class

''' <summary>
''' SOAP service for an attendance downloader client. It checks credentials, returns door-controller
''' connection settings, stores punch logs, records device connectivity status and returns SMTP
''' settings. Most methods first call UserLogin and translate its result into their own return
''' codes.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class WebService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Gives 1 only when four checks pass in order: master settings load without error, the login
    ''' lookup raises no error, it finds a user with a non-empty company list, and the permission
    ''' list contains "OnlineDownloader". A settings failure gives -1, and a missing permission
    ''' gives 2. Every other failure gives 0.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function UserLogin(ByVal LoginName As String, ByVal Password As String) As Integer
        'Return Values
        '-1 --Webservice Down/ System Down
        '0 ---Unauthorised
        '1 ---Success
        '2 ---No permission for the online downloader

        Dim MstSettings As New Admin.MasterSettings
        Dim Error1 As New ErrorObj
        Dim user As New Admin.User

        ' Only the error message is examined here, so a failed settings read is treated as the
        ' system being down rather than as a bad login.
        MasterSettingsManagement.GetMasterSettingsDetails(MstSettings, Error1, True)
        If Error1.Message = "" Then

            Dim bIsAuthorised As Boolean
            bIsAuthorised = True

            If (bIsAuthorised = True) Then
                'Component Login


                user.Login = LoginName
                ' The lookup receives both the plain password and its encrypted form, together
                ' with the migration flag.
                user.MigrateToOtherCryptography = 1
                user.APassword = Password
                user.Password = EncryptPassword.getEncryptedPassword(Password)
                user.UserId = 0

                ' An error during the lookup is reported as unauthorised (0), not as a system
                ' failure (-1).
                Call UserManagement.GetLoginDetails(user, Error1)
                If Error1.Message <> "" Then
                    Return 0
                End If

                ' UserId was reset to 0 before the lookup, so a value still at 0 means no matching
                ' login was found.
                If user.UserId <> 0 Then
                    If user.CompanyIdList = "" Then
                        Return 0
                    End If
                    If Not user.PermissionNameList.Contains("OnlineDownloader") Then
                        Return 2
                    End If
                Else
                    Return 0
                End If
            Else
                Return 0 ' Unauthorised
            End If

            Return 1 ' "Success"


        Else
            Return -1 ' WebService down
        End If


    End Function

    ''' <summary>
    ''' Maps login results to the AppenedLogs code scheme: -1→3, 0→5, 2→6. On success it fills the
    ''' ByRef connection fields and returns 1. Any lookup error returns 3 and leaves those fields
    ''' untouched.
    ''' </summary>
    <WebMethod()> _
    Public Function GetDoorControllerDetails(ByVal UserName As String, ByVal Password As String, ByVal CompanyId As Integer, ByVal DoorControllerName As String, ByRef ConnectionType As String, ByRef DeviceNo As String, ByRef BaudRate As String, ByRef IPAddress As String) As Integer

        Dim Error1 As New ErrorObj
        Dim returned As Integer = UserLogin(UserName, Password)
        If returned = -1 Then
            Return 3
        ElseIf returned = 0 Then
            Return 5
        ElseIf returned = 2 Then
            Return 6
        End If

        Dim DeviceId As Integer = 0
        Dim DoorControllerDetails As New Master.Device
        Dim Error2 As New ErrorObj

        ' Resolves the name to an id first, then loads the details by that id. Only the error
        ' messages are checked here; DeviceId is not compared with 0.
        DeviceManagement.GetDeviceIdByName(DoorControllerName, DeviceId, Error2)
        If Error2.Message = "" Then
            DoorControllerDetails.DeviceId = DeviceId
            DeviceManagement.GetDeviceDetailsById(DoorControllerDetails, Error2)
            If Error2.Message = "" Then
                ConnectionType = DoorControllerDetails.ConnectionType
                ' DeviceNo receives the numeric device id converted to a string.
                DeviceNo = DoorControllerDetails.DeviceId
                BaudRate = DoorControllerDetails.BaudRate
                IPAddress = DoorControllerDetails.IpAddress
            Else
                Return 3
            End If
        Else
            Return 3
        End If


        Return 1
    End Function

    ''' <summary>
    ''' A log is written only after login succeeds and the device name resolves. The employee code,
    ''' name and department are looked up after the insert.
    ''' </summary>
    <WebMethod()> _
    Public Function AppenedLogs(ByVal LoginName As String, ByVal Password As String, ByVal EmpCodeInDevice As String, ByVal LogDate As String, ByVal PunchDirection As String, ByVal WorkCode As String, ByVal DeviceName As String, ByRef EmployeeCode As String, ByRef EmployeeName As String, ByRef Department As String) As Integer
        'Return Values

        '1 -- Success
        '2 -- Error in adding log
        '3 -- Webservice Down/ System Down, or no such employee
        '4 -- No device matching the name
        '5 -- Invalid Login / Unauthorised / invalid Company List
        '6 -- No permission for the online downloader

        Dim returned As Integer = UserLogin(LoginName, Password)
        If returned = -1 Then
            Return 3
        ElseIf returned = 0 Then
            Return 5
        ElseIf returned = 2 Then
            Return 6
        End If


        Dim DeviceId As Integer = 0
        Dim Error1 As New ErrorObj

        ' Placeholders let callers tell that no employee data was filled in when the method
        ' returns before the employee lookup.
        EmployeeCode = "No data"
        EmployeeName = "No data"
        Department = "No data"


        DeviceManagement.GetDeviceIdByName(DeviceName, DeviceId, Error1)
        ' Both conditions are required. An unknown name can leave DeviceId at 0 without an error
        ' message, and that case also returns 4.
        If Error1.Message = "" And DeviceId <> 0 Then
            Dim DeviceLogs As New Master.DeviceLogs
            DeviceLogs.DeviceEmpCode = EmpCodeInDevice
            ' Removes line feeds that arrive in the device employee code.
            DeviceLogs.DeviceEmpCode = DeviceLogs.DeviceEmpCode.Replace(vbLf, "")
            ' Text that CDate cannot parse raises an exception instead of returning a code. Parsed
            ' values are stored in yyyy-MM-dd HH:mm:ss form.
            DeviceLogs.LogDateInString = CDate(LogDate).ToString("yyyy-MM-dd HH:mm:ss")
            DeviceLogs.PunchDirectionId = PunchDirection
            ' Only the exact string "0" counts as an in punch. Every other value, including an
            ' empty string, is stored as out.
            If PunchDirection = "0" Then
                DeviceLogs.DeviceDirection = "in"
            Else
                DeviceLogs.DeviceDirection = "out"
            End If

            DeviceLogs.DeviceId = DeviceId
            ' Uses the server's local clock, to minute precision.
            DeviceLogs.DownloadDate = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm")
            DeviceLogs.WorkCode = WorkCode
            DeviceManagement.AddDeviceLogsForWeb(DeviceLogs, Error1)
            If Error1.Message = "" Then

                ' A fresh ErrorObj is needed because success is judged by an empty Message, and a
                ' reused object would carry over the earlier text.
                Error1 = New ErrorObj
                Dim AuthUser As New Admin.User
                AuthUser.Login = LoginName
                AuthUser.APassword = Password
                AuthUser.Password = EncryptPassword.getEncryptedPassword(Password)
                AuthUser.UserId = 0

                ' The login is looked up again because UserLogin returns only a status code, and
                ' the employee mapping below needs this user's UserId.
                Call UserManagement.GetLoginDetails(AuthUser, Error1)
                Dim EmployeeId As Integer = 0
                DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(EmpCodeInDevice, AuthUser.UserId, EmployeeId, Error1, 0, "", "0", "", 0)
                ' If the employee mapping fails, the method returns 3 even though the log above
                ' has already been stored.
                If Error1.Message = "" Then
                    Dim EmployeeDetails As New Master.Employee
                    EmployeeDetails.EmployeeId = EmployeeId
                    ' The errors from this lookup and from the department lookup are not examined.
                    ' The outputs take whatever the objects hold, and the method still returns 1.
                    EmployeeManagement.GetEmployeeDetailsById(EmployeeDetails, Error1)
                    EmployeeCode = EmployeeDetails.EmployeeCode
                    EmployeeName = EmployeeDetails.EmployeeName

                    Error1 = New ErrorObj
                    Dim DepartmentDetails As New Master.Department
                    ' The department is found through the employee's DepartmentId, and its short
                    ' name is returned.
                    DepartmentDetails.DepartmentId = EmployeeDetails.DepartmentId
                    DepartmentManagement.GetDepartmentDetailsById(DepartmentDetails, Error1)
                    Department = DepartmentDetails.DepartmentShortName
                Else
                    Return 3
                End If
            Else

                Return 2
            End If
        Else
            Return 4
        End If


        Return 1

    End Function
    ''' <summary>
    ''' Passes the caller's filter text straight to the library and returns the DataView's Table.
    ''' There is no credential check.
    ''' </summary>
    <WebMethod()> _
    Public Function GetDeviceStatusLogs(FilterExpression As String) As DataTable
        Dim Error1 As New ErrorObj
        Dim DeviceData As New DataView
        DeviceManagement.GetDeviceConnectivityLogStatusWithFilterExpression(DeviceData, FilterExpression, Error1)
        Dim ldt As DataTable = DeviceData.Table
        Return ldt
    End Function
    ''' <summary>
    ''' Exits silently if the device name does not resolve or resolves to 0. Otherwise it records
    ''' the status with a server timestamp and the source label "Downloader exe".
    ''' </summary>
    <WebMethod()> _
    Public Sub AddDeviceConnectivityStatus(DeviceSName As String, ByVal DeviceStatus As String)

        Dim Error1 As New ErrorObj
        Dim ldate As Date
        ldate = DateAndTime.Now
        Dim lcreatedon As String = ldate.ToString("yyyy-MM-dd HH:mm:ss")
        Dim DeviceId As Integer = 0
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdByName(DeviceSName, DeviceId, Error1)
        If Error1.Message <> "" Or DeviceId = 0 Then
            Exit Sub
        End If
        Error1 = New ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceConnectivityStatus(lcreatedon, CStr(DeviceId), DeviceStatus, "Downloader exe", Error1)

    End Sub

    ''' <summary>
    ''' Runs only when UserLogin returns exactly 1. In every other case the ByRef outputs stay as
    ''' the caller passed them.
    ''' </summary>
    <WebMethod()> _
    Public Sub GetMailDetails(ByVal UserName As String, ByVal Password As String, ByRef email As String, ByRef EnableSSL As Boolean, ByRef Port As Integer, ByRef SMTPHost As String, ByRef SMTPPassword As String, ByRef SMTPUserName As String)
        If UserLogin(UserName, Password) <> 1 Then
            Exit Sub
        End If

        Dim Error1 As New ErrorObj
        Dim manageMail As New Master.MailDetails
        eTimeTrackLiteLibrary.Manage.MailManagement.GetMailDetails(manageMail, Error1)
        email = manageMail.email
        EnableSSL = manageMail.EnableSSL
        Port = manageMail.Port
        SMTPHost = manageMail.SMTPHost
        ' The stored SMTP password is decrypted with a fixed key before it is returned; the other
        ' fields are copied as stored.
        SMTPPassword = Encryption64.Decrypt(manageMail.SMTPPassword, "YOUR_ENCRYPTION_KEY")
        SMTPUserName = manageMail.SMTPUserName

    End Sub
End Class
