' Builds one row of a monthly attendance grid for a single employee, walking each date from the
' start date and copying that day's attendance record into per-day columns (status, in and out
' times, duration, late, early, overtime, shift). The per-day columns are added to the shared
' target table only when absent, so repeated calls for different employees reuse one column set.
' Running totals are then turned into a summary text in LogRecords. The row is appended only when
' the employee has source records at all.
#Region "Imports"

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports eTimeTrackLiteLibrary
Imports ClosedXML.Excel

Imports Microsoft.Reporting.WebForms

#End Region

Partial Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page

#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Days is an inclusive offset from Fromdate: Days = 30 walks 31 dates. dsSource.Tables(0) must
    ''' carry EmployeeId, AttendanceDate and the per-day fields read below, and dsTarget must
    ''' already hold an EmployeeAttendance table with the identity columns.
    ''' </summary>
    Private Sub CalculateDetailedWorkingDuration(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)

        ' The row is only created here; it is attached to the table at the end, and only if the
        ' employee had records.
        Dim dr As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow()
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim CurrentDate As Date = Fromdate
        Dim PresentDays As Double = 0
        Dim AbsentDays As Double = 0
        Dim WeeklyOffDays As Double = 0
        Dim HolidayDays As Double = 0
        Dim LeaveDays As Double = 0
        Dim Total_OverTimeMinutes As Double = 0
        Dim Total_DurationMinutes As Double = 0
        Dim LateBy_TotalMinutes As Integer = 0
        Dim EarlyBy_TotalMinutes As Integer = 0
        Dim LateByDay As Integer = 0
        Dim EarlyByDay As Integer = 0
        Dim dateformatter As New eTimeTrackLiteLibrary.Utilities.DateFormat
        Dim TotalDuration As Double = 0
        Dim AvgDuration As Double = 0
        ' Narrows the source to this employee once, so each day's lookup below only scans that
        ' employee's rows.
        Dim dv As DataView = New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)

        ' i starts at 0 and maps to day column "1", so day column names run from 1 to Days + 1.
        While i <= Days

            Dim dv1 As DataView
            ' The # date literal matches rows whose AttendanceDate equals CurrentDate exactly, so
            ' a stored time part other than midnight would not match.
            dv1 = New DataView(dv.ToTable, "AttendanceDate=#" & CurrentDate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            ' Column scheme per day N: "N" status, "Nd1" in time, "Nd2" out time, "Nd3" duration,
            ' "Nd4" late, "Nd5" early, "Nd6" overtime, "Nd7" shift. These columns are added even
            ' for days without a record.
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d1") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d1")
            End If

            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d2") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d2")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d3") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d3")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d4") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d4")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d5") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d5")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d6") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d6")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1) & "d7") Is Nothing = True Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1) & "d7")
            End If
            ' Only a day with exactly one matching record is filled and counted. Zero or duplicate
            ' records leave the day blank and out of every total.
            If dv1.Count = 1 Then
                LateBy_TotalMinutes = LateBy_TotalMinutes + CInt(dv1(0)("LateBy"))
                EarlyBy_TotalMinutes = EarlyBy_TotalMinutes + CInt(dv1(0)("EarlyBy"))
                dr(CStr(i + 1)) = CStr(dv1(0)("StatusCode"))
                ' Present, Absent and LeaveDuration are summed as Double so fractional days add
                ' up, for example 0.5 + 1 = 1.5. WeeklyOff and Holiday are summed through CInt.
                PresentDays = PresentDays + CDbl(dv1(0)("Present"))
                AbsentDays = AbsentDays + CDbl(dv1(0)("Absent"))
                WeeklyOffDays = WeeklyOffDays + CInt(dv1(0)("WeeklyOff"))
                LeaveDays = LeaveDays + CDbl(dv1(0)("LeaveDuration"))
                HolidayDays = HolidayDays + CInt(dv1(0)("Holiday"))
                ' An in time of exactly 00:00 is treated as no punch and leaves d1 empty.
                If CDate(dv1(0)("InTime")).ToString("HH:mm") <> "00:00" Then
                    dr(CStr(i + 1) & "d1") = CDate(dv1(0)("InTime")).ToString("HH:mm")
                End If

                If CDate(dv1(0)("OutTime")).ToString("HH:mm") <> "00:00" Then
                    ' A flagged missed out-punch blanks d2 even though OutTime holds a value.
                    If CBool(dv1(0)("MissedOutPunch")) = True Then
                        dr(CStr(i + 1) & "d2") = ""
                    Else
                        dr(CStr(i + 1) & "d2") = CDate(dv1(0)("OutTime")).ToString("HH:mm")
                    End If

                End If
                ' d3 is always written, so a present day with zero duration still shows 00:00.
                If dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("Duration"))) <> "00:00" Then
                    dr(CStr(i + 1) & "d3") = dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("Duration")))
                Else
                    dr(CStr(i + 1) & "d3") = "00:00"
                End If

                Dim lintOverTimeMinutes As Integer = CInt(dv1(0)("OverTime"))
                ' Overtime is written and summed only when it is nonzero, which leaves d6 empty on
                ' days without overtime.
                If lintOverTimeMinutes <> 0 Then
                    Dim OverTime As String = dateformatter.ConvertMinuteToProperFormat(lintOverTimeMinutes)
                    dr(CStr(i + 1) & "d6") = OverTime
                    Total_OverTimeMinutes += lintOverTimeMinutes
                End If

                ' LateByDay counts only days whose formatted late time differs from 00:00, while
                ' the minutes were already summed above for every record.
                If dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("LateBy"))) <> "00:00" Then
                    dr(CStr(i + 1) & "d4") = dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("LateBy")))
                    LateByDay = LateByDay + 1
                End If
                If dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("EarlyBy"))) <> "00:00" Then
                    dr(CStr(i + 1) & "d5") = dateformatter.ConvertMinuteToProperFormat(CInt(dv1(0)("EarlyBy")))
                    EarlyByDay = EarlyByDay + 1
                End If
                If CStr(dv1(0)("ShiftSName")) <> "" Then
                    dr(CStr(i + 1) & "d7") = CStr(dv1(0)("ShiftSName"))
                End If
                ' Duration is kept apart from overtime so the totals can report each one alone and
                ' combined.
                Total_DurationMinutes += CInt(dv1(0)("Duration"))

            End If

            CurrentDate = DateAdd(DateInterval.Day, 1, CurrentDate)
            i = i + 1
        End While


        ' For example, 9600 worked minutes plus 300 overtime minutes gives 9900 total minutes.
        TotalDuration = Total_OverTimeMinutes + Total_DurationMinutes
        Dim strTotalHrOT As String = dateformatter.ConvertMinuteToProperFormat(CInt(Total_OverTimeMinutes))
        Dim strTotalHrWorked As String = dateformatter.ConvertMinuteToProperFormat(CInt(Total_DurationMinutes))
        Dim strTotalLateBy As String = dateformatter.ConvertMinuteToProperFormat(LateBy_TotalMinutes)
        Dim strTotalEarlyBy As String = dateformatter.ConvertMinuteToProperFormat(EarlyBy_TotalMinutes)
        Dim strTotalDuration As String = dateformatter.ConvertMinuteToProperFormat(CInt(TotalDuration))
        Dim strAvgDuration As String = "00:00"
        ' The average spreads total minutes, overtime included, over present days: 9900 / 22 = 450
        ' minutes. With no duration, or with no present days, it stays 00:00.
        If TotalDuration > 0 Then
            If PresentDays > 0 Then 'PresentDays> 0 condition is for infinity check while dividing 1/0 .so the ans in infinity then the program went to be hanged.
                AvgDuration = TotalDuration / PresentDays
                strAvgDuration = dateformatter.ConvertMinuteToProperFormat(CInt(AvgDuration))
            Else
                strAvgDuration = "00:00"
            End If
        End If
        dr("LogRecords") = " Total Work Duration: " & strTotalHrWorked & _
           " Hrs. Total OT: " & strTotalHrOT & _
           " Hrs. Present: " & PresentDays & _
           " Absent: " & AbsentDays & _
           " WeeklyOff: " & WeeklyOffDays & _
           " Holidays: " & HolidayDays & _
           " Leaves Taken: " & LeaveDays & _
           " Late By Hrs: " & strTotalLateBy & _
           " Late By Days: " & LateByDay & _
           " Early By Hrs: " & strTotalEarlyBy & _
           " Early going By Days: " & EarlyByDay & _
           " Total Duration(+OT): " & strTotalDuration & _
           " Average Working Hrs: " & strAvgDuration
        ' dv.Count counts every source record for the employee, not only those inside the walked
        ' dates, so a row can be added with all its day columns blank.
        If dv.Count > 0 Then
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub

#End Region

#End Region

End Class
