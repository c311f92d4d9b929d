Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports Xunit

''' <summary>
''' Manage/FTPCustomFormat.aspx, the settings of the daily FTP export, against the FTP server that
''' .ci/run starts on 127.0.0.1 (user and password "transfer"). Each test puts the settings row back.
''' </summary>
Public Class FTPCustomFormatTests
    Implements IDisposable
    ''' <summary>
    ''' User serves as both the FTP login and the password.
    ''' </summary>
    Private Const Page As String = "/Manage/FTPCustomFormat.aspx", User As String = "transfer"
    Private ReadOnly browser As WebSession

    ''' <summary>
    ''' Before each test the settings table is copied to KeptFormatSettingsPage, and the page is
    ''' loaded so later posts carry its form state.
    ''' </summary>
    Public Sub New()
        WebSession.Sql("DROP TABLE IF EXISTS KeptFormatSettingsPage; CREATE TABLE KeptFormatSettingsPage AS SELECT * FROM FormatSettings")
        browser = SignIn("admin", "admin")
        browser.Get(Page)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The rows are put back from the copy, and the copy is dropped.
        WebSession.Sql("DELETE FROM FormatSettings; INSERT INTO FormatSettings SELECT * FROM KeptFormatSettingsPage; DROP TABLE KeptFormatSettingsPage")
    End Sub

    ''' <summary>Posts the page with an FTP server's fields and these; answers the message it shows.</summary>
    Private Function Post(ParamArray more As String()) As String
        ' These fields describe a working FTP server. Pairs in more override fields of the same
        ' name, so "txt_HostName", "" blanks the host.
        Dim form = Fields("chkEnable", "on", "SettingsType", "rdoFTP", "txt_HostName", "127.0.0.1", "txt_UserName", User, "txt_Password", User, "txt_Directory", "exports", "txt_Port", "21")
        For Each field In Fields(more)
            form(field.Key) = field.Value
        Next
        ' This takes the first alert('...') text. The pattern allows backslash escapes, and
        ' Regex.Unescape turns them back.
        Dim m As Match = Regex.Match(browser.Post(form), "alert\('((?:[^'\\]|\\.)*)'\)")
        Return Regex.Unescape(m.Groups(1).Value)
    End Function

    ''' <summary>The value of the input, or the selected option of the list, of this name.</summary>
    Private Function Shown(name As String) As String
        Dim tag As Match = Regex.Match(browser.Html, "<input[^>]*name=""" & name & """[^>]*>")
        If tag.Success Then Return WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)
        ' Otherwise it reads the selected option of the list. The pattern expects
        ' selected="selected" written just before value.
        Return Regex.Match(browser.Html, "<select name=""" & name & """[^>]*>(?:(?!</select>).)*?selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline).Groups(1).Value
    End Function

    Private Shared Function Ftp(path As String, method As String) As String
        ' The request goes to the local server with the same credentials and returns the response
        ' body: a file's text for a download, an empty reply for a make-directory request.
        Dim request = CType(WebRequest.Create("ftp://127.0.0.1/" & path), FtpWebRequest)
        request.Method = method
        request.Credentials = New NetworkCredential(User, User)
        Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub SaveStoresTheSettingsAndTheReloadedPageShowsThem()
        Assert.Equal("Saved successfully.", Post("ReportType", "rdoCustomReport", "drp_FileFormat", "yyyyMMdd", "chk_PrefixText", "on", "txt_PrefixText", "EXP_", "txt_FileExtension", "txt",
            "drp_FieldSeprator", "Tab", "drp_DataField1", "Employee Code", "txt_DataField1_1", "6", "drp_DataField3", "Direction", "txt_DataField3_1", "I", "txt_DataField3_2", "O",
            "DRP_LastRunDateDD", "3", "DRP_LastRunDateMM", "5", "DRP_LastRunDateYYYY", CStr(Now.Year), "drp_HHTime", "07", "drp_MMtime", "30", "btn_Save", "Save"))
        ' LastRunTime shows the month and day unpadded ("-5-3"), and the daily run time is stored
        ' as a time on 1900-01-01.
        Assert.Equal($"1|FTP|Custom|127.0.0.1|transfer|exports|21|{Now.Year}-5-3|1900-01-01 07:30|yyyyMMdd|EXP_|txt|Tab|Employee Code|6|Direction|I|O",
            WebSession.Sql("SELECT CONCAT_WS('|', EnableFTPSettings, SettingsType, FTPReportType, HostName, UserName, Directory, Port, LastRunTime, DailyRunTime, FileName, PrefixFileName, FileExtenstion, " &
                "FieldSeperator, Field_1_Name, Field_1_Format, Field_3_Name, In_Dir_txtbox_Value, Out_Dir_txtbox_Value) FROM FormatSettings"))
        browser.Get(Page)
        ' Select(AddressOf Shown) turns each field name, in order, into the value the reloaded
        ' page shows.
        Assert.Equal({"127.0.0.1", "exports", "EXP_", "yyyyMMdd", "Tab", "Employee Code", "6", "Direction", "I", "O", "3", "5", "07", "30"},
            {"txt_HostName", "txt_Directory", "txt_PrefixText", "drp_FileFormat", "drp_FieldSeprator", "drp_DataField1", "txt_DataField1_1", "drp_DataField3", "txt_DataField3_1", "txt_DataField3_2",
             "DRP_LastRunDateDD", "DRP_LastRunDateMM", "drp_HHTime", "drp_MMtime"}.Select(AddressOf Shown))
        Assert.Matches("id=""chkEnable""[^>]*checked", browser.Html)
    End Sub

    <Fact>
    Public Sub AMissingHostIsNotSaved()
        Dim host = WebSession.Sql("SELECT HostName FROM FormatSettings")
        Assert.Equal("Please enter the Host Name", Post("txt_HostName", "", "btn_Save", "Save"))
        ' The message is shown and the stored host stays as it was.
        Assert.Equal(host, WebSession.Sql("SELECT HostName FROM FormatSettings"))
    End Sub

    <Fact>
    Public Sub TestConnectionReachesTheFtpServerAndNotAClosedPort()
        Assert.Equal("FTP connection success.", Post("btn_TestConnection", "Test Connection"))
        ' Nothing listens on port 1 of this machine, so the connection fails.
        Assert.Contains("Unable to connect", Post("txt_HostName", "127.0.0.1:1", "btn_TestConnection", "Test Connection"))
        ' A proxy address typed without a scheme, as the export takes it (Mono's FTP client goes direct).
        Assert.Equal("FTP connection success.", Post("chk_Proxy", "on", "txt_Proxyaddress", "127.0.0.1:3128", "btn_TestConnection", "Test Connection"))
    End Sub

    <Fact>
    Public Sub ExportUploadsTheP10P20FileOfTheSelectedDay()
        WebSession.UseSiteDatabase()
        Dim serial As String, deviceId As Integer
        Do
            serial = "F" & Guid.NewGuid().ToString("N").Substring(0, 10)
            WebSession.Sql("INSERT INTO Devices (SerialNumber, DeviceSName) VALUES (@SN, '42')", "@SN", serial)
            deviceId = CInt(WebSession.Sql("SELECT DeviceId FROM Devices WHERE SerialNumber=@SN", "@SN", serial))
        Loop While deviceId = 1
        Try
            Dim day = Today.AddDays(-2), pin = New Random().Next(1000, 9999).ToString(), err As New ErrorObj
            ' A tab-separated punch, the pin, two days ago at 08:15:00 and three flags, is stored
            ' through the library for this device. An empty error message means it was stored.
            DeviceManagement.AddDeviceLogsForWebMonthwise(deviceId, pin & vbTab & day.ToString("yyyy-MM-dd") & " 08:15:00" & vbTab & "0" & vbTab & "1" & vbTab & "0", False, err, Nothing, serial)
            Assert.Equal("", err.Message)
            Try
                ' The exports folder may already exist, so the WebException from creating it is
                ' ignored.
                Ftp("exports", WebRequestMethods.Ftp.MakeDirectory)
            Catch ex As WebException
            End Try
            Dim export = {"Drp_FromDateDD", CStr(day.Day), "Drp_FromDateMM", CStr(day.Month), "Drp_FromDateYYYY", CStr(day.Year), "btn_Export", "Export"}
            ' The same export posted three times: a closed port fails, SFTP is refused with a
            ' message, and plain FTP succeeds.
            Assert.Contains("Unable to connect", Post(export.Concat({"txt_HostName", "127.0.0.1:1"}).ToArray()))
            Assert.Equal("File not exported: SFTP upload is not supported.", Post(export.Concat({"SettingsType", "rdoSFTP"}).ToArray()))
            Assert.Equal("File exported.", Post(export))
            ' The file is named after the day as ddMMyyyy. The line is the fixed prefix, the day
            ' and 081500, fourteen more digits, then the pin twice, each after 0000.
            Assert.Matches($"(?m)^P100042{day:yyyyMMdd}081500\d{{14}}0000{pin}0000{pin}\r?$", Ftp($"exports/MUMBAI_{day:ddMMyyyy}.csv", WebRequestMethods.Ftp.DownloadFile))
        Finally
            ' The devices made by the loop above are removed even if an assertion fails.
            WebSession.Sql("DELETE FROM Devices WHERE DeviceSName='42' AND SerialNumber LIKE 'F%'")
        End Try
    End Sub
End Class
