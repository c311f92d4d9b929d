Imports System.Globalization

Namespace Manage
    ''' <summary>
    ''' Makes one AttendanceLogs row an employee a day from the punches in DeviceLogs_M_YYYY (UserId
    ''' is the employee's code in the device), their shift, weekly offs, the holidays, approved
    ''' leave and outdoor-duty entries. The rules:
    ''' - A day's punches are those from four hours before the shift begins to twenty hours after
    '''   (the calendar day when the employee has no shift); one closer than MinDiffBetweenTwoPunch
    '''   minutes to the one before counts once. The first is InTime, the last (of two or more)
    '''   OutTime; a single punch is a missed out punch.
    ''' - Worked minutes are OutTime - InTime less the shift's breaks (Break1Duration + Break2Duration)
    '''   when the stay covers the first break's window or the shift sets none. Duration is the worked
    '''   minutes up to the shift's span less the same breaks, OverTime the rest. ShiftDuration is the
    '''   minutes the day expects: that length on a working day (absent too), the part left by a
    '''   part-day leave, none on days off, leave and duty.
    ''' - LateBy is the minutes of InTime past the shift's begin less LateGrace, EarlyBy the minutes of
    '''   OutTime before its end less EarlyGrace (a 09:20 arrival on a 09:00 shift with 5 minutes
    '''   grace is 15 minutes late); both only on a working day with neither leave nor duty.
    ''' - The day is, first that applies: a holiday of the employee's company (H, HP when punched),
    '''   a weekly off (WO, WOP), leave (its short name; a part-day leave adds /P or /A for the rest
    '''   of the day), outdoor duty (present), present (P) when punched, else absent (A).
    ''' - P1Status and P2Status tell whether the first and second halves of the shift were worked,
    '''   P3Status is "OT" with overtime; on days off they repeat the day's code.
    ''' </summary>
    Partial Public Class CalculateAttendenceManagement
        Private Shared ReadOnly NoTime As New Date(1900, 1, 1)

        Private Class Punch
            Public Time As Date
            Public Direction As String
            Public Device As String
        End Class

        ''' <summary>
        ''' (Re)calculates the employee's days from FromDate to ToDate (not past today). Without
        ''' IsRecalculate, days already calculated are kept, but for today. Cache holds the shifts,
        ''' holidays and settings across calls (Nothing at first). The employee is chosen by id:
        ''' FilterExpression (the filter that chose them) and Flag (False from every caller) change
        ''' nothing. Answers the error's text, or "".
        ''' </summary>
        Public Shared Function CalculateEmployeeAttendance(EmployeeId As Integer, FromDate As Date, ToDate As Date, ByRef Cache As DataSet, FilterExpression As String, IsRecalculate As Boolean, Flag As Boolean) As String
            Try
                If Cache Is Nothing Then
                    Cache = New DataSet()
                    For Each source As String() In {({"Shifts", "SELECT * FROM Shifts"}), ({"Holidays", "SELECT HolidayDate, HolidayName, CompanyId FROM Holidays"}),
                                                    ({"Settings", "SELECT MinDiffBetweenTwoPunch FROM MasterSettings"})}
                        Dim table As DataTable = DatabaseConnection.GetTable(source(1))
                        table.TableName = source(0)
                        Cache.Tables.Add(table)
                    Next
                End If
                Dim employees As DataTable = DatabaseConnection.GetTable("SELECT * FROM Employees WHERE EmployeeId=@Id", "@Id", EmployeeId)
                If employees.Rows.Count = 0 Then Return ""
                Dim employee As DataRow = employees.Rows(0)
                Dim first As Date = FromDate.Date, last As Date = If(ToDate.Date > Today, Today, ToDate.Date)
                If last < first Then Return ""
                Dim shifts As DataRow() = Cache.Tables("Shifts").Select("ShiftId=" & CInt(employee("ShiftId")))
                Dim shift As DataRow = If(shifts.Length = 0, Nothing, shifts(0))
                Dim settings As DataTable = Cache.Tables("Settings")
                Dim minGap As Integer = If(settings.Rows.Count = 0, 0, CInt(settings.Rows(0)(0)))
                Dim done As New HashSet(Of Date)
                If Not IsRecalculate Then
                    For Each row As DataRow In DatabaseConnection.GetTable("SELECT AttendanceDate FROM AttendanceLogs WHERE EmployeeId=@Id AND AttendanceDate BETWEEN @From AND @To", "@Id", EmployeeId, "@From", first, "@To", last).Rows
                        done.Add(CDate(row(0)).Date)
                    Next
                End If
                Dim punches As List(Of Punch) = EmployeePunches(CStr(employee("EmployeeCodeInDevice")), first.AddDays(-1), last.AddDays(2))
                Dim leaves As DataTable = DatabaseConnection.GetTable("SELECT l.*, t.LeaveTypeFName, t.LeaveTypeSName FROM LeaveEntries l JOIN LeaveTypes t ON t.LeaveTypeId=l.LeaveTypeId " &
                    "WHERE l.EmployeeId=@Id AND l.IsApproved<>0 AND l.FromDate<=@To AND l.ToDate>=@From ORDER BY l.FromDate", "@Id", EmployeeId, "@From", first, "@To", last)
                Dim duties As DataTable = DatabaseConnection.GetTable("SELECT * FROM SpecialOffEntries WHERE EmployeeId=@Id AND IsApproved<>0 AND FromDate<=@To AND ToDate>=@From ORDER BY FromDate",
                    "@Id", EmployeeId, "@From", first, "@To", last)
                Dim day As Date = first
                While day <= last
                    Dim joined As Boolean = IsDBNull(employee("DOJ")) OrElse CDate(employee("DOJ")) <= day
                    Dim left As Boolean = Not IsDBNull(employee("DOR")) AndAlso CDate(employee("DOR")) < day
                    If joined AndAlso Not left AndAlso (Not done.Contains(day) OrElse day = Today) Then
                        Save(CalculateDay(day, employee, shift, punches, leaves, duties, Cache.Tables("Holidays"), minGap))
                    End If
                    day = day.AddDays(1)
                End While
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Deletes the calculated days from FromDate to ToDate of the employees of the companies listed that match the filter.</summary>
        Public Shared Sub DeleteAttendanceLogByFilter(CompanyIdList As String, FilterExpression As String, FromDate As Date, ToDate As Date, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("DELETE FROM AttendanceLogs WHERE AttendanceDate BETWEEN @From AND @To AND EmployeeId IN (SELECT EmployeeId FROM (" & EmployeeManagement.EmployeeSelect & ") v " &
                    "WHERE FIND_IN_SET(CompanyId, @Companies) AND (" & DatabaseConnection.AccessFilter(FilterExpression) & "))",
                    "@From", FromDate.Date, "@To", ToDate.Date, "@Companies", If(CompanyIdList, "").Replace(" ", ""))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The punches of this code in the device in the time range, oldest first, from each month's table.</summary>
        Private Shared Function EmployeePunches(DeviceCode As String, FromTime As Date, ToTime As Date) As List(Of Punch)
            Dim punches As New List(Of Punch)
            For Each table As String In DeviceManagement.DeviceLogsTables(FromTime, ToTime)
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT l.LogDate, l.Direction, l.DeviceId, IFNULL(d.DeviceSName,'') DeviceSName, IFNULL(d.DeviceDirection,'') DeviceDirection " &
                        "FROM " & table & " l LEFT JOIN Devices d ON d.DeviceId=l.DeviceId WHERE l.UserId=@Code AND l.LogDate>=@From AND l.LogDate<@To ORDER BY l.LogDate",
                        "@Code", DeviceCode, "@From", FromTime, "@To", ToTime).Rows
                    ' A device that alternates in and out itself does not know the direction.
                    punches.Add(New Punch With {.Time = CDate(row("LogDate")), .Device = If(CStr(row("DeviceSName")) = "", CStr(row("DeviceId")), CStr(row("DeviceSName"))),
                        .Direction = If(CStr(row("DeviceDirection")).ToLower() = "altinout", "", CStr(row("Direction")).ToLower())})
                Next
            Next
            Return punches
        End Function

        Private Shared Function Clock(value As Object) As TimeSpan
            Dim text As String = If(IsDBNull(value), "", CStr(value))
            Return If(text = "", TimeSpan.Zero, TimeSpan.Parse(text, CultureInfo.InvariantCulture))
        End Function

        Private Shared Function Minutes(span As TimeSpan) As Integer
            Return CInt(Math.Floor(span.TotalMinutes))
        End Function

        ''' <summary>The day's AttendanceLogs row, column by column.</summary>
        Private Shared Function CalculateDay(day As Date, employee As DataRow, shift As DataRow, punches As List(Of Punch), leaves As DataTable, duties As DataTable, holidays As DataTable, minGap As Integer) As Dictionary(Of String, Object)
            Dim row As New Dictionary(Of String, Object) From {{"EmployeeId", employee("EmployeeId")}, {"AttendanceDate", day}, {"ShiftId", If(shift Is Nothing, 0, shift("ShiftId"))}}
            Dim shiftStart As Date = day, shiftEnd As Date = day.AddDays(1), breaks As Integer = 0, shiftDuration As Integer = 0
            Dim breakStart As Date = Date.MinValue, breakEnd As Date = Date.MinValue
            If shift IsNot Nothing Then
                Dim partDay As Boolean = CInt(shift("IsPartialDayApplicable")) <> 0 AndAlso CInt(shift("PartialDay")) = CInt(day.DayOfWeek)
                shiftStart = day + Clock(shift(If(partDay, "PartialDayBeginTime", "BeginTime")))
                shiftEnd = day + Clock(shift(If(partDay, "PartialDayEndTime", "EndTime")))
                If shiftEnd <= shiftStart Then shiftEnd = shiftEnd.AddDays(1)
                breaks = CInt(shift("Break1Duration")) + CInt(shift("Break2Duration"))
                shiftDuration = Math.Max(0, Minutes(shiftEnd - shiftStart) - breaks)
                If CStr(shift("Break1BeginTime")) <> "" AndAlso CStr(shift("Break1EndTime")) <> "" Then
                    breakStart = day + Clock(shift("Break1BeginTime"))
                    If breakStart < shiftStart Then breakStart = breakStart.AddDays(1)
                    breakEnd = breakStart + (Clock(shift("Break1EndTime")) - Clock(shift("Break1BeginTime")))
                    If breakEnd < breakStart Then breakEnd = breakEnd.AddDays(1)
                End If
            End If
            Dim windowStart As Date = If(shift Is Nothing, day, shiftStart.AddHours(-4))
            Dim dayPunches As New List(Of Punch)
            For Each p As Punch In punches
                If p.Time >= windowStart AndAlso p.Time < windowStart.AddDays(1) AndAlso (dayPunches.Count = 0 OrElse (p.Time - dayPunches(dayPunches.Count - 1).Time).TotalMinutes >= minGap) Then dayPunches.Add(p)
            Next
            Dim punched As Boolean = dayPunches.Count > 0
            Dim inTime As Date = If(punched, dayPunches(0).Time, NoTime)
            Dim outTime As Date = If(dayPunches.Count > 1, dayPunches(dayPunches.Count - 1).Time, NoTime)
            row("InTime") = inTime
            row("InDeviceId") = If(punched, dayPunches(0).Device, "")
            row("OutTime") = outTime
            row("OutDeviceId") = If(dayPunches.Count > 1, dayPunches(dayPunches.Count - 1).Device, "")
            row("MissedOutPunch") = If(dayPunches.Count = 1, -1, 0)
            row("PunchRecords") = String.Concat(dayPunches.Select(Function(p) p.Time.ToString("HH:mm") & ":" & p.Direction & "(" & p.Device & "),"))
            Dim worked As Integer = 0
            If dayPunches.Count > 1 Then
                worked = Minutes(outTime - inTime)
                If breakStart = Date.MinValue OrElse (inTime <= breakStart AndAlso outTime >= breakEnd) Then worked = Math.Max(0, worked - breaks)
            End If
            Dim overTime As Integer = If(shift Is Nothing, 0, Math.Max(0, worked - shiftDuration))
            row("Duration") = worked - overTime
            row("OverTime") = overTime
            row("P3Status") = If(overTime > 0, "OT", "")

            Dim companyId As Integer = CInt(employee("CompanyId"))
            Dim holiday As DataRow = FirstRow(holidays, Function(h) CDate(h("HolidayDate")).Date = day AndAlso (CInt(h("CompanyId")) = 0 OrElse CInt(h("CompanyId")) = companyId))
            Dim weeklyOff As Boolean = day.DayOfWeek.ToString() = CStr(employee("WeeklyOff1")) OrElse day.DayOfWeek.ToString() = CStr(employee("WeeklyOff2"))
            Dim leave As DataRow = FirstRow(leaves, Function(l) CDate(l("FromDate")) <= day AndAlso CDate(l("ToDate")) >= day)
            Dim duty As DataRow = FirstRow(duties, Function(d) CDate(d("FromDate")) <= day AndAlso CDate(d("ToDate")) >= day)
            Dim present As Double = If(punched, 1, 0), absent As Double = 0, code As String, status As String, remarks As String = ""
            Dim working As Boolean = False, expected As Double = 0
            If holiday IsNot Nothing Then
                row("Holiday") = 1
                code = If(punched, "HP", "H")
                status = If(punched, "Holiday Present", "Holiday")
                remarks = CStr(holiday("HolidayName"))
            ElseIf weeklyOff Then
                row("WeeklyOff") = 1
                code = If(punched, "WOP", "WO")
                status = If(punched, "WeeklyOff Present", "WeeklyOff")
            ElseIf leave IsNot Nothing Then
                Dim part As Double = LeaveEntryManagement.LeavePart(CStr(leave("LeaveStatus")))
                row("IsOnLeave") = -1
                row("LeaveTypeId") = leave("LeaveTypeId")
                row("LeaveType") = leave("LeaveTypeSName")
                row("LeaveDuration") = part
                present = If(punched, 1 - part, 0)
                absent = If(punched, 0, 1 - part)
                expected = 1 - part
                code = CStr(leave("LeaveTypeSName")) & If(part < 1, If(punched, "/P", "/A"), "")
                status = CStr(leave("LeaveTypeFName"))
                remarks = CStr(leave("Remarks"))
            ElseIf duty IsNot Nothing Then
                row("IsonSpecialOff") = -1
                row("SpecialOffType") = duty("SpecialOffType")
                present = 1
                code = CStr(duty("SpecialOffType"))
                status = "On OutDoor Duty"
                remarks = CStr(duty("Remarks"))
            ElseIf punched Then
                working = True
                expected = 1
                code = "P"
                status = "Present"
            Else
                absent = 1
                expected = 1
                code = "A"
                status = "Absent"
            End If
            row("ShiftDuration") = CInt(shiftDuration * expected)
            row("Present") = present
            row("Absent") = absent
            row("StatusCode") = code
            row("Status") = status
            row("Remarks") = remarks
            Dim late As Integer = 0, early As Integer = 0
            If working AndAlso shift IsNot Nothing Then
                late = Math.Max(0, Minutes(inTime - shiftStart) - CInt(shift("LateGrace")))
                If outTime <> NoTime Then early = Math.Max(0, Minutes(shiftEnd - outTime) - CInt(shift("EarlyGrace")))
                Dim middle As Date = shiftStart.AddMinutes(Minutes(shiftEnd - shiftStart) / 2)
                row("P1Status") = If(inTime < middle, "P", "A")
                row("P2Status") = If(outTime > middle, "P", "A")
            Else
                row("P1Status") = code
                row("P2Status") = code
            End If
            row("LateBy") = late
            row("EarlyBy") = early
            Return row
        End Function

        Private Shared Function FirstRow(table As DataTable, test As Func(Of DataRow, Boolean)) As DataRow
            For Each row As DataRow In table.Rows
                If test(row) Then Return row
            Next
            Return Nothing
        End Function

        Private Shared Sub Save(row As Dictionary(Of String, Object))
            Dim parameters As New List(Of Object)
            For Each column As KeyValuePair(Of String, Object) In row
                parameters.Add("@" & column.Key)
                parameters.Add(column.Value)
            Next
            DatabaseConnection.Execute("REPLACE INTO AttendanceLogs (" & String.Join(", ", row.Keys) & ") VALUES (@" & String.Join(", @", row.Keys) & ")", parameters.ToArray())
        End Sub
    End Class
End Namespace
