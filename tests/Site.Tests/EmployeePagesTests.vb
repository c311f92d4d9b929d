Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports Xunit

' The VB employee pages (photos, leave import, export, overtime register) and 004's manual punch
' approval, used as a signed-in administrator or department head would, then read back from the
' database. Every test removes the employees (codes "J..."), devices and rows it made.
Public Class EmployeePagesTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs after every test. The tables that
    ''' hang off Employees are emptied first because their rows are found through the J-coded
    ''' employees; once those employees are deleted, their rows can no longer be reached.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each table In {"EmployeeBio", "DeviceUsers", "LeaveEntries", "AttendanceLogs", "DepartmentHeads"}
            WebSession.Sql("DELETE FROM " & table & " WHERE EmployeeId IN (SELECT EmployeeId FROM Employees WHERE EmployeeCode LIKE 'J%')")
        Next
        ' This runs only after the loop above, whose subqueries still need these employee rows.
        WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'J%'")
        WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'JDEV%'")
        WebSession.Sql("DELETE FROM LeaveTypes WHERE LeaveTypeSName LIKE 'J%'")
        WebSession.Sql("DELETE FROM Departments WHERE DepartmentSName LIKE 'J%'")
        WebSession.Sql("DELETE FROM Users WHERE Login LIKE 'jnoperm%'")
    End Sub

    ''' <summary>
    ''' The code fills the code, name and device code columns alike. The extra argument is a column
    ''' list that starts with a comma, and values holds the matching SQL literals; both are spliced
    ''' into the INSERT. For example, ", CompanyId" with ", 2" adds CompanyId = 2. LAST_INSERT_ID in
    ''' the same batch returns the new EmployeeId.
    ''' </summary>
    Private Shared Function NewEmployee(code As String, Optional extra As String = "", Optional values As String = "") As Integer
        Return CInt(WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice" & extra & ") VALUES (@Code, @Code, @Code" & values & "); SELECT LAST_INSERT_ID()", "@Code", code))
    End Function

    ''' <summary>An image of random pixels (big when encoded as PNG) or a small plain one, as the file type says.</summary>
    Private Shared Function Picture(size As Integer, format As Imaging.ImageFormat) As Byte()
        ' The seed is the size, so a given size always yields the same pixels and the same bytes
        ' from one run to the next.
        Dim random As New Random(size)
        Using bitmap As New Bitmap(size, size), stream As New MemoryStream()
            For x = 0 To size - 1
                For y = 0 To size - 1
                    bitmap.SetPixel(x, y, Color.FromArgb(random.Next(256), random.Next(256), random.Next(256)))
                Next
            Next
            bitmap.Save(stream, format)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Any value that is not a byte array, such as an empty column, comes back as Nothing rather
    ''' than failing the cast.
    ''' </summary>
    Private Shared Function Photo(code As String) As Byte()
        Dim value = WebSession.Sql("SELECT BIOPhotoPic FROM Employees WHERE EmployeeCode=@Code", "@Code", code)
        Return If(TypeOf value Is Byte(), CType(value, Byte()), Nothing)
    End Function

    <Fact>
    Public Sub UpdateEmployeeBioPhotoShowsThePhotoAndStoresANewOneALargeOneRecompressed()
        Dim small = Picture(16, Imaging.ImageFormat.Jpeg)
        Dim id = NewEmployee("JBP1")
        WebSession.Sql("UPDATE Employees SET BIOPhotoPic=@Photo WHERE EmployeeId=@Id", "@Photo", small, "@Id", id)
        Dim browser = SignIn("admin", "admin")
        browser.Get("Manage/UpdateEmployeeBioPhoto.aspx?EmployeeCode=JBP1&EmployeeName=Photo&EmployeeId=" & id)
        Assert.Equal("JBP1:Photo", browser.Text("lbl_EmployeeName"))
        Assert.Contains("src=""data:image/jpg;base64," & Convert.ToBase64String(small) & """", browser.Html)

        Dim large = Picture(300, Imaging.ImageFormat.Png)
        ' This guards the premise of the rest of the test: the upload is over 50 KB and under 1000
        ' KB.
        Assert.InRange(large.Length, 51200, 1000 * 1024)
        browser.PostFiles(Fields("btnSave", "Save"), Tuple.Create("fileUploadImg", "new.png", large))
        Assert.Equal("Employee bio photo updated Successfully. ", browser.Text("lblError"))
        Dim stored = Photo("JBP1")
        ' FF D8 is the JPEG start-of-image marker. The PNG that was sent is therefore stored as a
        ' JPEG, and it must be under a quarter of the upload's size.
        Assert.Equal({&HFF, &HD8}, stored.Take(2).Select(Function(b) CInt(b)).ToArray())
        Assert.True(stored.Length < large.Length / 4)
        ' After saving, the page shows the newly stored bytes, not the old photo.
        Assert.Contains(Convert.ToBase64String(stored), browser.Html)
    End Sub

    <Fact>
    Public Sub ImportEmployeeBioPhotoStoresThePhotosOfKnownCodesAndListsTheUnknown()
        ' Only JIP1 and JIP2 exist; each uploaded file's name, without its extension, is the
        ' employee code.
        NewEmployee("JIP1")
        NewEmployee("JIP2")
        Dim jpeg = Picture(16, Imaging.ImageFormat.Jpeg), png = Picture(12, Imaging.ImageFormat.Png)
        Dim browser = SignIn("admin", "admin")
        browser.Get("Utilities/ImportEmployeeBioPhoto.aspx")
        browser.PostFiles(Fields("btn_OK", "Import"), Tuple.Create("fileup_Employee", "JIP1.jpg", jpeg), Tuple.Create("fileup_Employee", "JIP2.png", png),
                          Tuple.Create("fileup_Employee", "JNOPE.jpg", jpeg), Tuple.Create("fileup_Employee", "JIP1.txt", jpeg))
        Assert.Equal(jpeg, Photo("JIP1"))
        Assert.Equal(png, Photo("JIP2"))
        Assert.Contains("<td>JNOPE</td><td>Employee not exists.</td>", browser.Html)
        Assert.Contains("<td>JIP1</td><td>Invalid image file</td>", browser.Html)
        ' A batch with any failed file ends with this general message instead of a count.
        Assert.Contains("Some Error Occured while import.", browser.Html)

        ' With only a good file, JIP2's PNG is replaced and the alert counts 1.
        browser.PostFiles(Fields("btn_OK", "Import"), Tuple.Create("fileup_Employee", "JIP2.jpg", jpeg))
        Assert.Equal(jpeg, Photo("JIP2"))
        Assert.Contains("alert('Total 1 Employees Bio Photo Imported Successfully.')", browser.Html)
    End Sub

    <Fact>
    Public Sub UploadPhotoToAndroidDeviceRegistersTheFacesOfTheFoldersPhotos()
        ' A fresh folder under the temp path keeps runs apart. The "more" subfolder checks that
        ' photos in subfolders are picked up as well.
        Dim folder = Path.Combine(Path.GetTempPath(), "JAndroid" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "more"))
        Dim photos As New Dictionary(Of String, Byte()) From {{"JAP1", Picture(16, Imaging.ImageFormat.Jpeg)}, {"JAP2", Picture(12, Imaging.ImageFormat.Png)}}
        File.WriteAllBytes(Path.Combine(folder, "JAP1.jpg"), photos("JAP1"))
        File.WriteAllBytes(Path.Combine(folder, "more", "JAP2.png"), photos("JAP2"))
        ' A non-photo file sits beside the photos, and the upload must still report success.
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "not a photo")
        ' The serial starts with JDEV, so Dispose removes this device.
        Dim deviceId = CInt(WebSession.Sql("INSERT INTO Devices (DeviceSName, SerialNumber, FaceDeviceType) VALUES ('JDEV1', 'JDEV1', 'Android'); SELECT LAST_INSERT_ID()"))
        Try
            ' A new session, never signed in, reaches this page.
            Dim browser As New WebSession()
            browser.Get("UploadPhotoToAndroidDevice.aspx")
            browser.Post(Fields("txt_Path", folder, "txt_DeviceId", deviceId.ToString(), "btn_Upload", "Upload"))
            Assert.Equal("Add to database success!", browser.Text("lbl_Error"))
            For Each code In photos.Keys
                Dim face = CStr(WebSession.Sql("SELECT b.Bio FROM EmployeeBio b JOIN Employees e ON e.EmployeeId=b.EmployeeId WHERE e.EmployeeCodeInDevice=@Code AND b.BioType='Face' AND b.BioId=121", "@Code", code))
                ' Decrypting the stored face must give the base64 of the exact file bytes, so the
                ' photo is stored unaltered.
                Assert.Equal(Convert.ToBase64String(photos(code)), eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(face, "YOUR_ENCRYPTION_KEY"))
                ' Exactly one DeviceUsers row ties each new employee to the device.
                Assert.Equal(1L, WebSession.Sql("SELECT COUNT(*) FROM DeviceUsers u JOIN Employees e ON e.EmployeeId=u.EmployeeId WHERE e.EmployeeCode=@Code AND u.DeviceId=@Device", "@Code", code, "@Device", deviceId))
            Next
        Finally
            ' The temp folder is deleted even when an assertion fails.
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>A workbook of one sheet: the header row, then the rows.</summary>
    Private Shared Function Workbook(header As String, ParamArray rows As Object()()) As Byte()
        Using book As New XLWorkbook(), stream As New MemoryStream()
            Dim sheet = book.Worksheets.Add("EmployeeList")
            Dim names = header.Split(","c)
            For c = 0 To names.Length - 1
                ' Header names go in row 1; data starts at row 2. ClosedXML cells are 1-based,
                ' hence the +1 and +2.
                sheet.Cell(1, c + 1).Value = names(c)
            Next
            For r = 0 To rows.Length - 1
                For c = 0 To rows(r).Length - 1
                    ' FromObject keeps each value's type, so Date values become date cells rather
                    ' than text.
                    sheet.Cell(r + 2, c + 1).Value = XLCellValue.FromObject(rows(r)(c))
                Next
            Next
            book.SaveAs(stream)
            Return stream.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ImportEmployeeLeavesAddsOrUpdatesEachEntryReportsBadLinesAndOffersTheTemplate()
        Const Header = "Employee Code,Leave Type Code,Leave Duration,From Date,To Date,Is Approved,Approved By,Remarks"
        Dim id = NewEmployee("JLV1")
        WebSession.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName) VALUES ('J casual', 'JCL')")
        Dim browser = SignIn("admin", "admin")
        browser.Get("Utilities/ImportEmployeeLeaves.aspx")
        ' Posting the link as __EVENTTARGET fires its postback, and the answer is the template
        ' file itself.
        Dim template = browser.PostForBytes(Fields("__EVENTTARGET", "lnk_FileFormat"))
        ' The relative path climbs from the test binaries to the site's source file, and the bytes
        ' must be identical.
        Assert.Equal(File.ReadAllBytes(Path.Combine(AppContext.BaseDirectory, "../../../../../003_ASP/src/ImportLeaveEntries.xls")), template)
        Using book As New XLWorkbook(New MemoryStream(template))
            Assert.Equal(Header, String.Join(",", book.Worksheet(1).Row(1).CellsUsed().Select(Function(c) c.GetString())))
        End Using

        ' A three-column header is rejected with a message.
        browser.PostFiles(Fields("btn_OK", "Import"), Tuple.Create("fleup_Employee", "wrong.xlsx", Workbook("Employee Code,Leave Type,From Date")))
        Assert.Equal("File Header does not match.Please check the File Format.", browser.Text("lbl_Error"))

        Dim leaves = Workbook(Header, {"JLV1", "JCL", "Full Day", New Date(2026, 1, 5), New Date(2026, 1, 6), "true", "Boss", "trip"},
                              {"JLV1", "JCL", "Half Day", New Date(2026, 1, 20), New Date(2026, 1, 21), "false", "", ""},
                              {"JNOPE", "JCL", "Full Day", New Date(2026, 2, 2), New Date(2026, 2, 2), "true", "", ""},
                              {"JLV1", "JXX", "Full Day", New Date(2026, 2, 3), New Date(2026, 2, 3), "true", "", ""},
                              {"", "JCL", "Full Day", New Date(2026, 2, 4), New Date(2026, 2, 4), "true", "", ""})
        browser.PostFiles(Fields("btn_OK", "Import"), Tuple.Create("fleup_Employee", "leaves.xlsx", leaves))
        Assert.StartsWith("Total 2 Employee Leaves Imported Successfully.Some error occured", browser.Text("lbl_Error"))
        Assert.Contains("Error occured at Rownumber:3( JNOPE)  Employee code not exists", browser.Html)
        Assert.Contains("Error occured at Rownumber:4( JLV1)  Leave type code not exists", browser.Html)
        Assert.DoesNotContain("Rownumber:5", browser.Html)
        ' Worked result: the half day from the 20th to the 21st keeps only the 20th. "true" is
        ' stored as -1 and "false" as 0, and "Full Day" becomes FullDay. The empty ApprovedBy and
        ' Remarks are stored as empty strings; CONCAT_WS would drop NULLs, so the trailing "||"
        ' shows they are not NULL.
        Assert.Equal("2026-01-05|2026-01-06|FullDay|-1|Boss|trip,2026-01-20|2026-01-20|HalfDay|0||",
                     WebSession.Sql("SELECT GROUP_CONCAT(CONCAT_WS('|', FromDate, ToDate, LeaveStatus, IsApproved, ApprovedBy, Remarks) ORDER BY FromDate) FROM LeaveEntries WHERE EmployeeId=@Id", "@Id", id))

        ' The template, filled and uploaded under its own name.
        browser.PostFiles(Fields("btn_OK", "Import"), Tuple.Create("fleup_Employee", "ImportLeaveEntries.xls",
            Workbook(Header, {"JLV1", "JCL", "Full Day", New Date(2026, 1, 5), New Date(2026, 1, 7), "false", "", "changed"})))
        ' Same employee and same start date: the existing 5 January row is updated in place, not
        ' added. There are still two rows, and the first now runs to the 7th, is unapproved and
        ' has the remarks "changed". The .xls name on xlsx content is accepted.
        Assert.Equal("Total 1 Employee Leaves Imported Successfully.", browser.Text("lbl_Error"))
        Assert.Equal("2026-01-05|2026-01-07|0|changed,2026-01-20|2026-01-20|0|",
                     WebSession.Sql("SELECT GROUP_CONCAT(CONCAT_WS('|', FromDate, ToDate, IsApproved, Remarks) ORDER BY FromDate) FROM LeaveEntries WHERE EmployeeId=@Id", "@Id", id))
    End Sub

    <Fact>
    Public Sub ExportEmployeesDetailsHoldsEveryEmployeeOfTheUsersCompaniesAsCsvAndXlsx()
        NewEmployee("JEX1", ", Designation, FatherName, DOJ, Email", ", 'Clerk', 'Father, Senior', '2024-03-01', 'jex1@localhost'")
        NewEmployee("JEX2", ", CompanyId", ", 2")
        ' Other employees of company 1 may exist in the database, so the expected row count is
        ' read from it rather than fixed.
        Dim inCompany = CLng(WebSession.Sql("SELECT COUNT(*) FROM Employees WHERE CompanyId=1"))
        Dim browser = SignIn("admin", "admin")
        browser.Get("Utilities/ExportEmployeesDetails.aspx?Id=1")
        ' Empty entries are dropped, so a trailing CRLF adds no line; after the header, one line
        ' per employee remains.
        Dim csv = System.Text.Encoding.UTF8.GetString(browser.PostForBytes(Fields("Format", "rdo_Csv", "btn_OK", "Export"))).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.StartsWith("EmployeeCode,EmployeeName,DeviceCode,Company,", csv(0))
        Assert.Equal(inCompany, csv.Length - 1)
        Dim jex1 = csv.Single(Function(line) line.StartsWith("JEX1,")).Split(","c)
        ' The first seven columns are code, name, device code (all "JEX1" from NewEmployee),
        ' company name, two empty columns, then the designation. Column 12 holds the joining date,
        ' which is parsed so its text format does not matter.
        Assert.Equal({"JEX1", "JEX1", "JEX1", "Default", "", "", "Clerk"}, jex1.Take(7).ToArray())
        Assert.Equal(New Date(2024, 3, 1), Date.Parse(jex1(12)))
        Assert.DoesNotContain(csv, Function(line) line.StartsWith("JEX2,"))

        ' DataRange leaves out the header row, so its row count is the employee count.
        Using book As New XLWorkbook(New MemoryStream(browser.PostForBytes(Fields("Format", "rdo_Excel", "btn_OK", "Export"))))
            Dim table = book.Worksheet("Employeelist").Table("Table1")
            Assert.Equal("DeviceCode", table.HeadersRow().Cell(3).GetString())
            Assert.Equal(inCompany, CLng(table.DataRange.RowCount()))
            Assert.Contains(table.DataRange.Rows(), Function(row) row.Cell(1).GetString() = "JEX1" AndAlso row.Cell(7).GetString() = "Clerk")
        End Using

        ' Id=2 selects the other export, whose columns are the personal details.
        browser.Get("Utilities/ExportEmployeesDetails.aspx?Id=2")
        csv = System.Text.Encoding.UTF8.GetString(browser.PostForBytes(Fields("Format", "rdo_Csv", "btn_OK", "Export"))).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.StartsWith("EmployeeCode,FatherName,MotherName,ContactNo,eMail,", csv(0))
        ' The name with a comma is quoted, and the empty mother name and contact number leave
        ' empty fields.
        Assert.StartsWith("JEX1,""Father, Senior"",,,jex1@localhost,", csv.Single(Function(line) line.StartsWith("JEX1,")))
        Using book As New XLWorkbook(New MemoryStream(browser.PostForBytes(Fields("Format", "rdo_Excel", "btn_OK", "Export"))))
            Dim table = book.Worksheet("Employeelistotherdetails").Table("Table1")
            Assert.Equal("eMail", table.HeadersRow().Cell(5).GetString())
            ' In the workbook the same name is stored unquoted.
            Assert.Contains(table.DataRange.Rows(), Function(row) row.Cell(1).GetString() = "JEX1" AndAlso row.Cell(2).GetString() = "Father, Senior")
        End Using
    End Sub

    <Fact>
    Public Sub EmployeeOTRegisterShowsEachDaysOvertimeAndStoresAnEditedRow()
        Dim id = NewEmployee("JOT1")
        ' The log sits on the 3rd of the current month, the month the page shows by default, with
        ' 95 minutes of overtime.
        Dim third As New Date(Today.Year, Today.Month, 3)
        WebSession.Sql("INSERT INTO AttendanceLogs (EmployeeId, AttendanceDate, PunchRecords, OverTime) VALUES (@Id, @Day, '', 95)", "@Id", id, "@Day", third)
        Dim browser = SignIn("admin", "admin")
        browser.Get("Manage/EmployeeOTRegister.aspx")
        browser.Post(Fields("txtCode", "JOT1", "btnGo", "Go"))
        Dim row = Regex.Match(browser.Html, "<td>JOT1</td><td>JOT1</td><td><a[^>]*>Edit</a></td>(.*?)</tr>", RegexOptions.Singleline).Groups(1).Value
        ' After the Edit link come the day cells. Day 3 is the third one, and 95 minutes shows as
        ' 1:35 (60 + 35); the days without logs show "-".
        Assert.Equal({"-", "-", "1:35", "-"}, Regex.Matches(row, "<td>([^<]*)</td>").Cast(Of Match)().Take(4).Select(Function(m) m.Groups(1).Value).ToArray())

        ' Edit$0 is the grid's edit postback for the first row; it turns the day cells into text
        ' boxes.
        browser.Post(Fields("__EVENTTARGET", "dg_AttendanceLogsForOT", "__EVENTARGUMENT", "Edit$0"))
        ' The full name of the day-3 box, ending in $txt_3, is read from the HTML rather than
        ' spelled out.
        Dim box = Regex.Match(browser.Html, "name=""([^""]*\$txt_3)""").Groups(1).Value
        Assert.Contains("value=""1:35"" size=""4"" name=""" & box & """", browser.Html)
        ' The entry 2:30 is stored as 150 minutes (2 × 60 + 30), with IsOTPayable 0.
        browser.Post(Fields(box, "2:30", "__EVENTTARGET", "dg_AttendanceLogsForOT", "__EVENTARGUMENT", "Update$0"))
        Assert.Equal("150|0", WebSession.Sql("SELECT CONCAT(OverTime, '|', IsOTPayable) FROM AttendanceLogs WHERE EmployeeId=@Id", "@Id", id))
        Assert.Contains("<td>2:30</td>", browser.Html)
        ' April's grid is updated after May is picked without Go: April's days are the ones stored.
        browser.Post(Fields("txtCode", "JOT1", "drpMonth", "04", "btnGo", "Go"))
        browser.Post(Fields("__EVENTTARGET", "dg_AttendanceLogsForOT", "__EVENTARGUMENT", "Edit$0"))
        ' This Update carries month 05 while the grid being edited shows April. The only check is
        ' that the grid row renders again.
        browser.Post(Fields("drpMonth", "05", "__EVENTTARGET", "dg_AttendanceLogsForOT", "__EVENTARGUMENT", "Update$0"))
        Assert.Contains("<td>JOT1</td><td>JOT1</td><td><a", browser.Html)
    End Sub

    ''' <summary>Plays an SMTP server until stopped; answers the recipients and subjects of the mails it took.</summary>
    Private Shared Function ReceiveMails(listener As TcpListener) As List(Of String)
        ' Each entry is one finished message: its last RCPT TO line, a space, then its Subject
        ' header line.
        Dim mails As New List(Of String)
        Try
            ' Connections are served one after another. The loop ends only when AcceptTcpClient
            ' throws after the test stops the listener.
            Do
                Using client = listener.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    ' The client waits for this greeting before sending commands.
                    writer.WriteLine("220 localhost")
                    Dim mail = "", inData = False
                    Do
                        Dim line = reader.ReadLine()
                        ' A client that closes without QUIT ends just this connection.
                        If line Is Nothing Then Exit Do
                        If inData Then
                            ' A lone "." ends the DATA section, and only then is the message
                            ' recorded, so a message cut off mid-DATA is not counted.
                            If line = "." Then inData = False : writer.WriteLine("250 OK") : mails.Add(mail)
                            If line.StartsWith("Subject:") Then mail &= line
                        ElseIf line.StartsWith("DATA") Then
                            inData = True : writer.WriteLine("354 go on")
                        ElseIf line.StartsWith("QUIT") Then
                            writer.WriteLine("221 bye") : Exit Do
                        Else
                            ' Each RCPT TO line restarts the text, so with several recipients only
                            ' the last one is kept. Every other command, such as EHLO or MAIL
                            ' FROM, gets 250.
                            If line.StartsWith("RCPT TO:") Then mail = line & " "
                            writer.WriteLine("250 OK")
                        End If
                    Loop
                End Using
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            Return mails
        End Try
    End Function

    <Fact>
    Public Sub ADepartmentHeadApprovesRejectsAndDeletesTheDepartmentsManualPunches()
        Dim department = CInt(WebSession.Sql("INSERT INTO Departments (DepartmentFName, DepartmentSName) VALUES ('J sales', 'JSAL'); SELECT LAST_INSERT_ID()"))
        Dim head = NewEmployee("JH1", ", DepartmentId, LoginName, LoginPassword", ", " & department & ", 'jhead1', '" & eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw") & "'")
        NewEmployee("JE1", ", DepartmentId, Email", ", " & department & ", 'je1@localhost'")
        NewEmployee("JE2", ", DepartmentId", ", 0")
        WebSession.Sql("INSERT INTO DepartmentHeads VALUES (1, @Department, @Head)", "@Department", department, "@Head", head)
        ' The month is not zero-padded: month 5 of 2026 gives DeviceLogs_5_2026.
        Dim table = "DeviceLogs_" & Today.Month & "_" & Today.Year
        Dim day As New Date(Today.Year, Today.Month, 1)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        WebSession.Sql("UPDATE MailDetails SET SMTPHost='127.0.0.1', Port=@Port", "@Port", CType(listener.LocalEndpoint, IPEndPoint).Port)
        ' The fake server runs on a worker thread while the test drives the pages.
        Dim received = Task.Run(Function() ReceiveMails(listener))
        Try
            Dim browser As New WebSession()
            browser.Get("EmployeeLogin.aspx")
            ' The first post sends a wrong captcha, so the page shows one. Its characters are read
            ' from the <b> tags, and the second post sends them.
            browser.Post(Fields("txt_LoginName", "jhead1", "Txt_Password", "pw", "CaptchaControl1", "-", "Btn_Ok", "Login"))
            Dim code = String.Concat(Regex.Matches(browser.Html, "<b style=""[^""]*"">(.)</b>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
            browser.Post(Fields("txt_LoginName", "jhead1", "Txt_Password", "pw", "CaptchaControl1", code, "Btn_Ok", "Login"))
            browser.Get("Manage/EmployeeDeviceLogs.aspx")
            Assert.Contains(">Manual Entry</option>", browser.Html)
            ' The page made the month's table; the punches go in as the mobile service (device 2) stores those outside the geofence, and one as a manual entry (device 1).
            For Each punch In {("JE1", 8, 2), ("JE1", 9, 2), ("JE1", 10, 1), ("JE2", 8, 2)}
                ' Each tuple is code, hour and device. JE1 punches at 8:00 and 9:00 on device 2
                ' and at 10:00 on device 1; JE2 punches at 8:00.
                WebSession.Sql("INSERT INTO " & table & " (DeviceId, UserId, LogDate, Direction) VALUES (@Device, @User, @Time, 'in')", "@Device", punch.Item3, "@User", punch.Item1, "@Time", day.AddHours(punch.Item2))
            Next
            ' A paging postback rebuilds the grid so the rows just inserted appear.
            browser.Post(Fields("Dg_EmployeeLogRecords$page", "0"))
            ' Each Edit link carries its record as JSON inside an attribute, so it is
            ' HTML-decoded.
            Dim records = Regex.Matches(browser.Html, "return editEntry\((\{.*?\})\)"">Edit").Cast(Of Match)().Select(Function(m) Web.HttpUtility.HtmlDecode(m.Groups(1).Value)).ToList()
            Assert.Equal(3, records.Count)
            Assert.All(records, Sub(r) Assert.Contains("""EmployeeCode"":""JE1""", r))
            Dim field = Function(record As String, name As String) Regex.Match(record, """" & name & """:""([^""]*)""").Groups(1).Value
            ' This posts the single-entry form built from the record's own fields. The checkbox is
            ' sent only when approving, as a browser leaves out unchecked boxes.
            Dim edit = Sub(record As String, approved As Boolean, lastApproved As String)
                           Dim form = Fields("Dg_EmployeeLogRecords$insert", "1", "hdn_EmployeeManualEntryId", field(record, "DeviceLogId"), "hdn_EmployeeId", field(record, "EmployeeId"),
                               "hdn_EmployeeCode", "JE1", "hdn_LogTableName", field(record, "TableName"), "hdn_CreateDate", field(record, "CreatedDate"),
                               "hdn_LogDateTime", field(record, "LogDate"), "hdn_LastApprovedStatus", lastApproved, "txt_ApprovedBy", "JH1", "txt_Remarks", "seen")
                           If approved Then form("chk_IsApproved") = "on"
                           browser.Post(form)
                           Assert.Equal("Manual Entry Updated Successfully. ", browser.Text("Dg_EmployeeLogRecords_message"))
                       End Sub
            Dim approval = Function(record As String) CStr(WebSession.Sql("SELECT CONCAT(IsApproved, '|', ApprovedBy, '|', Remarks) FROM " & table & " WHERE DeviceLogId=@Id", "@Id", CInt(field(record, "DeviceLogId"))))
            edit(records(0), True, "False")
            ' -1 marks an approved entry.
            Assert.Equal("-1|JH1|seen", approval(records(0)))

            ' The bulk save applies approval, approver and remarks to the selected rows, and the
            ' alert counts 2.
            browser.Post(Fields("Dg_EmployeeLogRecords$sel", "1,2", "chk_IsApproved_Bulk", "on", "hdn_ApprovedBy", "JH1", "hdn_Remarks", "all fine", "btn_UpdateSave1", "Save"))
            Assert.Contains("alert('2 Employees Manual Entry Status Updated Successfully')", browser.Html)
            Assert.Equal("-1|JH1|all fine", approval(records(2)))

            ' lastApproved is "True" because the bulk save approved this entry. Unapproving clears
            ' ApprovedBy but keeps the new remarks, giving "0||seen".
            edit(records(2), False, "True")
            Assert.Equal("0||seen", approval(records(2)))

            ' This deletes records(1), the 9:00 punch.
            browser.Post(Fields("Dg_EmployeeLogRecords$delete", "1", "hdn_EmployeeManualEntryId", field(records(1), "DeviceLogId"), "hdn_EmployeeCode", "JE1", "hdn_LogDateTime", field(records(1), "LogDate")))
            Assert.Equal("Employee Manual Entry Deleted Successfully. ", browser.Text("Dg_EmployeeLogRecords_message"))
            Assert.Equal(0L, WebSession.Sql("SELECT COUNT(*) FROM " & table & " WHERE DeviceLogId=@Id", "@Id", CInt(field(records(1), "DeviceLogId"))))

            ' These are the last four successful ESS audit rows, oldest first. Single edits and
            ' the delete are logged as jhead1 with its name as a prefix; the bulk row's UserName
            ' is JH1, so it shows no prefix. The order is: 8:00 approved, bulk of 2, 10:00
            ' cancelled, 9:00 deleted.
            Assert.Equal("jhead1 Update Manual Log Entry(JE1: Time " & day.AddHours(8).ToString("yyyy-MM-dd HH:mm:ss") & ":Approved)|Update Multiple Manual Log Entries(2: Approved)|" &
                         "jhead1 Update Manual Log Entry(JE1: Time " & day.AddHours(10).ToString("yyyy-MM-dd HH:mm:ss") & ":cancel)|jhead1 Delete Manual Log Entry(JE1: Time " & day.AddHours(9).ToString("yyyy-MM-dd HH:mm:ss") & ")",
                         WebSession.Sql("SELECT GROUP_CONCAT(IF(UserName='JH1', OperationType, CONCAT(UserName, ' ', OperationType)) ORDER BY AuditLogId SEPARATOR '|') FROM " &
                                        "(SELECT * FROM AuditLogs WHERE AuditLogType='ESSAuditLogs' AND Description='Success.' ORDER BY AuditLogId DESC LIMIT 4) a"))
        Finally
            ' The pause gives the site time to finish sending its mails before the listener stops.
            Threading.Thread.Sleep(500)
            listener.Stop()
            ' This puts the mail settings back to port 25 on 127.0.0.1.
            WebSession.Sql("UPDATE MailDetails SET SMTPHost='127.0.0.1', Port=25")
            ' Dispose does not touch the month table, so the punches are removed here.
            WebSession.Sql("DELETE FROM " & table & " WHERE DeviceId IN (1, 2) AND UserId IN ('JE1', 'JE2')")
        End Try
        ' Result waits until the server task returns, which happens after Stop.
        Dim mails = received.Result
        ' Four mails go to JE1: one single approval, two from the bulk save, then one
        ' cancellation. The delete sends none.
        Assert.Equal({"RCPT TO:<je1@localhost> Subject: Your Manual Log request has been Approved", "RCPT TO:<je1@localhost> Subject: Your Manual Log request has been Approved",
                      "RCPT TO:<je1@localhost> Subject: Your Manual Log request has been Approved", "RCPT TO:<je1@localhost> Subject: Your Manual Log request has been Cancelled"}, mails.ToArray())
    End Sub

    <Fact>
    Public Sub ThePagesSendAUserWithoutTheirPermissionToUserPermissionsAndOverTheLicenceLimitsToLicenseKeyViolation()
        ' This user is given company 1 and nothing more.
        WebSession.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES ('jnoperm', @Password, '1')", "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"))
        Dim browser = SignIn("jnoperm", "pw")
        For Each page In {"Utilities/ImportEmployeeBioPhoto.aspx", "Utilities/ImportEmployeeLeaves.aspx", "Utilities/ExportEmployeesDetails.aspx?Id=1", "Manage/EmployeeOTRegister.aspx"}
            browser.Get(page)
            ' Each page redirects to the permissions page instead of opening.
            Assert.EndsWith("/UserPermissions.aspx", browser.Url)
        Next
        browser = SignIn("admin", "admin")
        Try
            ' Six more devices (MariaDB's seq_1_to_6 sequence table) exceed the licence limit, so
            ' these pages redirect to the violation page.
            WebSession.Sql("INSERT INTO Devices (SerialNumber) SELECT CONCAT('JDEVLIMIT', seq) FROM seq_1_to_6")
            For Each page In {"Utilities/ImportEmployeeLeaves.aspx", "Utilities/ExportEmployeesDetails.aspx?Id=1"}
                browser.Get(page)
                Assert.EndsWith("/LicenseKeyViolation.aspx", browser.Url)
            Next
        Finally
            ' The extra devices are removed even if an assertion fails, so other tests are not
            ' redirected.
            WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'JDEVLIMIT%'")
        End Try
        ' Once they are removed, the same page opens normally.
        browser.Get("Utilities/ExportEmployeesDetails.aspx?Id=1")
        Assert.EndsWith("/Utilities/ExportEmployeesDetails.aspx?Id=1", browser.Url)
    End Sub
End Class
