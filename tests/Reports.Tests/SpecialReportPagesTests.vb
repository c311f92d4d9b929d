Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports Xunit

''' <summary>
''' Five employees on a 09:00-18:00 shift (5 minutes grace) punching on Monday 1 April 2024 as
''' devices post them: SR01 (Production, Permanent, Welder) 09:00-18:00 at the gate; SR02 (Production,
''' Permanent, Welder) not at all; SR03 (Production, Contract, Welder) 09:00, lunch (canteen work code
''' 5) 12:30, 18:00; SR04 (Stores, Permanent, Clerk) 10:00-14:00 on site visit (work code 7) at the
''' temperature device, 36.6 with a mask then 38.2 without; SR05 (Stores, Permanent, Clerk) 09:00,
''' 13:00, 14:00, 18:00. SRX6 stays late on Monday 6 May, works Sunday 5 May (his weekly off) and
''' Tuesday 7 May (a holiday). Nobody has left: DOR is the table's default, 3000-01-01.
''' </summary>
Public Class SpecialData

    ''' <summary>
    ''' The constructor runs once for the whole test class, since the class takes it through
    ''' IClassFixture. It first deletes whatever an earlier run left, so that every run starts from
    ''' the same rows. AttendanceLogs is cleared before Employees because its DELETE finds the SR
    ''' rows only through the join on EmployeeCode.
    ''' </summary>
    Public Sub New()
        WebSession.UseSiteDatabase()
        WebSession.Sql("DELETE a FROM AttendanceLogs a JOIN Employees e ON e.EmployeeId=a.EmployeeId WHERE e.EmployeeCode LIKE 'SR%'")
        WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode LIKE 'SR%'")
        ' Work codes '5' and '7' are deleted by their value and not by a name, so any other row
        ' with either code is removed as well.
        For Each statement In {"DELETE FROM Departments WHERE DepartmentSName LIKE 'SR%'", "DELETE FROM Shifts WHERE ShiftSName='SR'", "DELETE FROM Holidays WHERE HolidayName='SR Day'",
                               "DELETE FROM WorkCodes WHERE WorkCode IN ('5', '7')", "DELETE FROM Devices WHERE SerialNumber IN ('SRGATE', 'SRTEMP')"}
            WebSession.Sql(statement)
        Next
        ' The information_schema check skips a monthly log table that does not exist yet. A DELETE
        ' on a missing table would fail the constructor.
        For Each table In {"DeviceLogs_4_2024", "DeviceLogs_5_2024"}
            If CLng(WebSession.Sql("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@Table", "@Table", table)) > 0 Then
                ' The table name is concatenated because a parameter cannot name a table. BETWEEN
                ' compares the UserId text, and all six four-digit device codes from 9301 to 9306
                ' fall inside that range.
                WebSession.Sql("DELETE FROM " & table & " WHERE UserId BETWEEN '9301' AND '9306'")
            End If
        Next
        ' LateGrace and EarlyGrace are 5 minutes on a 09:00-18:00 shift. Report 9's LateBy and
        ' EarlyBy for SR04 are worked out from these values.
        WebSession.Sql("INSERT INTO Shifts (ShiftFName, ShiftSName, BeginTime, EndTime, LateGrace, EarlyGrace) VALUES ('Special Shift', 'SR', '09:00', '18:00', 5, 5)")
        WebSession.Sql("INSERT INTO Departments (DepartmentFName, DepartmentSName) VALUES ('SR Production', 'SRP'), ('SR Stores', 'SRS')")
        ' A derived table of literal rows produces the six employees. SRX6's empty Dept matches no
        ' department, so the LEFT JOIN gives him DepartmentId 0. The comma join with Shifts,
        ' filtered to 'SR', puts every employee on the shift inserted above. EmployeeCodeInDevice
        ' is the PIN that the posted punches carry.
        WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, DepartmentId, EmployementType, Designation, ShiftId) " &
            "SELECT e.Code, CONCAT('Special ', e.Code), e.Device, IFNULL(d.DepartmentId, 0), e.Type, e.Designation, s.ShiftId FROM (" &
            "SELECT 'SR01' Code, '9301' Device, 'SRP' Dept, 'Permanent' Type, 'Welder' Designation UNION ALL SELECT 'SR02', '9302', 'SRP', 'Permanent', 'Welder' UNION ALL " &
            "SELECT 'SR03', '9303', 'SRP', 'Contract', 'Welder' UNION ALL SELECT 'SR04', '9304', 'SRS', 'Permanent', 'Clerk' UNION ALL " &
            "SELECT 'SR05', '9305', 'SRS', 'Permanent', 'Clerk' UNION ALL SELECT 'SRX6', '9306', '', 'Permanent', 'Driver') e " &
            "LEFT JOIN Departments d ON d.DepartmentSName=e.Dept, Shifts s WHERE s.ShiftSName='SR'")
        WebSession.Sql("INSERT INTO Devices (SerialNumber, DeviceFName, DeviceSName, FaceDeviceType) VALUES ('SRGATE', 'SR Gate', 'SRG', ''), ('SRTEMP', 'SR Temperature', 'SRT', 'FaceTMP')")
        ' IsCanteen=1 makes code 5 a canteen code, and reports 11 and 12 count it as "Lunch 1" for
        ' SR03.
        WebSession.Sql("INSERT INTO WorkCodes (WorkCode, WorkCodeName, IsCanteen) VALUES ('5', 'Lunch', 1), ('7', 'Site Visit', 0)")
        WebSession.Sql("INSERT INTO Holidays (HolidayDate, HolidayName, CompanyId) VALUES ('2024-05-07', 'SR Day', 1)")
        ' SR02 (9302) posts nothing, so the reports show SR02 as absent. The 9306 punches fall in
        ' May and land in DeviceLogs_5_2024. That is why the constructor clears both monthly
        ' tables.
        Punch("SRGATE", "9301 04-01 09:00 0", "9301 04-01 18:00 0", "9303 04-01 09:00 0", "9303 04-01 12:30 5", "9303 04-01 18:00 0",
              "9305 04-01 09:00 0", "9305 04-01 13:00 0", "9305 04-01 14:00 0", "9305 04-01 18:00 0",
              "9306 05-05 09:00 0", "9306 05-05 20:00 0", "9306 05-06 09:00 0", "9306 05-06 19:00 0", "9306 05-07 09:00 0", "9306 05-07 21:00 0")
        ' SR04 punches only at the temperature device. This gives the work-code, count and Covid19
        ' reports a second device to tell apart.
        Punch("SRTEMP", "9304 04-01 10:00 7", "9304 04-01 14:00 7")
        ' No push carries them here: the temperature device's readings are put on its punches.
        WebSession.Sql("UPDATE DeviceLogs_4_2024 SET BodyTemperature=IF(HOUR(LogDate)=10, 36.6, 38.2), IsMaskOn=IF(HOUR(LogDate)=10, 1, 0) WHERE UserId='9304'")
    End Sub

    ''' <summary>Posts "code MM-dd HH:mm workcode" punches of 2024 from the device, as its ATTLOG push.</summary>
    Friend Shared Sub Punch(serial As String, ParamArray punches As String())
        ' CInt fails if the serial is not in Devices, so a device must be inserted before its
        ' punches are posted.
        Dim deviceId = CInt(WebSession.Sql("SELECT DeviceId FROM Devices WHERE SerialNumber=@SN", "@SN", serial))
        Dim objError As New ErrorObj
        ' Each "PIN MM-dd HH:mm code" text is split on spaces and rebuilt as a tab-separated
        ' ATTLOG line. For example, "9303 04-01 12:30 5" becomes 9303, 2024-04-01 12:30:00, 0, 1,
        ' 5. The 0 and 1 fields are the ones that the push test in DevicePushTests reads back as
        ' "in" and "Finger". Lines are joined with LF.
        DeviceManagement.AddDeviceLogsForWebMonthwise(deviceId, String.Join(vbLf, punches.Select(Function(p) p.Split(" "c)).Select(Function(p) p(0) & vbTab & "2024-" & p(1) & " " & p(2) & ":00" & vbTab & "0" & vbTab & "1" & vbTab & p(3))), False, objError, Nothing, serial)
        ' Any failure reported by the library would leave text in Message.
        Assert.Equal("", objError.Message)
    End Sub
End Class

''' <summary>
''' The SpecialData fixture makes the SR rows exist before any test here runs.
''' </summary>
Public Class SpecialReportPagesTests
    Implements IClassFixture(Of SpecialData)
    Private Const Special As String = "Reports/SpecialReports.aspx?Id=", CustomOT As String = "Reports/CustomOTReport.aspx", Snapshot As String = "Reports/DailySnapshotReport.aspx", Logs As String = "Reports/LogRecords.aspx"

    ''' <summary>
    ''' The parameter only makes xUnit build the fixture. Nothing is read from it.
    ''' </summary>
    Public Sub New(data As SpecialData)
    End Sub

    ''' <summary>Opens the page and generates its report as Excel for the employees whose code has the text, from..to (d-M-yyyy), with more fields.</summary>
    Private Shared Function Generate(browser As WebSession, page As String, code As String, fromDate As String, toDate As String, ParamArray more As String()) As Byte()
        browser.Get(page)
        ' The employee filter uses the code text, so "SR0" matches SR01-SR05 and leaves SRX6 out.
        ' Every other category, designation, location and type filter is set to all.
        Dim form = Fields("rbtn_FileFormat", "Excel", "btn_GenerateReport", "Generate", "chk_FilterEmployee", "on", "txt_EmployeeCode", code,
            "drp_EmployeeCategory", "0", "drp_EmployeeDesignation", "All", "drp_EmployeeLocation", "All", "drp_EmployeeType", "All")
        ' A d-M-yyyy date is split into its parts. For example, "1-4-2024" becomes
        ' Drp_FromDateDD=1, Drp_FromDateMM=4 and Drp_FromDateYYYY=2024.
        Dim dates = {fromDate.Split("-"c), toDate.Split("-"c)}
        For Each side In {(0, "Drp_FromDate"), (1, "Drp_ToDate")}
            form(side.Item2 & "DD") = dates(side.Item1)(0) : form(side.Item2 & "MM") = dates(side.Item1)(1) : form(side.Item2 & "YYYY") = dates(side.Item1)(2)
        Next
        ' The extra fields are written after the defaults, so a caller can override any of them.
        For Each pair In Fields(more)
            form(pair.Key) = pair.Value
        Next
        browser.Post(form)
        ' With the Excel format chosen, the response body is the workbook that Rows reads.
        Return browser.Body
    End Function

    ''' <summary>The rows of the report's sheet as "column=value" texts of the columns named, one a row, sorted.</summary>
    Private Shared Function Rows(workbook As Byte(), sheet As String, ParamArray columns As String()) As String()
        ' A column missing from a row gives an empty string but still takes its separating space.
        ' This is why expectations such as "SR01 P 09:00 18:00  " end in spaces. Sorting the rows
        ' makes the checks independent of the report's row order.
        Return ReportPagesTests.Sheet(workbook, sheet).Select(Function(r) String.Join(" ", columns.Select(Function(c) If(r.ContainsKey(c), r(c), "")))).OrderBy(Function(r) r).ToArray()
    End Function

    <Fact>
    Public Sub SpecialReportsComeBackComputedFromThePunches()
        Dim browser = SignIn("admin", "admin")
        ' Every special report is run for 1 April only. A Nothing for extra fields becomes an
        ' empty list.
        Dim report = Function(id As Integer, more As String()) Generate(browser, Special & id, "SR0", "1-4-2024", "1-4-2024", If(more, {}))
        ' Report 14 counts by designation. Both Clerks (SR04, SR05) are present out of 2. Two of
        ' the three Welders are present, because SR02 never punched.
        Assert.Equal({"Clerk 2 2", "Welder 2 3"}, Rows(report(14, Nothing), "AttendanceLog", "Designation", "Present", "Total"))
        Dim oneCompany = {"Lst_FilterCompany", "1", "Company", "rdo_DeselectAllCompany"}
        ' SR02, who has no punch, is not a row in reports 1 and 2.
        Assert.Equal({"SR01 SRP Permanent", "SR03 SRP Contract", "SR04 SRS Permanent", "SR05 SRS Permanent"}, Rows(report(1, oneCompany), "AttendanceLog", "EmployeeCode", "Department", "EmployementType"))
        Assert.Equal({"SR01 Default Permanent", "SR03 Default Contract", "SR04 Default Permanent", "SR05 Default Permanent"}, Rows(report(2, Nothing), "AttendanceLog", "EmployeeCode", "Company", "EmployementType"))
        ' Reports 3, 4 and 5 give the same statuses, and 4 and 5 are filtered to company 1. SR04's
        ' 10:00 in and 14:00 out fall outside the grace periods, so SR04 is marked LateBy/EarlyBy.
        ' SR05's 13:00-14:00 gap still leaves SR05 Present.
        For Each graph In {3, 4, 5}
            Assert.Equal({"SR01 Present", "SR02 Absent", "SR03 Present", "SR04 LateBy/EarlyBy", "SR05 Present"}, Rows(report(graph, If(graph = 3, Nothing, oneCompany)), "AttendanceLog", "EmployeeCode", "Status"))
        Next
        ' SR03 has a single lunch punch, so LastPunch and Duration are empty, which gives the two
        ' trailing spaces. SR04's site visit runs from 10:00 to 14:00, which is 04:00.
        Assert.Equal({"SR03 Lunch 01-Apr-2024 12:30:00  ", "SR04 Site Visit 01-Apr-2024 10:00:00 01-Apr-2024 14:00:00 04:00"}, Rows(report(6, Nothing), "LogRecords", "EmployeeCode", "WorkCodeName", "FirstPunch", "LastPunch", "Duration"))
        Assert.Equal({"SR03 5 00:00", "SR04 7 04:00"}, Rows(report(7, Nothing), "LogRecords", "EmployeeCode", "WorkCode", "Duration"))
        ' At most four logs are shown per employee. SR05 fills all four, and SR02 is marked A with
        ' four empty log columns.
        Assert.Equal({"SR01 P 09:00 18:00  ", "SR02 A    ", "SR03 P 09:00 12:30 18:00 ", "SR04 P 10:00 14:00  ", "SR05 P 09:00 13:00 14:00 18:00"}, Rows(report(8, Nothing), "LogRecords", "EmployeeCode", "DayStatus", "Log1", "Log2", "Log3", "Log4"))
        ' LateBy is 10:00 minus 09:00 minus 5 minutes grace, which gives 00:55. EarlyBy is 18:00
        ' minus 14:00 minus 5 minutes, which gives 03:55.
        Assert.Contains("SR04 Present 10:00 14:00 00:55 03:55", Rows(report(9, Nothing), "AttendanceLog", "EmployeeCode", "Status", "InTime", "OutTime", "LateBy", "EarlyBy"))
        ' After sorting, the first four rows are SR01's gate punches, labelled IN and OUT,
        ' followed by an IN row and an OUT row for absent SR02. SR02's rows carry the date only
        ' and no device.
        Assert.Equal({"SR01 IN 01-04-2024 09:00 SRG", "SR01 OUT 01-04-2024 18:00 SRG", "SR02 IN 01-04-2024 ", "SR02 OUT 01-04-2024 "}, Rows(report(10, Nothing), "LogRecords", "EmployeeCode", "Direction", "LogDate", "DeviceName").Take(4).ToArray())
        ' Only SR03 has a punch with canteen code 5, so only SR03 counts 1.
        Assert.Equal({"SR01 Lunch 0", "SR02 Lunch 0", "SR03 Lunch 1", "SR04 Lunch 0", "SR05 Lunch 0"}, Rows(report(11, Nothing), "EmployeeAttendance", "EmployeeCode", "1d1", "1d2"))
        ' SR03 is the third of the five sorted rows, so its index is 2.
        Assert.Equal("SR03 Lunch 1", Rows(report(12, Nothing), "EmployeeAttendance", "EmployeeCode", "1d1", "1d2")(2))
        ' SR05, with four punches, is the only row without the XXXX mark.
        Assert.Equal({"SR01 09:00 18:00   XXXX", "SR03 09:00 12:30 18:00  XXXX", "SR04 10:00 14:00   XXXX", "SR05 09:00 13:00 14:00 18:00 "}, Rows(report(13, Nothing), "AttendanceLog", "EmployeeCode", "InTime", "OutTime", "InDevice", "OutDevice", "IsMissedOutPunch"))
    End Sub

    <Fact>
    Public Sub WorkCodeReportsNeedTheWorkCodePermission()
        ' The user is deleted first, so the insert makes a single row on every run.
        WebSession.Sql("DELETE FROM Users WHERE Login='srnoworkcode'")
        ' The password is stored in the library's encrypted form, so signing in with "pw" can
        ' match it.
        WebSession.Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES ('srnoworkcode', @Password, '1')", "@Password", Utilities.EncryptPassword.getEncryptedPassword("pw"))
        ' The user gets GenerateReports and no other permission.
        WebSession.Sql("INSERT INTO UserPermissions (UserId, PermissionName) SELECT UserId, 'GenerateReports' FROM Users WHERE Login='srnoworkcode'")
        Dim browser = SignIn("srnoworkcode", "pw")
        For Each id In {6, 7, 8}
            browser.Get(Special & id)
            ' Reports 6 and 7, the work-code reports, send the user to UserPermissions. Report 8
            ' opens.
            Assert.Equal(id <> 8, browser.Url.EndsWith("/UserPermissions.aspx"))
        Next
    End Sub

    <Fact>
    Public Sub CustomOTReportMultipliesTheOTBySettingsItKeeps()
        Dim browser = SignIn("admin", "admin")
        ' The settings are name/value pairs: OT multipliers for normal, holiday and weekly-off
        ' days, and the codes for each kind.
        Dim settings = {"txt_NormalOTValue", "1.5", "txt_HolidayOTValue", "2.5", "txt_WeeklyOffOTValue", "3", "txt_WorkDurationCode", "WD1", "txt_NormalOTCode", "NOT1", "txt_HolidayCode", "HOT1", "txt_WeeklyOffCode", "WOT1"}
        Dim report = Generate(browser, CustomOT, "SRX", "5-5-2024", "7-5-2024", settings)
        ' OT past the 18:00 shift end is multiplied by the day's rate. Monday gives 1 h × 1.5 =
        ' 01:30, Sunday gives 2 h × 3 = 06:00, and Tuesday gives 3 h × 2.5 = 07:30. The 27:00 is
        ' three 9-hour shift days.
        Assert.Equal({"SRX6 27:00 01:30 06:00 07:30"}, Rows(report, "EmployeeAttendance", "EmployeeCode", "PresentDays", "PayDays", "DaysOnWhichWeekEndWorked", "HolidayPresent"))
        browser.Get(CustomOT)
        For i = 0 To settings.Length - 1 Step 2
            ' The pattern accepts the id attribute either before or after the value attribute.
            Assert.Matches("id=""" & settings(i) & """[^>]*value=""" & settings(i + 1) & """|value=""" & settings(i + 1) & """[^>]*id=""" & settings(i) & """", browser.Html)
        Next
        ' 1 April to 2 May is 32 days counting both ends, which is one more than the limit.
        Generate(browser, CustomOT, "SRX", "1-4-2024", "2-5-2024")
        Assert.Contains("This Report Can be generated only for a max of 31 days.", browser.Html)
    End Sub

    <Fact>
    Public Sub SnapshotListsWhoPunchedInTheWindow()
        Dim browser = SignIn("admin", "admin")
        ' The window runs from 08:00 to 13:00, so punches after 13:00 are left out and SR05's
        ' 13:00 is kept. The Direction-In and Direction-Out types each list one time per employee.
        ' For SR03 and SR05, that is the second punch inside the window.
        Dim expected As New Dictionary(Of String, String()) From {
            {"All", {"SR01 Punched 09:00:00;", "SR02 Not Punched ", "SR03 Punched 09:00:00;12:30:00;", "SR04 Punched 10:00:00;", "SR05 Punched 09:00:00;13:00:00;"}},
            {"Punched", {"SR01 Punched 09:00:00;", "SR03 Punched 09:00:00;12:30:00;", "SR04 Punched 10:00:00;", "SR05 Punched 09:00:00;13:00:00;"}},
            {"Not Punched", {"SR02 Not Punched "}}, {"Direction-In", {"SR01 Punched 09:00:00", "SR04 Punched 10:00:00"}}, {"Direction-Out", {"SR03 Punched 12:30:00", "SR05 Punched 13:00:00"}}}
        For Each type In expected
            Dim report = Generate(browser, Snapshot, "SR0", "1-4-2024", "1-4-2024", "drp_ReportType", type.Key, "drp_StartHour", "08", "drp_StartMinuts", "00", "drp_EndHour", "13", "drp_EndMinuts", "00")
            Assert.Equal(type.Value, Rows(report, "LogRecords", "EmployeeCode", "Direction", "DeviceName"))
        Next
    End Sub

    <Fact>
    Public Sub LogRecordsListCountAndFilterThePunches()
        Dim browser = SignIn("admin", "admin")
        For Each type In {"Device Wise", "Employee Wise", "Date Wise"}
            Dim report = Generate(browser, Logs, "SR0", "1-4-2024", "1-4-2024", "drp_ReportType", type)
            Assert.Equal({"Log Records (" & type & ")"}, Rows(report, "ReportDetails", "ReportName"))
            ' SR03's three punches are all at the gate. Every punch was posted with direction 0,
            ' so all of them show as "in".
            Assert.Equal({"SR03 SRG in", "SR03 SRG in", "SR03 SRG in"}, Rows(report, "LogRecords", "EmployeeCode", "DeviceName", "Direction").Where(Function(r) r.StartsWith("SR03")).ToArray())
            ' The 11 rows are SR01's 2, SR03's 3, SR04's 2 and SR05's 4 punches.
            Assert.Equal(11, Rows(report, "LogRecords", "EmployeeCode").Length)
        Next
        Dim counts = Generate(browser, Logs & "?ReportName=Device Logs Count Report", "SR0", "1-4-2024", "1-4-2024", "drp_StartHour", "09", "drp_StartMinuts", "30", "drp_EndHour", "23", "drp_EndMinuts", "59")
        ' From 09:30 to 23:59 the gate has six punches: SR01 18:00, SR03 12:30 and 18:00, and SR05
        ' 13:00, 14:00 and 18:00. The temperature device has SR04's two.
        Assert.Equal({"SR Gate 6", "SR Temperature 2"}, Rows(counts, "LogRecords", "DeviceName", "Log1"))
        ' Log15 holds the temperature and Log16 holds the mask flag.
        Dim covid = Function(fromDegrees As String, mask As String) Rows(Generate(browser, Logs & "?ReportName=Covid19", "SR0", "1-4-2024", "1-4-2024", "ddl_TempFrom", fromDegrees, "ddl_TempTo", "42", "ddl_Mask", mask), "LogRecords", "EmployeeCode", "Log15", "Log16")
        ' Only the unmasked 38.2 reading falls in the 37.5-42 range, and mask ALL lets it through.
        ' In the next check, mask ON keeps only the masked 36.6 reading.
        Assert.Equal({"SR04 38.20 False"}, covid("37.5", "ALL"))
        Assert.Equal({"SR04 36.60 True"}, covid("34", "ON"))
    End Sub

    <Fact>
    Public Sub ReportViewerNeedsTheSignInToken()
        ' A new session has no sign-in.
        Dim browser As New WebSession()
        browser.Get("Reports/ReportViewer.aspx")
        Assert.Contains("/LogOut.aspx", browser.Url)
    End Sub
End Class
