' Builds one report row per employee in the "EmployeeAttendance" table of dsTarget from the
' attendance rows in the first table of dsSource. Both methods filter the source by employee, then
' by each date from Fromdate through Fromdate plus Days, and write each day's values into columns
' named after the day number. These columns are created on first use, so the table's column set is
' shared by every call and grows as employees are processed. The four-punch variant reads punch
' times from PunchRecords, while the basic variant reads InTime and OutTime. Each method ends by
' writing a totals string to LogRecords.
Imports ClosedXML
Imports ClosedXML.Excel
Imports System.ComponentModel.TypeDescriptor
Imports System.Data.SqlClient
Imports System.Web.UI
Imports obout_ASPTreeView_2_NET
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Utilities

Partial Public Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Fills one row with, per day, the status code, up to four punch times (d1, d2, d8, d9),
    ''' duration (d3), late by (d4), early by (d5), overtime (d6) and shift (d7). dsTarget must
    ''' already hold "EmployeeAttendance" with the identity columns and LogRecords.
    ''' </summary>
    Private Sub CalculateDetailedWorkingDurationFourPunch(ByVal objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow
        dr = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("CompanyLogo") = objEmployee.CompanyLogo
        ' i is the zero-based day offset from Fromdate and d is the date it stands for; column
        ' names use i + 1, so Fromdate fills column "1".
        Dim i As Integer = 0
        Dim d As Date = Fromdate
        Dim TotalPresent As Double = 0
        Dim TotalAbsent As Double = 0
        Dim TotalWeeklyOff As Double = 0
        Dim TotalHoliday As Double = 0
        Dim TotalLeaveAvailed As Double = 0
        Dim TotalLeaveApplied As Double = 0
        Dim TotalOT As Double = 0
        ' TotDur and TotalOT accumulate minutes and are formatted only after the loop.
        Dim TotDur As Double = 0
        Dim TotalLateCount As Integer = 0
        Dim TotalEgbCount As Integer = 0
        Dim objDt As New DateFormat
        Dim TotalWrkHrs As Double = 0
        Dim TotalDurationWithOT As Double = 0

        ' Filters by employee once; each day then filters a fresh table copied from this view.
        Dim dv As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        ' These sum minutes, while TotalLateCount and TotalEgbCount count days.
        Dim TotalLateBy As Integer
        Dim TotalEarlyBy As Integer
        ' Days is inclusive: with Days = 30 the loop runs 31 times and covers Fromdate through
        ' Fromdate + 30.
        While i <= Days
            Dim dv1 As DataView = New DataView(dv.ToTable, "AttendanceDate=#" & d.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            Dim Punches As String = ""
            ' Each column is added only when missing, so the first call creates it and later
            ' employees reuse it; the columns cover the longest date range any call has used.
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d1") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d1")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d2") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d2")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d3") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d3")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d4") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d4")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d5") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d5")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d6") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d6")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d7") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d7")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d7") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d7")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d8") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d8")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d9") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d9")
            End If
            ' A day is reported only when exactly one source row matches; with zero or several
            ' rows its cells stay empty and nothing goes into the totals.
            If dv1.Count = 1 Then
                TotalLateBy += CInt(dv1(0)("LateBy"))
                TotalEarlyBy += CInt(dv1(0)("EarlyBy"))
                dr(CStr(i + 1)) = CStr(dv1(0)("StatusCode"))
                TotalPresent += CDbl(dv1(0)("Present"))
                TotalAbsent += CDbl(dv1(0)("Absent"))
                TotalWeeklyOff += CInt(dv1(0)("WeeklyOff"))
                TotalLeaveAvailed += CDbl(dv1(0)("LeaveDuration"))
                TotalHoliday += CInt(dv1(0)("Holiday"))
                ' The punch cells start as empty strings, so a day with fewer punches shows
                ' blanks.
                dr((i + 1) & "d1") = ""
                dr((i + 1) & "d2") = ""
                dr((i + 1) & "d8") = ""
                dr((i + 1) & "d9") = ""
                ' PunchRecords is a comma-separated list; each entry is split on ':' and only its
                ' first two parts, hours and minutes, form the displayed time.
                Dim tempData As String = CStr(dv1(0)("PunchRecords"))
                tempData = tempData.Trim
                If tempData <> "" Then
                    Punches = tempData
                    'Removing secondary comma from a punch record(Ex: 2 PRs are consider as secondary as 00:00:00 is present in SQL server)
                    Punches = Punches.TrimEnd(","c)
                    Dim pr() As String = Punches.Split(","c)
                    ' The number of punches picks the layout: one fills d1; two fill d1 and d2;
                    ' three fill d1, d2 and d8. Four or more put the first two in d1 and d2 and
                    ' the last two in d8 and d9. For example, punches A, B, C, D and E show as A,
                    ' B, D and E.
                    If pr.Length = 1 Then
                        Dim tests() As String = pr(0).ToString.Split(":"c)
                        Dim Punch As String = tests(0).ToString & ":" & tests(1).ToString
                        If CStr(CDate(Punch)) <> "00:00" Then
                            dr((i + 1) & "d1") = CDate(Punch).ToString("HH:mm")
                        End If
                    ElseIf pr.Length = 2 Then
                        Dim tests() As String = pr(0).ToString.Split(":"c)
                        Dim Punch As String = tests(0).ToString & ":" & tests(1).ToString
                        If CStr(CDate(Punch)) <> "00:00" Then
                            dr((i + 1) & "d1") = CDate(Punch).ToString("HH:mm")
                        End If
                        Erase tests
                        tests = pr(1).ToString.Split(":"c)
                        Dim Punch1 As String = tests(0).ToString & ":" & tests(1).ToString
                        ' When the second entry's third part contains "SE" and the row is flagged
                        ' MissedOutPunch, d2 stays blank; otherwise the second punch is shown.
                        If tests(2).ToString.Contains("SE") And CBool(dv1(0)("MissedOutPunch")) Then
                        ElseIf CStr(CDate(Punch1)) <> "00:00" Then
                            dr((i + 1) & "d2") = CDate(Punch1).ToString("HH:mm")
                        End If
                    ElseIf pr.Length = 3 Then
                        Dim tests() As String = pr(0).ToString.Split(":"c)
                        Dim Punch As String = tests(0).ToString & ":" & tests(1).ToString
                        If CStr(CDate(Punch)) <> "00:00" Then
                            dr((i + 1) & "d1") = CDate(Punch).ToString("HH:mm")
                        End If
                        Erase tests
                        tests = pr(1).ToString.Split(":"c)
                        Dim Punch1 As String = tests(0).ToString & ":" & tests(1).ToString
                        If CStr(CDate(Punch1)) <> "00:00" Then
                            dr((i + 1) & "d2") = CDate(Punch1).ToString("HH:mm")
                        End If
                        Erase tests
                        tests = pr(2).ToString.Split(":"c)
                        Dim Punch2 As String = tests(0).ToString & ":" & tests(1).ToString
                        If CStr(CDate(Punch2)) <> "00:00" Then
                            dr((i + 1) & "d8") = CDate(Punch2).ToString("HH:mm")
                        End If
                    ElseIf pr.Length > 3 Then
                        Dim test() As String = pr(0).ToString.Split(":"c)
                        Dim Punch As String = test(0).ToString & ":" & test(1).ToString
                        If CStr(CDate(Punch)) <> "00:00" Then
                            dr((i + 1) & "d1") = CDate(Punch).ToString("HH:mm")
                        End If
                        Erase test
                        test = pr(1).ToString.Split(":"c)
                        Dim Punch1 As String = test(0).ToString & ":" & test(1).ToString
                        If CStr(CDate(Punch1)) <> "00:00" Then
                            dr((i + 1) & "d2") = CDate(Punch1).ToString("HH:mm")
                        End If
                        Erase test
                        test = pr(pr.Length - 2).ToString.Split(":"c)
                        Dim Punch2 As String = test(0).ToString & ":" & test(1).ToString
                        If CStr(CDate(Punch2)) <> "00:00" Then

                            dr((i + 1) & "d8") = CDate(Punch2).ToString("HH:mm")
                        End If

                        Erase test
                        test = pr(pr.Length - 1).ToString.Split(":"c)
                        Dim Punch3 As String = test(0).ToString & ":" & test(1).ToString
                        If CStr(CDate(Punch3)) <> "00:00" Then
                            dr((i + 1) & "d9") = CDate(Punch3).ToString("HH:mm")
                        End If

                    End If
                End If
                ' Duration is in minutes and is shown through ConvertMinuteToProperFormat; the
                ' else branch writes "00:00", so d3 is never blank on a reported day.
                If objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("Duration"))) <> "00:00" Then
                    dr((i + 1) & "d3") = objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("Duration")))
                Else
                    dr((i + 1) & "d3") = "00:00"
                End If
                ' Overtime is written to d6 and added to the total only when it is nonzero.
                Dim OverTime As Integer = CInt(dv1(0)("OverTime"))
                If OverTime <> 0 Then
                    Dim OT As String = objDt.ConvertMinuteToProperFormat(OverTime)
                    dr((i + 1) & "d6") = OT
                    TotalOT += OverTime
                End If
                ' d4 and the late-day count depend on the formatted value rather than the raw
                ' minutes, so a day counts as late only when its LateBy formats to something other
                ' than "00:00"; early going uses the same rule.
                If objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("LateBy"))) <> "00:00" Then
                    dr((i + 1) & "d4") = objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("LateBy")))
                    TotalLateCount += 1
                End If
                If objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("EarlyBy"))) <> "00:00" Then
                    dr((i + 1) & "d5") = objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("EarlyBy")))
                    TotalEgbCount += 1
                End If
                ' d7 receives the shift short name only when that name is not empty.
                If CStr(dv1(0)("ShiftSName")) <> "" Then
                    dr((i + 1) & "d7") = CStr(dv1(0)("ShiftSName"))
                End If
                TotDur += CInt(dv1(0)("Duration"))
            End If
            d = DateAdd(DateInterval.Day, 1, d)
            i += 1
        End While
        ' Combines overtime and worked minutes; for example, 9,600 worked minutes plus 300
        ' overtime gives 9,900.
        TotalDurationWithOT = TotalOT + TotDur
        Dim strTotalOT As String = objDt.ConvertMinuteToProperFormat(CInt(TotalOT))
        Dim strTotDur As String = objDt.ConvertMinuteToProperFormat(CInt(TotDur))
        ' Despite their names, these two strings format minute sums, not day counts.
        Dim strTotLateCount As String = objDt.ConvertMinuteToProperFormat(TotalLateBy)
        Dim strTotEgbCount As String = objDt.ConvertMinuteToProperFormat(TotalEarlyBy)
        Dim strTotWithOTDur As String = objDt.ConvertMinuteToProperFormat(CInt(TotalDurationWithOT))
        Dim aWrkHrs As String = "00:00"
        ' The average is taken per present day: 9,900 minutes over 22 present days gives 450
        ' minutes before formatting. CInt rounds, so 9,900 over 23 days gives 430. With no
        ' duration or no present days the value stays "00:00", which also avoids dividing by zero.
        If TotalDurationWithOT > 0 Then
            If TotalPresent > 0 Then
                TotalWrkHrs = TotalDurationWithOT / TotalPresent
                aWrkHrs = objDt.ConvertMinuteToProperFormat(CInt(TotalWrkHrs))
            Else
                aWrkHrs = "00:00"
            End If
        End If
        ' LogRecords carries all the totals in one string; Present, Absent, WeeklyOff, Holidays
        ' and Leaves are concatenated as raw numbers.
        dr("LogRecords") = " Total Work Duration: " & strTotDur & " Hrs. Total OT: " & strTotalOT & " Hrs. Present: " & TotalPresent & " Absent: " & TotalAbsent & " WeeklyOff: " & TotalWeeklyOff & " Holidays: " & TotalHoliday & " Leaves Taken: " & TotalLeaveAvailed & " Late By Hrs: " & strTotLateCount & " Late By Days: " & TotalLateCount & " Early By Hrs: " & strTotEgbCount & " Early going By Days: " & TotalEgbCount & " Total Duration(+OT): " & strTotWithOTDur & " Average Working Hrs: " & aWrkHrs
        ' dv is filtered only by employee, so an employee whose rows all fall outside the range
        ' still gets a row, with empty day cells.
        If dv.Count > 0 Then
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub
    ''' <summary>
    ''' A basic variant that writes the status, InTime (d1), OutTime (d2) and d3 as duration plus
    ''' overtime for each day. Its totals include late minutes and counts of late and early days,
    ''' but no early minutes or average.
    ''' </summary>
    Private Sub CalculateBasicWorkingDuration(ByVal objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow
        dr = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim d As Date = Fromdate
        Dim TotalPresent As Double = 0
        Dim TotalAbsent As Double = 0
        Dim TotalWeeklyOff As Double = 0
        Dim TotalHoliday As Double = 0
        Dim TotalLeaveAvailed As Double = 0
        Dim TotalLeaveApplied As Double = 0
        Dim TotalOT As Double = 0
        Dim TotDur As Double = 0
        Dim TotalLateCount As Integer = 0
        Dim TotalEgbCount As Integer = 0
        Dim objDt As New DateFormat
        Dim dv As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        ' Lat sums LateBy minutes; here the late-day and early-day counts test the raw minutes for
        ' being positive.
        Dim Lat As Integer
        While i <= Days
            Dim dv1 As DataView = New DataView(dv.ToTable, "AttendanceDate=#" & d.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d1") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d1")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d2") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d2")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns((i + 1) & "d3") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add((i + 1) & "d3")
            End If
            If dv1.Count = 1 Then
                Lat = Lat + CInt(dv1(0)("LateBy"))
                If CInt(dv1(0)("LateBy")) > 0 Then TotalLateCount += 1
                If CInt(dv1(0)("EarlyBy")) > 0 Then TotalEgbCount += 1
                dr(CStr(i + 1)) = CStr(dv1(0)("StatusCode"))
                TotalPresent += CDbl(dv1(0)("Present"))
                TotalAbsent += CDbl(dv1(0)("Absent"))
                TotalWeeklyOff += CInt(dv1(0)("WeeklyOff"))
                TotalLeaveAvailed += CDbl(dv1(0)("LeaveDuration"))
                TotalHoliday += CInt(dv1(0)("Holiday"))
                ' A time whose clock reads 00:00 counts as missing, so the cell stays unset.
                Dim objIT As DateTime = CDate(dv1(0)("InTime"))
                If objIT.ToString("HH:mm") <> "00:00" Then
                    dr((i + 1) & "d1") = CDate(dv1(0)("InTime")).ToString("HH:mm")
                End If
                Dim objOT As DateTime = CDate(dv1(0)("OutTime"))
                If objOT.ToString("HH:mm") <> "00:00" Then
                    ' A missed out punch leaves d2 empty even when OutTime holds a time.
                    If CBool(dv1(0)("MissedOutPunch")) Then
                        dr((i + 1) & "d2") = ""
                    Else
                        dr((i + 1) & "d2") = CDate(dv1(0)("OutTime")).ToString("HH:mm")
                    End If
                End If
                ' d3 first holds the raw Duration in minutes, or "" when that formats to "00:00",
                ' so overtime can be added in minutes before formatting.
                If objDt.ConvertMinuteToProperFormat(CInt(dv1(0)("Duration"))) <> "00:00" Then
                    dr((i + 1) & "d3") = CInt(dv1(0)("Duration"))
                Else
                    dr((i + 1) & "d3") = ""
                End If
                ' Adds overtime to the cell; for example, Duration 480 and OverTime 60 give 540,
                ' and with Duration 0 the empty cell simply becomes 60.
                Dim OverTime As Integer = CInt(dv1(0)("OverTime"))
                If OverTime <> 0 Then
                    TotalOT += OverTime
                    If dr((i + 1) & "d3") = "" Then
                        dr((i + 1) & "d3") = OverTime
                    Else
                        dr((i + 1) & "d3") = CInt(dr((i + 1) & "d3")) + OverTime
                    End If
                End If
                ' Converts the combined minutes to display form; a day with neither duration nor
                ' overtime shows "00:00".
                If dr((i + 1) & "d3") <> "" Then
                    dr((i + 1) & "d3") = objDt.ConvertMinuteToProperFormat(CInt(dr((i + 1) & "d3")))
                Else
                    dr((i + 1) & "d3") = "00:00"
                End If
                ' TotDur excludes overtime even though d3 includes it, because overtime is
                ' totalled separately.
                TotDur += CInt(dv1(0)("Duration"))

            End If
            d = DateAdd(DateInterval.Day, 1, d)
            i += 1
        End While
        Dim strTotalOT As String = objDt.ConvertMinuteToProperFormat(CInt(TotalOT))
        Dim strTotDur As String = objDt.ConvertMinuteToProperFormat(CInt(TotDur))
        Dim strTotLateCount As String = objDt.ConvertMinuteToProperFormat(Lat)
        dr("LogRecords") = " Total Duration: " & strTotDur & " Hrs. Total OT: " & strTotalOT & " Hrs. Present: " & TotalPresent & " Absent: " & TotalAbsent & " WeeklyOff: " & TotalWeeklyOff & " Holidays: " & TotalHoliday & " Leaves Taken: " & TotalLeaveAvailed & " Late By Hrs: " & strTotLateCount & " Late By Days: " & TotalLateCount & " Early going By Days: " & TotalEgbCount
        ' As in the four-punch variant, the row is added whenever the employee has any source
        ' rows, whatever their dates.
        If dv.Count > 0 Then
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub
End Class
