' Page code-behind for attendance reports. It switches the filter controls to match the chosen
' report type, and builds one row per employee in the target "EmployeeAttendance" table from a
' source attendance table. All three builders follow the same steps. Each copies the employee's
' master fields into a new row and filters the source rows to that employee. It then walks the
' dates, using a date only when exactly one source row matches it, adds up the per-day values, and
' appends the row only when the employee has any source rows. The Form 13 builder also needs
' dictWeekList to be rebuilt and WeekDays to split the date range into weeks.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI

Partial Public Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Declaration"

#End Region

#Region "Function"
    ''' <summary>
    ''' Fills dictWeekList with keys made of a day abbreviation plus a week number, or "weekN", each
    ''' mapped to a column name of the Form 13 layout. Sun1 through Tue5 take the numbered columns
    ''' "1" to "31" in order. Later slots use "d1" or "d9" names. Dictionary.Add throws on a
    ''' duplicate key, so this must run on an empty dictionary; the Form 13 builder creates a new
    ''' one just before calling it.
    ''' </summary>
    Public Sub LoadDictionaryValuesForReport()
        dictWeekList.Add("Sun1", "1")
        dictWeekList.Add("Mon1", "2")
        dictWeekList.Add("Tue1", "3")
        dictWeekList.Add("Wed1", "4")
        dictWeekList.Add("Thu1", "5")
        dictWeekList.Add("Fri1", "6")
        dictWeekList.Add("Sat1", "7")
        dictWeekList.Add("Sun2", "8")
        dictWeekList.Add("Mon2", "9")
        dictWeekList.Add("Tue2", "10")
        dictWeekList.Add("Wed2", "11")
        dictWeekList.Add("Thu2", "12")
        dictWeekList.Add("Fri2", "13")
        dictWeekList.Add("Sat2", "14")
        dictWeekList.Add("Sun3", "15")
        dictWeekList.Add("Mon3", "16")
        dictWeekList.Add("Tue3", "17")
        dictWeekList.Add("Wed3", "18")
        dictWeekList.Add("Thu3", "19")
        dictWeekList.Add("Fri3", "20")
        dictWeekList.Add("Sat3", "21")
        dictWeekList.Add("Sun4", "22")
        dictWeekList.Add("Mon4", "23")
        dictWeekList.Add("Tue4", "24")
        dictWeekList.Add("Wed4", "25")
        dictWeekList.Add("Thu4", "26")
        dictWeekList.Add("Fri4", "27")
        dictWeekList.Add("Sat4", "28")
        dictWeekList.Add("Sun5", "29")
        dictWeekList.Add("Mon5", "30")
        dictWeekList.Add("Tue5", "31")
        ' Wed5 to Sat5 come after the 31 numbered columns, so they get "Nd1" names. The builder
        ' turns these into "Nd3" duration columns, for example "6d1" becomes "6d3".
        dictWeekList.Add("Wed5", "6d1")
        dictWeekList.Add("Thu5", "7d1")
        dictWeekList.Add("Fri5", "8d1")
        dictWeekList.Add("Sat5", "9d1")
        ' Week-total keys. Weeks 1 to 5 map to "1d1" to "5d1", and the builder stores each week's
        ' total under the matching "d3" name, for example "2d1" becomes "2d3".
        dictWeekList.Add("week1", "1d1")
        dictWeekList.Add("week2", "2d1")
        dictWeekList.Add("week3", "3d1")
        dictWeekList.Add("week4", "4d1")
        dictWeekList.Add("week5", "5d1")
        ' Week 6 uses its own "d9" family. The builder writes the week total to "8d8" and each
        ' day's duration to "Nd8", for example Sun6 "1d9" becomes "1d8".
        dictWeekList.Add("week6", "8d9")
        dictWeekList.Add("Sun6", "1d9")
        dictWeekList.Add("Mon6", "2d9")
        dictWeekList.Add("Tue6", "3d9")
        dictWeekList.Add("Wed6", "4d9")
        dictWeekList.Add("Thu6", "5d9")
        dictWeekList.Add("Fri6", "6d9")
        dictWeekList.Add("Sat6", "7d9")
    End Sub

    ''' <summary>
    ''' Formats a minute count as hours and minutes. Hours are not zero-padded, so 135 gives "2:15"
    ''' while 45 gives "00:45".
    ''' </summary>
    Public Function ConvertMinuteToProperFormat(ByVal minute As Integer) As String
        If minute >= 60 Then
            ' Integer division gives the hours, and the remainder is padded to two digits. For
            ' 135, 135\60=2 and 135-120=15, so the result is "2:15". For 600 it is "10:00".
            ConvertMinuteToProperFormat = minute \ 60 & ":" & Format(minute - (minute \ 60) * 60, "00")
        ElseIf minute < 10 Then
            ' Single-digit minutes get an extra zero, so 7 gives "00:07".
            ConvertMinuteToProperFormat = "00:" & "0" & minute.ToString()
        Else
            ConvertMinuteToProperFormat = "00:" & minute.ToString()
        End If
        ' The result was assigned to the function-name variable, so this Return hands that same
        ' string back.
        Return ConvertMinuteToProperFormat
    End Function

#End Region

#Region "Events"
    Protected Sub drp_ReportType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles drp_ReportType.SelectedIndexChanged
        ' The check compares the visible item text, so renaming the list item "Form13 Report"
        ' stops this branch from running.
        If (drp_ReportType.Text = "Form13 Report") Then
            drp_ReportType.Text = "Form13 Report"
            ReportProtoType.Title = "Monthly Form 13 Status Report"
            ' Form 13 works on a whole month, so the day/month/year range pickers are hidden and
            ' the month and year pickers are shown instead.
            Drp_FromDateDD.Visible = False
            Drp_FromDateMM.Visible = False
            Drp_FromDateYYYY.Visible = False
            Drp_ToDateDD.Visible = False
            Drp_ToDateMM.Visible = False
            Drp_ToDateYYYY.Visible = False
            drp_SelectYrear.Visible = True
            drp_SelectMonth.Visible = True
            tdSelectMonth.InnerText = "Select Month"
            tdSelectYear.InnerText = "SelectYear"
            ' Each branch selects a different default in the file format list: index 0 for Form
            ' 13, index 1 otherwise.
            rbtn_FileFormat.SelectedIndex = 0
        Else
            Drp_FromDateDD.Visible = True
            Drp_FromDateMM.Visible = True
            Drp_FromDateYYYY.Visible = True
            Drp_ToDateDD.Visible = True
            Drp_ToDateMM.Visible = True
            Drp_ToDateYYYY.Visible = True
            drp_SelectYrear.Visible = False
            drp_SelectMonth.Visible = False
            rbtn_FileFormat.SelectedIndex = 1
            ' The label cells used for "Select Month" and "SelectYear" are reused here as the
            ' range labels.
            tdSelectMonth.InnerText = "From Date"
            tdSelectYear.InnerText = "To Date"
        End If

        ' The logo checkbox is shown for every report type except the designation sheet and the
        ' CSV export.
        chk_ShowCompanyLogo.Visible = True
        If (drp_ReportType.Text = "Monthly Sheet Designation") Then
            chk_ShowCompanyLogo.Visible = False
        End If

        If (drp_ReportType.Text = "CSV Export") Then
            chk_ShowCompanyLogo.Visible = False
        End If

        ' The grace value label, text box and description appear only for the late arrival / early
        ' departure report and are hidden for every other type.
        If (drp_ReportType.Text = "Monthly Late Arrival Early Departure Report") Then
            lblLateEarlyGraceValue.Visible = True
            txt_LateEarlyGraceValue.Visible = True
            lbl_LateEarlyDescription.Visible = True
        Else
            lblLateEarlyGraceValue.Visible = False
            txt_LateEarlyGraceValue.Visible = False
            lbl_LateEarlyDescription.Visible = False
        End If

    End Sub
#End Region

#Region "Non Events"

    ''' <summary>
    ''' Builds one Form 13 row laid out week by week. Each day writes its day-of-month into a day
    ''' column and its duration (or status code) into a paired duration column. Each week writes a
    ''' formatted total, and the row ends with the month counts and PayDays.
    ''' </summary>
    Private Sub CalculateMonthlyForm13StatusReport(ByVal objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, _
                   ByVal dsSource As DataSet, ByRef dsTarget As DataSet, ByVal Todate As Date)

        ' A fresh dictionary is needed because LoadDictionaryValuesForReport adds keys without
        ' checking, and a second fill would throw.
        dictWeekList = New Dictionary(Of String, String)
        LoadDictionaryValuesForReport()


        Dim dr_Emp As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow()
        dr_Emp("EmployeeId") = objEmployee.EmployeeId
        dr_Emp("EmployeeCode") = objEmployee.EmployeeCode
        dr_Emp("EmployeeName") = objEmployee.EmployeeName
        dr_Emp("Department") = objEmployee.DepartmentSName
        dr_Emp("Company") = objEmployee.CompanySName
        dr_Emp("Grade") = objEmployee.Grade
        dr_Emp("Team") = objEmployee.Team
        dr_Emp("Category") = objEmployee.CategorySName
        dr_Emp("Location") = objEmployee.Location
        dr_Emp("EmployementType") = objEmployee.EmployementType
        dr_Emp("Designation") = objEmployee.Designation
        dr_Emp("CompanyLogo") = objEmployee.CompanyLogo

        Dim i As Integer = 0
        Dim PresentDays As Double = 0
        Dim AbsentDays As Double = 0
        Dim WeeklyOff As Integer = 0
        Dim Holidays As Integer = 0
        Dim LeaveDurations As Double = 0
        Dim WeeklyOffPresent As Double = 0
        Dim HolidayPresent As Double = 0
        Dim copyFromdate As Date = Fromdate

        ' The filter is built by string concatenation on EmployeeId. If no source row matches, the
        ' method adds nothing to dsTarget.
        Dim dv As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            Dim listweek As New List(Of WeekRange)
            ' The weeks come from WeekDays, and each week's StartDate to EndDate (inclusive) is
            ' walked day by day below.
            listweek = WeekDays(Fromdate, Todate)
            NumberOfWeeksinMonth = listweek.Count
            For WeekIncrement As Integer = 0 To listweek.Count - 1
                Dim totalDurationinaweek As Double = 0
                Dim startDatetemp As Date = listweek(WeekIncrement).StartDate
                Dim endDatetemp As Date = listweek(WeekIncrement).EndDate
                ' Week numbers start at 1. A range that WeekDays splits into more than six weeks
                ' has no "week7" key, so this lookup throws KeyNotFoundException.
                Dim weekDurationCol As String = dictWeekList("week" & WeekIncrement + 1)
                Dim weekTotalColumn As String
                ' Week 6 totals go to "8d8". Other weeks swap "d1" for "d3", for example week 3's
                ' "3d1" becomes "3d3".
                If (weekDurationCol = "8d9") Then
                    weekTotalColumn = weekDurationCol.Replace("8d9", "8d8")
                Else
                    weekTotalColumn = weekDurationCol.Replace("d1", "d3")
                End If

                While (startDatetemp <= endDatetemp)
                    ' The date is written as a DataView expression literal (#yyyy-MM-dd#), which
                    ' avoids any dependence on culture date formats.
                    Dim dvDay As New DataView(dv.ToTable(), "AttendanceDate=#" & startDatetemp.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                    ' A day with no source row, or with duplicate rows, leaves its cells empty and
                    ' adds nothing to the totals.
                    If dvDay.Count = 1 Then
                        ' The key joins the "ddd" abbreviation of the current culture with the
                        ' week number. The dictionary keys are English abbreviations ("Mon2"), so
                        ' a culture with other abbreviations makes this lookup throw.
                        Dim colStartDay As String = startDatetemp.ToString("ddd") & WeekIncrement + 1
                        Dim CurrentDayColumn As String = dictWeekList(colStartDay)
                        Dim CurrentDurationColumn As String = ""

                        ' In week 6 the day column "Nd9" pairs with duration column "Nd8".
                        If (weekDurationCol = "8d9") Then
                            dr_Emp(CurrentDayColumn) = startDatetemp.ToString("dd")
                            If CurrentDayColumn.Contains("d9") Then
                                CurrentDurationColumn = CurrentDayColumn.Replace("d9", "d8")
                            End If
                            ' A zero or negative duration shows the day's status code instead of a
                            ' time.
                            If CDbl(dvDay(0)("Duration")) <= 0 Then
                                dr_Emp(CurrentDurationColumn) = CStr(dvDay(0)("StatusCode"))
                            Else
                                dr_Emp(CurrentDurationColumn) = ConvertMinuteToProperFormat(CInt(dvDay(0)("Duration")))
                            End If
                        Else
                            dr_Emp(CurrentDayColumn) = startDatetemp.ToString("dd")
                            ' The week-5 overflow days ("6d1" to "9d1") pair with "d3" columns.
                            ' Numbered days append "d2", so Monday of week 2 ("9") writes its
                            ' day-of-month to "9" and a 135-minute duration as "2:15" to "9d2".
                            If CurrentDayColumn.Contains("d1") Then
                                CurrentDurationColumn = CurrentDayColumn.Replace("d1", "d3")
                            Else
                                CurrentDurationColumn = CurrentDayColumn & "d2"
                            End If
                            If CDbl(dvDay(0)("Duration")) <= 0 Then
                                dr_Emp(CurrentDurationColumn) = CStr(dvDay(0)("StatusCode"))
                            Else
                                dr_Emp(CurrentDurationColumn) = ConvertMinuteToProperFormat(CInt(dvDay(0)("Duration")))
                            End If
                        End If
                        PresentDays += CDbl(dvDay(0)("Present"))
                        AbsentDays += CDbl(dvDay(0)("Absent"))
                        WeeklyOff += CInt(dvDay(0)("WeeklyOff"))
                        LeaveDurations += CDbl(dvDay(0)("LeaveDuration"))
                        Holidays += CInt(dvDay(0)("Holiday"))
                        totalDurationinaweek += CDbl(dvDay(0)("Duration"))
                        ' A day counts as worked on a weekly off or a holiday only when Present
                        ' and the flag are both positive. VB's And evaluates both sides.
                        If CDbl(dvDay(0)("Present")) > 0 And CInt(dvDay(0)("WeeklyOff")) > 0 Then
                            WeeklyOffPresent += CDbl(dvDay(0)("Present"))
                        End If
                        If CDbl(dvDay(0)("Present")) > 0 And CInt(dvDay(0)("Holiday")) > 0 Then
                            HolidayPresent += CDbl(dvDay(0)("Present"))
                        End If
                    End If
                    startDatetemp = startDatetemp.AddDays(1)
                End While
                ' The week's summed Duration includes zero or negative values from status-only
                ' days, and is cast to Integer before formatting.
                dr_Emp(weekTotalColumn) = ConvertMinuteToProperFormat(CInt(totalDurationinaweek))
            Next
            dr_Emp("PresentDays") = CStr(PresentDays)
            dr_Emp("AbsentDays") = CStr(AbsentDays)
            dr_Emp("WeeklyOff") = CStr(WeeklyOff)
            dr_Emp("Holidays") = CStr(Holidays)
            dr_Emp("LeaveDays") = CStr(LeaveDurations)
            dr_Emp("WeeklyOffPresent") = CStr(WeeklyOffPresent)
            dr_Emp("HolidayPresent") = CStr(HolidayPresent)
            ' PayDays adds present days, weekly offs, holidays and leave. For example, 20 + 4 + 1
            ' + 2 gives 27.
            dr_Emp("PayDays") = PresentDays + WeeklyOff + Holidays + LeaveDurations
            dr_Emp("PayDays") = PresentDays + WeeklyOff + Holidays + LeaveDurations
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr_Emp)
        End If
    End Sub

    ''' <summary>
    ''' Builds one status row in which each numbered column holds the StatusCode for a consecutive
    ''' date from Fromdate, followed by the month totals.
    ''' </summary>
    Private Sub CalculateMonthlyStatusReport(ByVal objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, _
                   ByVal dsSource As DataSet, ByRef dsTarget As DataSet)

        Dim dr_Emp As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow()
        dr_Emp("EmployeeId") = objEmployee.EmployeeId
        dr_Emp("EmployeeCode") = objEmployee.EmployeeCode
        dr_Emp("EmployeeName") = objEmployee.EmployeeName
        dr_Emp("Department") = objEmployee.DepartmentSName
        dr_Emp("Company") = objEmployee.CompanySName
        dr_Emp("Grade") = objEmployee.Grade
        dr_Emp("Team") = objEmployee.Team
        dr_Emp("Category") = objEmployee.CategorySName
        dr_Emp("Location") = objEmployee.Location
        dr_Emp("EmployementType") = objEmployee.EmployementType
        dr_Emp("Designation") = objEmployee.Designation
        dr_Emp("CompanyLogo") = objEmployee.CompanyLogo

        Dim i As Integer = 0
        Dim PresentDays As Double = 0
        Dim AbsentDays As Double = 0
        Dim WeeklyOff As Integer = 0
        Dim Holidays As Integer = 0
        Dim LeaveDurations As Double = 0
        Dim WeeklyOffPresent As Double = 0
        Dim HolidayPresent As Double = 0
        Dim copyFromdate As Date = Fromdate

        Dim dv As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            ' The loop runs i from 0 to Days inclusive, which is Days+1 dates. With Days 30 from
            ' the 1st of a month, columns "1" to "31" are filled.
            While i <= Days
                ' Numbered columns are added to the shared target table on first use, so later
                ' employees reuse the columns created for earlier ones.
                If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                    dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
                End If
                ' The source rows for the employee are filtered again by the exact date currently
                ' being walked.
                Dim dvDay As New DataView(dv.ToTable(), "AttendanceDate=#" & copyFromdate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If dvDay.Count = 1 Then
                    ' Column names count days from Fromdate, not calendar day numbers: column "1"
                    ' is always Fromdate.
                    dr_Emp(CStr(i + 1)) = CStr(dvDay(0)("StatusCode"))
                    PresentDays += CDbl(dvDay(0)("Present"))
                    AbsentDays += CDbl(dvDay(0)("Absent"))
                    WeeklyOff += CInt(dvDay(0)("WeeklyOff"))
                    LeaveDurations += CDbl(dvDay(0)("LeaveDuration"))
                    Holidays += CInt(dvDay(0)("Holiday"))
                    If CDbl(dvDay(0)("Present")) > 0 And CInt(dvDay(0)("WeeklyOff")) > 0 Then
                        WeeklyOffPresent += CDbl(dvDay(0)("Present"))
                    End If
                    If CDbl(dvDay(0)("Present")) > 0 And CInt(dvDay(0)("Holiday")) > 0 Then
                        HolidayPresent += CDbl(dvDay(0)("Present"))
                    End If
                End If
                ' copyFromdate moves in step with i, so column i+1 always matches Fromdate plus i
                ' days.
                copyFromdate = DateAdd(DateInterval.Day, 1, copyFromdate)
                i += 1
            End While
            dr_Emp("PresentDays") = CStr(PresentDays)
            dr_Emp("AbsentDays") = CStr(AbsentDays)
            dr_Emp("WeeklyOff") = CStr(WeeklyOff)
            dr_Emp("Holidays") = CStr(Holidays)
            dr_Emp("LeaveDays") = CStr(LeaveDurations)
            dr_Emp("WeeklyOffPresent") = CStr(WeeklyOffPresent)
            dr_Emp("HolidayPresent") = CStr(HolidayPresent)
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr_Emp)
        End If
    End Sub


    ''' <summary>
    ''' Builds one late/early row in which each numbered day holds LateBy plus EarlyBy in minutes.
    ''' The monthly totals reuse the WeeklyOff and WeeklyOffPresent columns. Unlike the other
    ''' builders, this one does not set Designation.
    ''' </summary>
    Private Sub CalculateMonthlyLateEarlyMusterReport(ByVal objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, _
                   ByVal dsSource As DataSet, ByRef dsTarget As DataSet)

        Dim objDate As New eTimeTrackLiteLibrary.Utilities.DateFormat()
        Dim dr_Emp As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow()
        dr_Emp("EmployeeId") = objEmployee.EmployeeId
        dr_Emp("EmployeeCode") = objEmployee.EmployeeCode
        dr_Emp("EmployeeName") = objEmployee.EmployeeName
        dr_Emp("Department") = objEmployee.DepartmentSName
        dr_Emp("Company") = objEmployee.CompanySName
        dr_Emp("Grade") = objEmployee.Grade
        dr_Emp("Team") = objEmployee.Team
        dr_Emp("Category") = objEmployee.CategorySName
        dr_Emp("Location") = objEmployee.Location
        dr_Emp("EmployementType") = objEmployee.EmployementType
        dr_Emp("CompanyLogo") = objEmployee.CompanyLogo

        Dim i As Integer = 0
        Dim PresentDays As Double = 0
        Dim AbsentDays As Double = 0
        Dim WeeklyOff As Integer = 0
        Dim Holidays As Integer = 0
        Dim LeaveDurations As Double = 0
        Dim WeeklyOffPresent As Double = 0
        Dim HolidayPresent As Double = 0
        Dim TotalLateTime As Double = 0
        Dim TotalEarlyTime As Double = 0
        Dim copyFromdate As Date = Fromdate

        Dim dv As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            While i <= Days
                If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                    dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
                End If
                Dim dvDay As New DataView(dv.ToTable(), "AttendanceDate=#" & copyFromdate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If dvDay.Count = 1 Then
                    ' LateBy and EarlyBy are converted with CInt, so fractional minutes in the
                    ' source are rounded before they are summed.
                    Dim LateByDuration As Double = CInt(dvDay(0)("LateBy"))
                    Dim EarlyByDuration As Double = CInt(dvDay(0)("EarlyBy"))

                    TotalLateTime += CInt(dvDay(0)("LateBy"))
                    TotalEarlyTime += CInt(dvDay(0)("EarlyBy"))

                    ' The day cell holds raw combined minutes, for example 12 late plus 5 early
                    ' gives "17".
                    dr_Emp(CStr(i + 1)) = CStr(LateByDuration + EarlyByDuration)
                End If
                copyFromdate = DateAdd(DateInterval.Day, 1, copyFromdate)
                i += 1
            End While
            ' In this report the WeeklyOff column carries the month's total late plus early
            ' minutes as a plain number.
            dr_Emp("WeeklyOff") = CStr(TotalLateTime + TotalEarlyTime)
            ' The same total is passed to the DateFormat utility's ConvertMinuteToProperFormat,
            ' not this page's function, and its result is stored in WeeklyOffPresent.
            dr_Emp("WeeklyOffPresent") = objDate.ConvertMinuteToProperFormat(CInt(CStr(TotalLateTime + TotalEarlyTime)))
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr_Emp)
        End If
    End Sub

#End Region

End Class
