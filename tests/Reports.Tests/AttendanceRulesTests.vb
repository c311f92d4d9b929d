Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' An employee on a 09:00-18:00 shift (5 minutes grace either way, Sunday off) whose March 2024
''' punches are posted as a device posts them, with a holiday on the 8th and a day of casual
''' leave on the 7th; the library calculates the month once.
''' </summary>
Public Class AttendanceMonth
    ''' <summary>
    ''' March 2024's report rows, keyed by day of the month, filled once in the constructor and only
    ''' read by the tests. A second row for the same date would replace the first.
    ''' </summary>
    Public ReadOnly Days As New Dictionary(Of Integer, DataRow)

    Public Sub New()
        ' As a class fixture, xUnit builds this once for AttendanceRulesTests, so the month is
        ' posted and calculated once for all its tests.
        WebSession.UseSiteDatabase()
        ' A previous run's rows are deleted child tables first, then the employee, shift and
        ' holiday, so the inserts below start clean.
        For Each table In {"AttendanceLogs", "LeaveEntries"}
            WebSession.Sql("DELETE t FROM " & table & " t JOIN Employees e ON e.EmployeeId=t.EmployeeId WHERE e.EmployeeCode='RULES1'")
        Next
        WebSession.Sql("DELETE FROM Employees WHERE EmployeeCode='RULES1'")
        WebSession.Sql("DELETE FROM Shifts WHERE ShiftSName='RT'")
        WebSession.Sql("DELETE FROM Holidays WHERE HolidayName='Rules Day'")
        ' Holds the numbers the tests check: a 09:20 punch is 20 minutes late, less the 5 minutes
        ' of grace, giving 15 LateBy.
        WebSession.Sql("INSERT INTO Shifts (ShiftFName, ShiftSName, BeginTime, EndTime, LateGrace, EarlyGrace) VALUES ('Rules Shift', 'RT', '09:00', '18:00', 5, 5)")
        ' WeeklyOff1 is Sunday; in March 2024 that covers the 10th, which the weekly-off test
        ' reads.
        WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, ShiftId, WeeklyOff1) SELECT 'RULES1', 'Rules One', '9101', ShiftId, 'Sunday' FROM Shifts WHERE ShiftSName='RT'")
        Dim employeeId = CInt(WebSession.Sql("SELECT EmployeeId FROM Employees WHERE EmployeeCode='RULES1'"))
        WebSession.Sql("INSERT INTO Holidays (HolidayDate, HolidayName) VALUES ('2024-03-08', 'Rules Day')")
        ' Inserted only if missing, because other fixtures add the same CL type.
        WebSession.Sql("INSERT INTO LeaveTypes (LeaveTypeFName, LeaveTypeSName) SELECT 'Casual Leave', 'CL' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM LeaveTypes WHERE LeaveTypeSName='CL')")
        WebSession.Sql("INSERT INTO LeaveEntries (EmployeeId, LeaveTypeId, FromDate, ToDate) SELECT @Id, LeaveTypeId, '2024-03-07', '2024-03-07' FROM LeaveTypes WHERE LeaveTypeSName='CL'", "@Id", employeeId)
        ' Two punches on the 4th, 5th and 11th, one on the 6th, none on the 12th. Each becomes a
        ' line of the device code 9101, tab, the time, then the fields "0", "1" and "0".
        Dim punches = String.Join(vbLf, {"2024-03-04 09:20:00", "2024-03-04 18:00:00", "2024-03-05 09:00:00", "2024-03-05 17:30:00", "2024-03-06 09:00:00",
            "2024-03-11 09:00:00", "2024-03-11 19:30:00"}.Select(Function(t) "9101" & vbTab & t & vbTab & "0" & vbTab & "1" & vbTab & "0"))
        Dim objError As New ErrorObj
        DeviceManagement.AddDeviceLogsForWebMonthwise(1, punches, False, objError, Nothing, "")
        ' An empty Message means the posting reported no error.
        Assert.Equal("", objError.Message)
        ' "" is the result the test takes as a successful calculation of the whole month.
        Assert.Equal("", CalculateAttendenceManagement.CalculateEmployeeAttendance(employeeId, #2024-03-01#, #2024-03-31#, Nothing, "EmployeeId>0", True, False))
        Dim data As New DataSet
        ReportManagement.LoadReportData("EmployeeCode='RULES1' and AttendanceDate >= #2024-03-01# and AttendanceDate <= #2024-03-31#", objError, data)
        Assert.Equal("", objError.Message)
        For Each row As DataRow In data.Tables(0).Rows
            Days(CDate(row("AttendanceDate")).Day) = row
        Next
    End Sub
End Class

Public Class AttendanceRulesTests
    Implements IClassFixture(Of AttendanceMonth)
    ''' <summary>
    ''' The one shared fixture, which xUnit injects into each test's instance.
    ''' </summary>
    Private ReadOnly month As AttendanceMonth

    Public Sub New(month As AttendanceMonth)
        Me.month = month
    End Sub

    <Fact>
    Public Sub LatePunchCountsTheMinutesPastTheGrace()
        Dim day = month.Days(4)
        ' 09:20 against a 09:00 start with 5 minutes of grace: 20 − 5 = 15 minutes late. InTime
        ' keeps the actual punch.
        Assert.Equal(("P", 15, 0), (CStr(day("StatusCode")), CInt(day("LateBy")), CInt(day("EarlyBy"))))
        Assert.Equal(#2024-03-04 09:20:00#, CDate(day("InTime")))
    End Sub

    <Fact>
    Public Sub EarlyExitCountsTheMinutesBeforeTheEndLessTheGrace()
        ' Leaving at 17:30 is 30 minutes before 18:00, less 5 of grace, giving 25 EarlyBy. 09:00
        ' to 17:30 gives a Duration of 510 minutes.
        Assert.Equal((0, 25, 510), (CInt(month.Days(5)("LateBy")), CInt(month.Days(5)("EarlyBy")), CInt(month.Days(5)("Duration"))))
    End Sub

    <Fact>
    Public Sub OnePunchIsAMissedOutPunch()
        Dim day = month.Days(6)
        ' A single 09:00 punch still counts as one present day, but with no out punch its Duration
        ' is 0.
        Assert.Equal((-1, 1.0, "P", 0), (CInt(day("MissedOutPunch")), CDbl(day("Present")), CStr(day("StatusCode")), CInt(day("Duration"))))
    End Sub

    <Fact>
    Public Sub SundayIsTheWeeklyOff()
        ' 10 March 2024 is a Sunday with no punches, so it counts as a weekly off rather than an
        ' absence.
        Assert.Equal((1, "WO", 0.0), (CInt(month.Days(10)("WeeklyOff")), CStr(month.Days(10)("StatusCode")), CDbl(month.Days(10)("Absent"))))
    End Sub

    <Fact>
    Public Sub HolidayIsNoAbsence()
        ' The holiday's name is expected to surface in the day's Remarks.
        Assert.Equal((1, "H", 0.0, "Rules Day"), (CInt(month.Days(8)("Holiday")), CStr(month.Days(8)("StatusCode")), CDbl(month.Days(8)("Absent")), CStr(month.Days(8)("Remarks"))))
    End Sub

    <Fact>
    Public Sub LeaveDayIsOnLeave()
        Dim day = month.Days(7)
        ' The 7th has no punches but a CL entry: one full day of leave and no absence.
        Assert.Equal((-1, "CL", 1.0, 0.0), (CInt(day("IsOnLeave")), CStr(day("StatusCode")), CDbl(day("LeaveDuration")), CDbl(day("Absent"))))
    End Sub

    <Fact>
    Public Sub WorkPastTheShiftIsOvertime()
        ' 09:00 to 19:30 is 630 minutes, split into 540 of shift Duration and 90 of OverTime
        ' (18:00 to 19:30). The 12th, a Tuesday with no punches, is absent.
        Assert.Equal((540, 90), (CInt(month.Days(11)("Duration")), CInt(month.Days(11)("OverTime"))))
        Assert.Equal(("A", 1.0), (CStr(month.Days(12)("StatusCode")), CDbl(month.Days(12)("Absent"))))
    End Sub
End Class
