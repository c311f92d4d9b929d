' Builds the rows of a monthly attendance report page. Each Calculate method reads attendance
' records from the first table of a source DataSet. It filters them to one employee, or to one
' designation and company, and walks one day at a time from a start date for Days + 1 days. It
' then appends one summary row to the "EmployeeAttendance" table of a shared target DataSet. The
' day-numbered columns of that table are added on demand, so every call widens the same table. The
' remaining methods recalculate attendance, load source data for a date range, write one report
' header row, and fill the month and year selectors.
Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Manage
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Loops i from 0 to Days inclusive, so Days is the offset of the last day: Days = 30 covers 31
    ''' dates and columns "1" to "31". Each day also gets columns suffixed "d1" to "d7", but only d1
    ''' (in time) and d2 (out time) are filled here. The summary totals count only dates that have
    ''' exactly one source record.
    ''' </summary>
    Private Sub CalculateMonthlyFirstInDetails(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim dtPeriod As Date = Fromdate
        Dim TotalPresentDays As Integer = 0
        Dim TotalPresent As Double = 0
        Dim TotalAbsent As Double = 0
        Dim TotalWeeklyOff As Double = 0
        Dim TotalLeaveDuration As Double = 0
        Dim TotalHoliday As Double = 0
        Dim TotalSpecialOff As Double = 0
        Dim TotalPayDays As Double = 0
        Dim TotalLateBy As Integer = 0
        Dim objDateFormat As New Utilities.DateFormat
        ' The employee id is placed into the filter unquoted, so it is compared as a number.
        Dim dvEmployee As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        While (i <= Days)
            ' ToTable copies the employee's rows, and the copy is filtered to one calendar date
            ' using a #yyyy-MM-dd# literal. This keeps the filter independent of the server's
            ' culture.
            Dim dv As New DataView(dvEmployee.ToTable, "AttendanceDate=#" & dtPeriod.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            ' Columns are checked by name before being added. Later calls for other employees
            ' reuse them instead of failing with a duplicate-column error.
            If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d1") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d1")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d2") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d2")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d3") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d3")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d4") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d4")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d5") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d5")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d6") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d6")
            End If
            If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d7") Is Nothing Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d7")
            End If
            ' Zero or several records for a date are both skipped, so that day stays blank and
            ' adds nothing to any total.
            If dv.Count = 1 Then
                TotalPresentDays += 1
                TotalPresent += CDbl(dv(0)("Present"))
                TotalAbsent += CDbl(dv(0)("Absent"))
                TotalWeeklyOff += CInt(dv(0)("WeeklyOff"))
                TotalLeaveDuration += CDbl(dv(0)("LeaveDuration"))
                TotalHoliday += CInt(dv(0)("Holiday"))
                ' A time that formats as "00:00" is treated as no punch and leaves the cell empty,
                ' so a real punch at midnight is not shown either.
                If CDate(dv(0)("InTime")).ToString("HH:mm") <> "00:00" Then
                    dr(i + 1 & "d1") = CDate(dv(0)("InTime")).ToString("HH:mm")
                End If
                If CDate(dv(0)("OutTime")).ToString("HH:mm") <> "00:00" Then
                    ' When the out punch is flagged as missed, the cell is set to an empty string
                    ' even though an out time exists.
                    If CBool(dv(0)("MissedOutPunch")) Then
                        dr(i + 1 & "d2") = ""
                    Else
                        dr(i + 1 & "d2") = CDate(dv(0)("OutTime")).ToString("HH:mm")
                    End If
                End If
                ' The value goes through ToString before CBool, so a stored "True" or "False"
                ' string converts as well as a Boolean.
                If CBool(dv(0)("IsonSpecialOff").ToString) Then
                    TotalSpecialOff += 1
                End If
                ' Counts late days, not late minutes. A day is counted when its LateBy minutes
                ' format to anything other than "00:00".
                If objDateFormat.ConvertMinuteToProperFormat(CInt(dv(0)("LateBy"))) <> "00:00" Then
                    TotalLateBy += 1
                End If
            End If
            dtPeriod = DateAdd(DateInterval.Day, 1, dtPeriod)
            i += 1
        End While
        ' An employee with no records in the source gets no row at all, rather than a row of
        ' zeros.
        If dvEmployee.Count > 0 Then
            dr("PresentDays") = CStr(TotalPresent)
            dr("AbsentDays") = CStr(TotalAbsent)
            dr("WeeklyOff") = CStr(TotalWeeklyOff)
            dr("Holidays") = CStr(TotalHoliday)
            dr("LeaveDays") = CStr(TotalLeaveDuration)
            dr("PayDays") = CStr(TotalSpecialOff)
            dr("LateBy") = CStr(TotalLateBy)
            ' TotalDays holds the number of dates that had exactly one record, not the length of
            ' the period.
            dr("TotalDays") = CStr(TotalPresentDays)
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub
    ''' <summary>
    ''' Builds one summary row per designation within a company. EmployeeId carries the designation
    ''' text and EmployeeCode the employee total passed in. For each day, the "d6" column holds how
    ''' many records on that date are fully present, meaning Present above zero and every other
    ''' status zero. TotalDays sums those daily counts. For example, with Days = 1, three such
    ''' employees on day 1 and two on day 2 give d6 values 3 and 2 and TotalDays 5.
    ''' </summary>
    Private Sub CalculateMonthlySheetDesignationSummary(ByVal strCompany As String, ByVal strDesignation As String, ByVal strTotalEmployee As String, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = strDesignation
        dr("EmployeeCode") = strTotalEmployee
        Dim i As Integer = 0
        Dim dtPeriod As Date = Fromdate
        Dim TotalPresent As Double = 0
        Dim TotalLeaveDuration As Double = 0
        Dim TotalAbsent As Double = 0
        Dim objDateFormat As New Utilities.DateFormat
        Dim IsPresent As Boolean = False
        ' Designation and CompanyId are compared as quoted strings.
        Dim dvEmployee As New DataView(dsSource.Tables(0), "Designation='" & strDesignation & "' and CompanyId='" & strCompany & "'", "", DataViewRowState.CurrentRows)
        If dvEmployee.Count > 0 Then
            ' The company short name is taken from the first matching record.
            dr("Company") = dvEmployee(0)("CompanySName")
            While (i <= Days)
                Dim dvFilterDesignation As New DataView(dvEmployee.ToTable(), "Present>0 and Absent=0 and LeaveDuration=0 and Holiday=0 and WeeklyOff=0 and AttendanceDate=#" & dtPeriod.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If dsTarget.Tables("EmployeeAttendance").Columns(i + 1 & "d6") Is Nothing Then
                    dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d6")
                End If
                ' Both branches set IsPresent, so the row is added whenever the designation has
                ' any records. Days with no fully present employee show 0 rather than blank.
                If dvFilterDesignation.Count > 0 Then
                    IsPresent = True
                    dr(i + 1 & "d6") = dvFilterDesignation.Count.ToString()
                    TotalAbsent += dvFilterDesignation.Count
                Else
                    IsPresent = True
                    dr(i + 1 & "d6") = 0
                    TotalAbsent += 0
                End If
                dtPeriod = DateAdd(DateInterval.Day, 1, dtPeriod)
                i += 1
            End While
            If IsPresent = True Then
                dr("TotalDays") = CStr(TotalAbsent)
                dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes one row per employee with that day's status code in each day column, followed by
    ''' monthly totals. Late and early days become text lists, and CL, PL and other leave types are
    ''' counted separately. Nothing is added for an employee with no records in the source.
    ''' </summary>
    Private Sub CalculateCustomMonthlyStatusReport(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("Grade") = objEmployee.Grade
        dr("Team") = objEmployee.Team
        dr("Category") = objEmployee.CategorySName
        dr("Location") = objEmployee.Location
        dr("EmployementType") = objEmployee.EmployementType
        dr("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim TotalPresent As Double = 0
        Dim TotalAbsent As Double = 0
        Dim TotalWeeklyOff As Integer = 0
        Dim TotalHoliday As Integer = 0
        Dim TotalLeaveDuration As Double = 0
        Dim TotalWeeklyOffPresent As Double = 0
        Dim TotalHolidayPresent As Double = 0
        Dim MonthlyLateByReoprt As String = ""
        Dim MonthlyEarlyByReport As String = ""
        Dim TotalCL As Double = 0
        Dim TotalPL As Double = 0
        Dim TotalOtherLeave As Double = 0
        Dim objDateFormat As New Utilities.DateFormat
        Dim TotalPayDays As Double = 0
        Dim dtPeriod As Date = Fromdate
        Dim dvEmployee As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If dvEmployee.Count > 0 Then
            While (i <= Days)
                If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                    dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
                End If
                Dim dv As New DataView(dvEmployee.ToTable, "AttendanceDate=#" & dtPeriod.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If dv.Count = 1 Then
                    ' The day column gets the raw status code. Days without exactly one record are
                    ' left empty.
                    dr(CStr(i + 1)) = CStr(dv(0)("StatusCode"))
                    TotalPresent += CDbl(dv(0)("Present"))
                    TotalAbsent += CDbl(dv(0)("Absent"))
                    TotalWeeklyOff += CInt(dv(0)("WeeklyOff"))
                    TotalLeaveDuration += CDbl(dv(0)("LeaveDuration"))
                    TotalHoliday += CInt(dv(0)("Holiday"))
                    ' A day counts as worked on a weekly off or holiday only when both Present and
                    ' that flag are above zero. The Present value, which may be fractional, is
                    ' what gets added.
                    If CDbl(dv(0)("Present")) > 0 And CInt(dv(0)("WeeklyOff")) > 0 Then
                        TotalWeeklyOffPresent += CDbl(dv(0)("Present"))
                    End If
                    If CDbl(dv(0)("Present")) > 0 And CInt(dv(0)("Holiday")) > 0 Then
                        TotalHolidayPresent += CDbl(dv(0)("Present"))
                    End If
                    ' The comparison uses the column value as an Object, so it relies on late
                    ' binding to compare it with zero.
                    If dv(0)("LateBy") > 0 Then
                        Dim LateInTime As String = CDate(dv(0)("InTime")).ToString("HH:mm")
                        ' Each late day adds a line of day number, short weekday name and in time,
                        ' such as "05 Mon 09:42", ended by CR LF.
                        MonthlyLateByReoprt = MonthlyLateByReoprt & CDate(dv(0)("AttendanceDate")).ToString("dd") & " " & CDate(dv(0)("AttendanceDate")).ToString("ddd") & " " & LateInTime & vbCrLf
                    End If
                    If dv(0)("EarlyBy") > 0 Then
                        Dim EarlyOutTime As String = CDate(dv(0)("OutTime")).ToString("HH:mm")
                        MonthlyEarlyByReport = MonthlyEarlyByReport & CDate(dv(0)("AttendanceDate")).ToString("dd") & " " & CDate(dv(0)("AttendanceDate")).ToString("ddd") & " " & EarlyOutTime & vbCrLf
                    End If
                    ' Leave types count one per day whatever LeaveDuration is. Any non-empty type
                    ' other than CL or PL goes into OtherLeave.
                    If dv(0)("LeaveType") = "CL" Then
                        TotalCL = TotalCL + 1
                    End If
                    If dv(0)("LeaveType") = "PL" Then
                        TotalPL = TotalPL + 1
                    End If
                    If dv(0)("LeaveType") <> "" AndAlso (dv(0)("LeaveType") <> "PL" And dv(0)("LeaveType") <> "CL") Then
                        TotalOtherLeave = TotalOtherLeave + 1
                    End If
                End If
                dtPeriod = DateAdd(DateInterval.Day, 1, dtPeriod)
                i += 1
            End While
            ' TotalDays is the full period length. PayDays removes weekly offs and holidays from
            ' it: for Days = 29 with 4 weekly offs and 1 holiday, that gives 30 − 5 = 25.
            Dim TotalDays As Double = Days + 1
            TotalPayDays = TotalDays - (TotalWeeklyOff + TotalHoliday)
            dr("PresentDays") = CStr(TotalPresent)
            dr("AbsentDays") = CStr(TotalAbsent)
            dr("WeeklyOff") = CStr(TotalWeeklyOff)
            dr("Holidays") = CStr(TotalHoliday)
            dr("LeaveDays") = CStr(TotalLeaveDuration)
            dr("WeeklyOffPresent") = CStr(TotalWeeklyOffPresent)
            dr("HolidayPresent") = CStr(TotalHolidayPresent)
            dr("LateBy") = MonthlyLateByReoprt
            dr("EarlyBy") = MonthlyEarlyByReport
            dr("TotalDays") = CStr(TotalDays)
            dr("PayDays") = CStr(TotalPayDays)
            dr("CL") = CStr(TotalCL)
            dr("PL") = CStr(TotalPL)
            dr("OtherLeave") = CStr(TotalOtherLeave)
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub
    ''' <summary>
    ''' Counts the days an employee arrived late or left early by more than the grace minutes held
    ''' in txt_LateEarlyGraceValue. That field must hold an integer for CInt to succeed. The day
    ''' columns receive status codes as in the custom status report.
    ''' </summary>
    Private Sub CalculateMonthlyLateArrivalEarlyDepartureReport(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim dr As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow
        dr("EmployeeId") = objEmployee.EmployeeId
        dr("EmployeeCode") = objEmployee.EmployeeCode
        dr("EmployeeName") = objEmployee.EmployeeName
        dr("Department") = objEmployee.DepartmentSName
        dr("Company") = objEmployee.CompanySName
        dr("Grade") = objEmployee.Grade
        dr("Team") = objEmployee.Team
        dr("Category") = objEmployee.CategorySName
        dr("Location") = objEmployee.Location
        dr("EmployementType") = objEmployee.EmployementType
        dr("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim TotalPresent As Double = 0
        Dim TotalAbsent As Double = 0
        Dim TotalWeeklyOff As Integer = 0
        Dim TotalHoliday As Integer = 0
        Dim TotalLeaveDuration As Double = 0
        Dim TotalWeeklyOffPresent As Double = 0
        Dim TotalHolidayPresent As Double = 0
        Dim TotalLateBy As Double = 0
        Dim TotalEarlyBy As Double = 0
        Dim TotalLatebyEarlyByCount As Double = 0
        Dim objDateFormat As New Utilities.DateFormat
        Dim dtPeriod As Date = Fromdate
        Dim dvEmployee As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If dvEmployee.Count > 0 Then
            While (i <= Days)
                If dsTarget.Tables("EmployeeAttendance").Columns(CStr(i + 1)) Is Nothing Then
                    dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
                End If
                Dim dv As New DataView(dvEmployee.ToTable, "AttendanceDate=#" & dtPeriod.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If dv.Count = 1 Then
                    dr(CStr(i + 1)) = CStr(dv(0)("StatusCode"))
                    ' TotalDays counts every late day, including those within grace. LateBy counts
                    ' only those beyond it. With a grace of 10, a 7-minute late day raises
                    ' TotalDays only, while a 15-minute one raises both.
                    If dv(0)("LateBy") > 0 Then
                        TotalLatebyEarlyByCount = TotalLatebyEarlyByCount + 1
                        Dim Lateby As String = dv(0)("LateBy")
                        If CDbl(Lateby) > CInt(txt_LateEarlyGraceValue.Value) Then
                            TotalLateBy += 1
                        End If
                    End If
                    ' Early departures go only into EarlyBy and never into TotalDays.
                    If dv(0)("EarlyBy") > 0 Then
                        Dim EarlyBy As String = dv(0)("EarlyBy")
                        If CDbl(EarlyBy) > CInt(txt_LateEarlyGraceValue.Value) Then
                            TotalEarlyBy += 1
                        End If
                    End If
                End If
                dtPeriod = DateAdd(DateInterval.Day, 1, dtPeriod)
                i += 1
            End While
            dr("LateBy") = CStr(TotalLateBy)
            dr("EarlyBy") = CStr(TotalEarlyBy)
            dr("TotalDays") = CStr(TotalLatebyEarlyByCount)
            dsTarget.Tables("EmployeeAttendance").Rows.Add(dr)
        End If
    End Sub
    ''' <summary>
    ''' Recalculates attendance for every employee id the filter selects within the logged-in user's
    ''' company list, in ascending order.
    ''' </summary>
    Private Sub calculateAttendance(ByVal FromDate As Date, ByVal Todate As Date, ByVal FilterExpression As String)
        Dim al As New ArrayList
        Manage.EmployeeManagement.GetEmployeeIdList(al, CType(Session("LoginUser"), Data.Admin.User).CompanyIdList, FilterExpression, " asc")
        Dim i As Integer = 0
        Dim ObjAttendanceDataset As DataSet = Nothing
        Dim objError As New Data.Common.ErrorObj
        ' When recalculation is requested, logs for the whole filter and range are deleted once,
        ' before the per-employee loop. If the delete reports an error, no employee is
        ' recalculated.
        If chk_RecalculateAttendance.Checked = True Then
            CalculateAttendenceManagement.DeleteAttendanceLogByFilter(CType(Session("LoginUser"), Data.Admin.User).CompanyIdList, FilterExpression, FromDate, Todate, objError)
            If objError.Message <> "" Then
                DisplayMessageBox(objError.Message)
                Exit Sub
            End If
        End If
        While i < al.Count
            Dim Message As String = ""
            Message = Manage.CalculateAttendenceManagement.CalculateEmployeeAttendance(CInt(al(i)), FromDate, Todate, ObjAttendanceDataset, FilterExpression, chk_RecalculateAttendance.Checked, False)

            ' The first non-empty message is shown and ends the loop, so employees later in the
            ' list are not calculated.
            If Message <> "" Then
                DisplayMessageBox(Message)
                Exit While
            End If
            i += 1
        End While
    End Sub
    Private Sub LoadReportData(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef ObjSourceDataset As DataSet)
        ' The date range is appended with a leading " and ", so FilterExpression must already hold
        ' a condition. For example, "EmployeeId=5" becomes "EmployeeId=5 and AttendanceDate >= #…#
        ' and AttendanceDate <= #…#", with both ends included.
        FilterExpression = FilterExpression & " and AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & "#"
        Dim objError As New Data.Common.ErrorObj
        Manage.ReportManagement.LoadReportData(FilterExpression, objError, ObjSourceDataset)
        ' An error is only displayed. The caller still receives whatever dataset the load
        ' returned.
        If objError.Message <> "" Then
            DisplayMessageBox(objError.Message)
        End If
    End Sub
    ''' <summary>
    ''' Appends one header row to the "ReportDetails" table, with the period, print time, user login
    ''' and month name. The table's columns are created only when it has none, so repeated calls add
    ''' rows without duplicating columns.
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)

        If TargetDataset.Tables("ReportDetails").Columns.Count = 0 Then
            ' The temporary table only supplies the column names. It is never added to the
            ' dataset, so its TableName has no effect.
            Dim dt As New DataTable
            dt.Columns.Add("ReportName")
            dt.Columns.Add("FromDate")
            dt.Columns.Add("ToDate")
            dt.Columns.Add("PrintDate")
            dt.Columns.Add("UserName")
            dt.Columns.Add("UserRole")
            dt.Columns.Add("Month")
            dt.TableName = "AttendanceDetails_ReportDetails"
            For Each col As DataColumn In dt.Columns
                TargetDataset.Tables("ReportDetails").Columns.Add(col.ColumnName)
            Next
        End If

        Dim dr As DataRow

        dr = TargetDataset.Tables("ReportDetails").NewRow
        dr("FromDate") = CDate(FromDate).ToString("MMM dd yyyy")
        dr("ToDate") = CDate(ToDate).ToString("MMM dd yyyy")
        Dim tempReportType As String
        ' The title depends on ReportType. When it is empty, ReportName is used alone. "Monthly
        ' First In Report" replaces the name entirely. Any other type is appended in brackets,
        ' with "Monthly Hour Wise Summary" shortened, giving for example "Monthly Report (Hour
        ' Wise Summary)".
        If ReportType = "Monthly Hour Wise Summary" Then
            tempReportType = "Hour Wise Summary"
        Else
            tempReportType = ReportType
        End If

        ' For "Random Check Report" the ReportName column is left empty. UserRole is never filled
        ' by this method.
        If ReportName <> "Random Check Report" Then
            If ReportType = "" Then
                dr("ReportName") = ReportName
            ElseIf ReportType = "Monthly First In Report" Then
                dr("ReportName") = ReportType
            Else
                dr("ReportName") = ReportName & " (" & tempReportType & ")"
            End If
        End If

        ' PrintDate is the server's current local time.
        dr("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")
        dr("UserName") = CType(Session("LoginUser"), Data.Admin.User).Login
        ' The month name comes from FromDate alone, so a range spanning two months is labelled
        ' with the first one.
        dr("Month") = CDate(FromDate).ToString("MMMM")
        TargetDataset.Tables("ReportDetails").Rows.Add(dr)

    End Sub
    Private Sub LoadMonthYearForReport()
        Utilities.CommonFunctions.LoadYearsDropDown(drp_SelectYrear)
        Utilities.CommonFunctions.LoadMonthsDropDown(drp_SelectMonth)
        ' The selection works only if the month list holds an item whose value matches CStr of the
        ' month number, such as "3" for March.
        drp_SelectMonth.SelectedValue = CStr(Now.Date.Month)
    End Sub
End Class
