Imports System.IO
Imports ClosedXML.Excel
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports Xunit

''' <summary>
''' Eight employees on a 09:00-18:00 shift (5 minutes grace) with Monday 1 April 2024's punches
''' posted as a device posts them: on time, none, 09:20, leaving at 16:00, casual leave, one punch,
''' outdoor duty, staying to 20:00; RPR1 on time, for recalculation.
''' </summary>
Public Class ReportData

    Public Sub New()
        WebSession.UseSiteDatabase()
        ' Child rows of the RP employees go first, then the employees and the shift, so a rerun
        ' starts clean.
        For Each table In {"AttendanceLogs", "LeaveEntries", "SpecialOffEntries"}
            WebSession.Sql("DELETE t FROM " & table & " t JOIN Employees e ON e.EmployeeId=t.EmployeeId WHERE e.EmployeeCode LIKE 'RP%'")
        Next
        WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'RP%'")
        WebSession.Sql("DELETE FROM Shifts WHERE ShiftSName='RP'")
        WebSession.Sql("INSERT INTO Shifts (ShiftFName, ShiftSName, BeginTime, EndTime, LateGrace, EarlyGrace) VALUES ('Report Shift', 'RP', '09:00', '18:00', 5, 5)")
        ' MariaDB's seq_1_to_9 sequence table yields 1 to 9, which makes RP01 to RP09 with device
        ' codes 9201 to 9209.
        WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, Designation, ShiftId) SELECT CONCAT('RP0', seq), CONCAT('Report ', seq), 9200 + seq, 'Tester', ShiftId FROM seq_1_to_9, Shifts WHERE ShiftSName='RP'")
        ' RP09 becomes RPR1, which the "RP0" filter of Generate leaves out. The recalculation test
        ' can then add punches to it without changing the other tests' reports.
        WebSession.Sql("UPDATE Employees SET EmployeeCode='RPR1' WHERE EmployeeCode='RP09'")
        WebSession.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName) SELECT 'Casual Leave', 'CL' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM LeaveTypes WHERE LeaveTypeSName='CL')")
        WebSession.Sql("INSERT INTO LeaveEntries (EmployeeId, LeaveTypeId, FromDate, ToDate) SELECT EmployeeId, LeaveTypeId, '2024-04-01', '2024-04-01' FROM Employees, LeaveTypes WHERE EmployeeCode='RP05' AND LeaveTypeSName='CL'")
        ' RP07 is away on outdoor duty that day; the daily report test expects it under "On
        ' OutDoor Duty".
        WebSession.Sql("INSERT INTO SpecialOffEntries (EmployeeId, FromDate, ToDate, Remarks) SELECT EmployeeId, '2024-04-01', '2024-04-01', 'Site visit' FROM Employees WHERE EmployeeCode='RP07'")
        WebSession.Sql("INSERT INTO Devices (SerialNumber, DeviceSName) SELECT 'RPGATE', 'Gate' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM Devices WHERE SerialNumber='RPGATE')")
        ' The April 2024 log table may not exist yet, so it is checked before deleting. The
        ' BETWEEN compares strings, which suits these four-digit codes.
        If CLng(WebSession.Sql("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name='DeviceLogs_4_2024'")) > 0 Then
            WebSession.Sql("DELETE FROM DeviceLogs_4_2024 WHERE UserId BETWEEN '9201' AND '9209'")
        End If
        ' 9201 is on time, 9203 late, 9204 leaves at 16:00, 9206 punches once, 9208 stays to
        ' 20:00, and 9209 (RPR1) is on time. 9202, 9205 and 9207 don't punch.
        Punch("9201 09:00", "9201 18:00", "9203 09:20", "9203 18:00", "9204 09:00", "9204 16:00", "9206 09:00", "9208 09:00", "9208 20:00", "9209 09:00", "9209 18:00")
    End Sub

    ''' <summary>Posts "code hh:mm" punches of 1 April 2024 from the Gate device, as its ATTLOG push.</summary>
    Public Shared Sub Punch(ParamArray punches As String())
        ' e.g. "9203 09:20" becomes "9203 04-01 09:20 0".
        SpecialData.Punch("RPGATE", punches.Select(Function(p) p.Split(" "c)(0) & " 04-01 " & p.Split(" "c)(1) & " 0").ToArray())
    End Sub
