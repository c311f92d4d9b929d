Imports System.Net.Http
Imports Xunit

' The device endpoints as a device talks to them. One class, so that the processing mode that
' some tests set is not changed under another.
Public Class DevicePushTests
    Implements IDisposable
    ''' <summary>
    ''' One client serves all tests. Its base address is the site root, so the paths are relative.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient() With {.BaseAddress = New Uri(WebSession.BaseUrl)}

    ''' <summary>Registers a device with a new serial number, as a row of Devices; it carries no activation code.</summary>
    Private Shared Function NewDevice() As String
        ' The "DP" prefix matches the Dispose cleanup. Nine hex characters come from a new GUID.
        Dim serial As String = "DP" & Guid.NewGuid().ToString("N").Substring(0, 9)
        ' Stamp 12 and TimeZone 60 are the values that the options test expects back.
        WebSession.Sql("INSERT INTO Devices (SerialNumber, TransactionStamp, TimeZone) VALUES (@SN, '12', '60')", "@SN", serial)
        Return serial
    End Function

    ''' <summary>The devices a test registered go, so that they count against no licence limit.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'DP%'")
    End Sub

    Private Shared Function Post(path As String, body As String) As String
        ' The call blocks on Result and returns the response text whatever its status.
        Return Client.PostAsync(path, New StringContent(body)).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Shared Sub SetMode(mode As String)
        ' The setting is written to every MasterSettings row. The try/finally blocks that call
        ' this reset it to "" afterwards.
        WebSession.Sql("UPDATE MasterSettings SET IsServiceOrWebApplication=@Mode", "@Mode", mode)
    End Sub

    <Fact>
    Public Sub OptionsComeFromTheDeviceRowAndAnUnknownSerialIsRedirected()
        Dim serial = NewDevice()
        ' Options come back as lines ending in CR.
        Dim options = Client.GetStringAsync("cdata.aspx?SN=" & serial).Result
        Assert.Contains("Stamp=12" & vbCr, options)
        Assert.Contains("TimeZone=60" & vbCr, options)
        Dim unknown = Client.GetAsync("cdata.aspx?SN=NoSuchDevice").Result
        ' HttpClient follows the redirect, so the request URI is the final one.
        Assert.EndsWith("/aaaaaaaaaaa.aspx", unknown.RequestMessage.RequestUri.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WebApplicationModeStoresPunchesUsersAndFingerprintsAtOnce()
        Dim serial = NewDevice()
        SetMode("Web Application")
        Try
            ' The fields are PIN, time, direction, verification mode and work code. Stamp=345 is
            ' stored as the device's TransactionStamp.
            Assert.Equal("OK" & vbCr, Post("cdata.aspx?SN=" & serial & "&table=ATTLOG&Stamp=345", "7001" & vbTab & "2026-11-02 09:20:00" & vbTab & "0" & vbTab & "1" & vbTab & "0" & vbLf &
                                                                                              "7001" & vbTab & "2026-11-02 13:00:00" & vbTab & "1" & vbTab & "15" & vbTab & "0" & vbLf &
                                                                                              "7001" & vbTab & "2026-11-02 18:01:00" & vbTab & "1" & vbTab & "4" & vbTab & "7"))
            Assert.Equal("345", CStr(WebSession.Sql("SELECT TransactionStamp FROM Devices WHERE SerialNumber=@SN", "@SN", serial)))
            ' Direction 0 maps to in and 1 to out. Verification modes 1, 15 and 4 map to Finger,
            ' Face and Card. The table follows the punch's month, November 2026.
            Assert.Equal("in Finger 0,out Face 0,out Card 7", CStr(WebSession.Sql("SELECT GROUP_CONCAT(CONCAT_WS(' ', l.Direction, l.VerificationMode, l.WorkCode) ORDER BY l.LogDate) FROM DeviceLogs_11_2026 l JOIN Devices d ON d.DeviceId=l.DeviceId WHERE d.SerialNumber=@SN", "@SN", serial)))

            ' The PIN is six characters of the serial, so each run uses a new one.
            Dim pin = serial.Substring(2, 6)
            ' The USER line creates the employee, and the FP line stores fingerprint 6 for that
            ' employee. OpStamp=9 is kept on the device.
            Assert.Equal("OK" & vbCr, Post("cdata.aspx?SN=" & serial & "&OpStamp=9", "USER PIN=" & pin & vbTab & "Name=Ann Lee" & vbTab & "Pri=0" & vbTab & "Passwd=" & vbTab & "Card=4455" & vbTab & "ViceCard=" & vbTab & "Grp=1" & vbLf &
                                                                                    "FP PIN=" & pin & vbTab & "FID=6" & vbTab & "Size=12" & vbTab & "Valid=1" & vbTab & "TMP=QUJDREVGR0hJSks=" & vbLf))
            Assert.Equal("Ann Lee|4455", CStr(WebSession.Sql("SELECT CONCAT(EmployeeName, '|', EmployeeRFIDNumber) FROM Employees WHERE EmployeeCodeInDevice=@Pin", "@Pin", pin)))
            Assert.Equal("QUJDREVGR0hJSks=", CStr(WebSession.Sql("SELECT b.Bio FROM EmployeeBio b JOIN Employees e ON e.EmployeeId=b.EmployeeId WHERE e.EmployeeCodeInDevice=@Pin AND b.BioType='Fingerprint' AND b.BioId=6", "@Pin", pin)))
            Assert.Equal("9", CStr(WebSession.Sql("SELECT OpStamp FROM Devices WHERE SerialNumber=@SN", "@SN", serial)))
        Finally
            SetMode("")
        End Try
    End Sub

    <Fact>
    Public Sub CommandsOfADeviceTheActivationRefusesAreNotSent()
        Dim refused = NewDevice()
        ' The device carries no activation code, so the command waits on a device that activation
        ' refuses.
        Dim pending = CInt(WebSession.Sql("INSERT INTO DeviceCommands (SerialNumber, Title, Type, DeviceCommand, CreationDate) VALUES (@SN, 'Reboot', 'Reboot', 'C:UniqueId:REBOOT\n', NOW()); SELECT LAST_INSERT_ID()", "@SN", refused))
        ' The device gets only "OK", and the pending command is marked W-Error instead of being
        ' sent.
        Assert.Equal("OK" & vbLf, Client.GetStringAsync("getrequest.aspx?SN=" & refused).Result)
        Assert.Equal("W-Error", CStr(WebSession.Sql("SELECT Status FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", pending)))
    End Sub

    <Fact>
    Public Sub ExchangeAnswersOkAndFaceTerminalUsersAreKeptForTheLoop()
        Dim serial = NewDevice()
        Assert.Equal("OK" & vbCr, Post("exchange.aspx?SN=" & serial, "anything"))
        ' An empty user list answers Status 0, and a list with one user answers Status 1.
        Assert.Equal("{""Status"":""0""}", Post("DeviceUsersPost.aspx?DeviceCode=" & serial, "[]"))
        Assert.Equal("{""Status"":""1""}", Post("DeviceUsersPost.aspx?DeviceCode=" & serial, "[{""UserCode"":""OTAwMQ=="",""UserName"":""Qm9i"",""CardNumber"":""1"",""UserPhotoBase64string"":""""}]"))
    End Sub
End Class