End Class

Public Class ReportPagesTests
    Implements IClassFixture(Of ReportData)
    Private Const Monthly As String = "Reports/MonthlyAttendanceReport.aspx", Daily As String = "Reports/DailyAttendanceReport.aspx"

    ''' <summary>
    ''' The fixture is taken only so that xUnit builds it before these tests.
    ''' </summary>
    Public Sub New(data As ReportData)
    End Sub

    ''' <summary>Opens the page, picks the report type (a postback of its own) and generates the RP0 employees' report from..to (d-M-yyyy).</summary>
    Private Shared Function Generate(browser As WebSession, page As String, type As String, format As String, fromDate As String, toDate As String, ParamArray more As String()) As Byte()
        browser.Get(page)
        ' Picking a type is a postback of its own, so it is posted before the report's form is
        ' filled in.
        browser.Post(Fields("__EVENTTARGET", "drp_ReportType", "drp_ReportType", type))
        Dim form = Fields("drp_ReportType", type, "rbtn_FileFormat", format, "btn_GenerateReport", "Generate", "chk_FilterEmployee", "on", "txt_EmployeeCode", "RP0",
            "drp_EmployeeCategory", "0", "drp_EmployeeDesignation", "All", "drp_EmployeeLocation", "All", "drp_EmployeeType", "All", "txt_LateEarlyGraceValue", "10", "drp_NoofDigit", "0")
        ' "1-4-2024" splits into day 1, month 4 and year 2024, for the DD, MM and YYYY drop-downs
        ' of each date.
        Dim dates = {fromDate.Split("-"c), toDate.Split("-"c)}
        For Each side In {(0, "Drp_FromDate"), (1, "Drp_ToDate")}
            form(side.Item2 & "DD") = dates(side.Item1)(0) : form(side.Item2 & "MM") = dates(side.Item1)(1) : form(side.Item2 & "YYYY") = dates(side.Item1)(2)
        Next
        ' Extra pairs are applied last, so they replace defaults; e.g. txt_EmployeeCode "RPR1"
        ' replaces "RP0".
        For Each pair In Fields(more)
            form(pair.Key) = pair.Value
        Next
        browser.Post(form)
        ' The response body: a PDF, an xlsx workbook or CSV text, depending on the report.
        Return browser.Body
    End Function

    ''' <summary>The rows of a sheet of an Excel report (title, parameters, then the columns' row) by column.</summary>
    Friend Shared Function Sheet(workbook As Byte(), name As String) As List(Of Dictionary(Of String, String))
        Using book As New XLWorkbook(New MemoryStream(workbook))
            Dim worksheet = book.Worksheet(name)
            ' Row 3 holds the column names. Repeated names would make ToDictionary throw.
            Dim columns = worksheet.Row(3).CellsUsed().Select(Function(c) c.GetString()).ToArray()
            ' Data runs from row 4 to the last used row: if that is row 10, Range(4, 7) yields
            ' rows 4 to 10. Max(0, …) gives an empty list when nothing follows the header.
            Return Enumerable.Range(4, Math.Max(0, worksheet.LastRowUsed().RowNumber() - 3)).Select(Function(r) Enumerable.Range(0, columns.Length).ToDictionary(Function(i) columns(i), Function(i) worksheet.Cell(r, i + 1).GetString())).ToList()
        End Using
    End Function

    ''' <summary>The texts of every cell of an Excel report.</summary>
    Private Shared Function Cells(workbook As Byte()) As String()
        Using book As New XLWorkbook(New MemoryStream(workbook))
            Return book.Worksheets.SelectMany(Function(s) s.CellsUsed()).Select(Function(c) c.GetString()).ToArray()
        End Using
    End Function

    ''' <summary>Checks that the bytes are a PDF that PdfSharpCore wrote.</summary>
    Private Shared Sub AssertPdf(pdf As Byte())
        ' Bytes that aren't ASCII become '?', which doesn't touch the header or the Producer entry
        ' checked below.
        Dim text = System.Text.Encoding.ASCII.GetString(pdf)
        Assert.StartsWith("%PDF-", text)
        Assert.Contains("/Producer (PDFsharp", text)
    End Sub

    <Fact>
    Public Sub MonthlyReportTypesComeBackInEachFormatFromThePunches()
        Dim browser = SignIn("admin", "admin")
        Dim types = {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "Custom Monthly Status Report",
            "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Detailed Work Duration(Four Punch)"}
        For Each type In types
            AssertPdf(Generate(browser, Monthly, type, "PDF", "1-4-2024", "30-4-2024"))
            ' Monthly Sheet Designation is checked for the designation "Tester" rather than an RP0
            ' code.
            Assert.Contains(Cells(Generate(browser, Monthly, type, "Excel", "1-4-2024", "30-4-2024")), Function(c) If(type = "Monthly Sheet Designation", c = "Tester", c.Contains("RP0")))
        Next
        ' Form13 is picked through the ReportName query value and also needs its own month and
        ' year selects.
        AssertPdf(Generate(browser, Monthly & "?ReportName=Form13 Report", "Form13 Report", "PDF", "1-4-2024", "30-4-2024", "drp_SelectMonth", "4", "drp_SelectYrear", "2024"))
        Dim form13 = Sheet(Generate(browser, Monthly & "?ReportName=Form13 Report", "Form13 Report", "Excel", "1-4-2024", "30-4-2024", "drp_SelectMonth", "4", "drp_SelectYrear", "2024"), "EmployeeAttendance")
        Assert.Equal(("01", "9:00"), (form13.First(Function(r) r("EmployeeCode") = "RP01")("2"), form13.First(Function(r) r("EmployeeCode") = "RP01")("2d2")))

        Dim detailed = Sheet(Generate(browser, Monthly, "Detailed Work Duration", "Excel", "1-4-2024", "30-4-2024"), "EmployeeAttendance")
        Dim late = detailed.First(Function(r) r("EmployeeCode") = "RP03")
        ' Day 1 columns for RP03: status P, in at 09:20, out at 18:00, late 00:15, which is 20
        ' minutes less 5 of grace.
        Assert.Equal(("P", "09:20", "18:00", "00:15"), (late("1"), late("1d1"), late("1d2"), late("1d4")))
        ' RP04 leaves 120 minutes before 18:00, less 5 of grace, giving 01:55 early. RP08 works
        ' 18:00 to 20:00, giving 02:00.
        Assert.Equal(("01:55", "02:00"), (detailed.First(Function(r) r("EmployeeCode") = "RP04")("1d5"), detailed.First(Function(r) r("EmployeeCode") = "RP08")("1d6")))

        Assert.Contains(vbCrLf & "RP03,1,", System.Text.Encoding.UTF8.GetString(Generate(browser, Monthly, "CSV Export", "Excel", "1-4-2024", "30-4-2024")))
        Dim lines = System.Text.Encoding.UTF8.GetString(Generate(browser, Monthly & "?ReportName=Monthly CSV Export", "Custom CSV Export", "Excel", "1-4-2024", "30-4-2024")).Split({vbCrLf}, StringSplitOptions.None)
        ' The header line's "CL" column gives the index of RP05's value, which must be one day of
        ' casual leave.
        Assert.Equal("1", lines.First(Function(l) l.StartsWith("RP05,0,")).Split(","c)(Array.IndexOf(lines(0).Split(","c), "CL")))

        ' Each employee's total line: the Summary type's days, the Detailed type's worked, overtime and late time.
        ' RP08's overtime is on a Monday, so none of it is weekend hours.
        Dim summary = Sheet(Generate(browser, Monthly, "Summary Report", "Excel", "1-4-2024", "30-4-2024"), "EmployeeAttendance")
        Assert.Equal("0", summary.First(Function(r) r("EmployeeCode") = "RP08")("TotalWeekendHours"))
        For Each type In {"Basic Work Duration", "Periodwise Report"}
            Dim totals = Sheet(Generate(browser, Monthly, type, "Excel", "1-4-2024", "30-4-2024"), "EmployeeAttendance")
            For Each s In summary
                ' Pulls the worked duration, the overtime and the late hours out of the Detailed
                ' report's LogRecords text for the same employee.
                Dim times = System.Text.RegularExpressions.Regex.Match(detailed.First(Function(r) r("EmployeeCode") = s("EmployeeCode"))("LogRecords"), "Work Duration: (\S+) Hrs\. Total OT: (\S+) .* Late By Hrs: (\S+)").Groups
                ' Assert.Matches reads the string as a regex, so its dots are escaped; the times
                ' and day counts are inserted as they are.
                Assert.Matches($"^ Total Duration: {times(1)} Hrs\. Total OT: {times(2)} Hrs\. Present: {s("PresentDays")} Absent: {s("AbsentDays")} WeeklyOff: {s("WeeklyOff")} Holidays: {s("Holidays")} " &
                    $"Leaves Taken: {s("LeaveDays")} Late By Hrs: {times(3)} Late By Days: {s("LateBy")} Early going By Days: {s("EarlyBy")}$", totals.First(Function(r) r("EmployeeCode") = s("EmployeeCode"))("LogRecords"))
            Next
        Next
    End Sub

    <Fact>
    Public Sub MonthlyReportRefusesBadRangesAndRecalculatesWhenAsked()
        Dim browser = SignIn("admin", "admin")
        ' 1 April to 2 May spans 32 days, one more than allowed.
        Generate(browser, Monthly, "Basic Report", "Excel", "1-4-2024", "2-5-2024")
        Assert.Contains("This Report Can be generated only for a max of 31 days.", browser.Html)
        Generate(browser, Monthly, "Basic Report", "Excel", "2-4-2024", "1-4-2024")
        Assert.Contains("To Date  must be Greater than From Date.", browser.Html)

        ' Reads RPR1's day-1 out time, with the recalculate box posted as given: "" leaves it
        ' unticked.
        Dim outPunch = Function(recalculate As String) Sheet(Generate(browser, Monthly, "Detailed Work Duration", "Excel", "1-4-2024", "30-4-2024", "chk_RecalculateAttendance", recalculate, "txt_EmployeeCode", "RPR1"), "EmployeeAttendance").
            First(Function(r) r("EmployeeCode") = "RPR1")("1d2")
        Assert.Equal("18:00", outPunch(""))
        ReportData.Punch("9209 18:30")
        ' Without recalculation the report keeps the attendance already calculated, so the new
        ' 18:30 punch doesn't show yet.
        Assert.Equal("18:00", outPunch(""))
        Assert.Equal("18:30", outPunch("on"))
    End Sub

    <Fact>
    Public Sub DailyReportListsTheEmployeesOfEachStatus()
        Dim browser = SignIn("admin", "admin")
        ' RP02 counts as short worked with no time at all. RP07 is present as well as on outdoor
        ' duty.
        Dim expected As New Dictionary(Of String, String) From {{"Present", "RP01 RP03 RP04 RP06 RP07 RP08"}, {"Absent", "RP02"}, {"Late Coming", "RP03"}, {"Early Going", "RP04"},
            {"On Leave", "RP05"}, {"On OutDoor Duty", "RP07"}, {"Short Worked", "RP02 RP03 RP04 RP06"}, {"Extra Worked", "RP08"}, {"Missed Out Punch", "RP06"}}
        For Each status In expected
            Dim listed = Sheet(Generate(browser, Daily, "Basic Report", "Excel", "1-4-2024", "1-4-2024", "chk_SelectStatus", "on", "Lst_SelectStatus", status.Key), "AttendanceLog")
            Assert.Equal(status.Value, String.Join(" ", listed.Select(Function(r) r("EmployeeCode")).OrderBy(Function(c) c)))
        Next
        ' Both statuses are selected together, and the list must hold the employees of either.
        Dim lateOrEarly = Sheet(Generate(browser, Daily, "Basic Report", "Excel", "1-4-2024", "1-4-2024", "chk_SelectStatus", "on", "Lst_SelectStatus", "Late Coming" & vbLf & "Early Going"), "AttendanceLog")
        Assert.Equal("RP03 RP04", String.Join(" ", lateOrEarly.Select(Function(r) r("EmployeeCode")).OrderBy(Function(c) c)))
        For Each type In {"Basic Report", "Detailed Report", "In Out Duration Report", "Detailed Summary Report", "Summary Report", "IN/OUT Punch Report"}
            AssertPdf(Generate(browser, Daily, type, "PDF", "1-4-2024", "1-4-2024"))
            Assert.Contains(Cells(Generate(browser, Daily, type, "Excel", "1-4-2024", "1-4-2024")), Function(c) c.Contains("RP08"))
        Next
        Dim punches = Sheet(Generate(browser, Daily, "IN/OUT Punch Report", "Excel", "1-4-2024", "1-4-2024"), "LogRecords").First(Function(r) r("EmployeeCode") = "RP08")
        Assert.Equal(("09:00", "20:00"), (punches("Log1"), punches("Log2")))
        ' The daily CSV line starts with the date in yyyy-MM-dd, then the code and the name.
        Assert.Contains("2024-04-01,RP03,Report 3,", System.Text.Encoding.UTF8.GetString(Generate(browser, Daily, "CSV Export", "Excel", "1-4-2024", "1-4-2024")))
    End Sub

    <Fact>
    Public Sub ReportsNeedThePermissionAndTheLicenceLimits()
        WebSession.Sql("DELETE FROM Users WHERE Login='rpnoreports'")
        ' The password is stored in the one-way form that sign-in compares against; the user has
        ' no report permission.
        WebSession.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES ('rpnoreports', @Password, '1')", "@Password", Utilities.EncryptPassword.getEncryptedPassword("pw"))
        Dim browser = SignIn("rpnoreports", "pw")
        For Each page In {Monthly, Daily}
            browser.Get(page)
            Assert.EndsWith("/UserPermissions.aspx", browser.Url)
        Next
        browser = SignIn("admin", "admin")
        Try
            ' Six extra devices must push both report pages to the licence violation page.
            WebSession.Sql("INSERT INTO Devices (SerialNumber) SELECT CONCAT('RPLIMIT', seq) FROM seq_1_to_6")
            For Each page In {Monthly, Daily}
                browser.Get(page)
                Assert.EndsWith("/LicenseKeyViolation.aspx", browser.Url)
            Next
            WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'RPLIMIT%'")
            ' With the devices gone, 201 extra employees alone must also trigger the violation.
            WebSession.Sql("INSERT INTO Employees (EmployeeCode) SELECT CONCAT('RPLIMIT', seq) FROM seq_1_to_201")
            browser.Get(Monthly)
            Assert.EndsWith("/LicenseKeyViolation.aspx", browser.Url)
        Finally
            WebSession.Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'RPLIMIT%'")
            WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'RPLIMIT%'")
        End Try
        ' After the cleanup the same admin reaches the report again, so the redirects came from
        ' the limits.
        browser.Get(Monthly)
        Assert.EndsWith("/Reports/MonthlyAttendanceReport.aspx", browser.Url)
    End Sub
End Class
