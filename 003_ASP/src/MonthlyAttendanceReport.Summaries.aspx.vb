' Builds per-employee summary rows for attendance reports from a dataset of daily attendance
' records, and exports a monthly summary as CSV. Each Calculate method takes one employee, a start
' date and a day count, filters the source table to that employee and then to each date in turn,
' adds any missing per-day columns to the shared EmployeeAttendance table, fills a new row with
' per-day cells and period totals, and appends it only when the employee had source records.
' getAttendanceDates and GetDayOfTheWeek fill a single header row of day labels in the Dates
' table. The CSV export walks the records itself, keeps per-leave-type totals in the leave list
' entries, and writes the file straight to the response.
Imports eTimeTrackLiteLibrary
Imports System.Web
Imports System.Web.Services
Partial Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState 'for session state
#Region "Declarations"

#End Region

    ''' <summary>
    ''' Fills one EmployeeAttendance row with the overtime of each day and the period totals of
    ''' overtime and duration, all in minutes until formatted. Days is the offset of the last date,
    ''' so Days + 1 dates are visited; Days = 29 from the 1st covers the 1st to the 30th. ReportType
    ''' "OT Summary" gives only overtime and duration totals; any other value also fills PayDays.
    ''' </summary>
    Private Sub CalculateOTSummary(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet, ByVal ReportType As String)
        Dim NewRow As DataRow
        NewRow = dsTarget.Tables("EmployeeAttendance").NewRow

        NewRow("EmployeeId") = objEmployee.EmployeeId
        NewRow("EmployeeCode") = objEmployee.EmployeeCode
        NewRow("EmployeeName") = objEmployee.EmployeeName
        NewRow("Department") = objEmployee.DepartmentSName
        NewRow("Company") = objEmployee.CompanySName
        NewRow("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim dtStartdate As Date = Fromdate
        Dim OtTotal, DurationTotal, PayFactorTotal As Double
        OtTotal = 0.0
        DurationTotal = 0.0
        PayFactorTotal = 0.0
        Dim dateformat As New Utilities.DateFormat
        ' Narrows the source table to this employee once, so each day's lookup below only searches
        ' that employee's rows.
        Dim AttendanceDetailsView = New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        While (i <= Days)
            ' Filters by a DataView date literal in yyyy-MM-dd form, which keeps the match
            ' independent of the server's date format.
            Dim dv As DataView = New DataView(AttendanceDetailsView.ToTable(), "AttendanceDate=#" & dtStartdate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)

            ' Per-day overtime columns are named day number, "d", 6, so day 1 is "1d6" and day 30
            ' is "30d6". dsTarget is shared by all employees, so the first call creates a column
            ' and later calls find it and skip the add.
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(i + 1 & "d" & 6) Is Nothing) Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d" & 6)
            End If
            ' A date with no row, or with more than one row for this employee, leaves the cell
            ' empty and adds nothing to the totals.
            If dv.Count = 1 Then

                Dim OverTime As Integer = dv.Item(0).Item("OverTime")
                Dim Duration As Integer = dv.Item(0).Item("Duration")
                ' Only days with overtime get a cell value, so zero-overtime days stay blank
                ' rather than showing a formatted zero.
                If Not OverTime = 0 Then
                    Dim OverTimeString As String = dateformat.ConvertMinuteToProperFormat(OverTime)
                    NewRow(i + 1 & "d" & 6) = OverTimeString
                    OtTotal = OtTotal + OverTime
                End If
                ' Duration is summed for every matched day whether or not that day had overtime.
                If Not Duration = 0 Then
                    DurationTotal = DurationTotal + Duration
                End If

            End If
            dtStartdate = DateAdd(DateInterval.Day, 1, dtStartdate)
            i = i + 1
        End While
        ' In the OT Summary an employee with no overtime in the period gets no row at all, even
        ' with worked duration.
        If ReportType = "OT Summary" Then
            If (OtTotal > 0.0) Then

                Dim OverTimeString As String = dateformat.ConvertMinuteToProperFormat(CInt(OtTotal))
                Dim ShiftDurationString As String = dateformat.ConvertMinuteToProperFormat(CInt(DurationTotal))
                NewRow("LogRecords") = OverTimeString
                NewRow("TotalDays") = ShiftDurationString
                If AttendanceDetailsView.Count > 0 Then
                    dsTarget.Tables("EmployeeAttendance").Rows.Add(NewRow)
                End If
            End If

        Else
            ' Here a row is kept when either total is positive. PayDays holds overtime plus
            ' duration; 90 minutes of overtime and 480 of duration give 570 minutes before
            ' formatting.
            If (OtTotal > 0.0 Or DurationTotal > 0.0) Then
                Dim OverTimeString As String = dateformat.ConvertMinuteToProperFormat(CInt(OtTotal))
                Dim ShiftDurationString As String = dateformat.ConvertMinuteToProperFormat(CInt(DurationTotal))
                PayFactorTotal = OtTotal + DurationTotal
                NewRow("LogRecords") = OverTimeString
                NewRow("TotalDays") = ShiftDurationString
                NewRow("PayDays") = dateformat.ConvertMinuteToProperFormat(CInt(PayFactorTotal))
                ' A row that is never added to the table is simply discarded, so the employee is
                ' absent from the report.
                If AttendanceDetailsView.Count > 0 Then
                    dsTarget.Tables("EmployeeAttendance").Rows.Add(NewRow)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills one EmployeeAttendance row with each day's status code and period totals of presence,
    ''' absence, weekly offs, holidays, leave by type, late and early days, weekly-off overtime and
    ''' pay days. Only dates up to the employee's DOR are counted; later dates are tallied in
    ''' NoOfDaysFromDOR and excluded from pay days.
    ''' </summary>
    Private Sub CalculateMonthlySummary(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)


        'Total no.of leavetypes for designing report columns is taken below.
        Dim LeaveTypedv As DataView = New DataView
        Dim errorObject As New Data.Common.ErrorObj
        ' Loads the leave types once per call; their MarkedAs value decides below which leave
        ' durations are deducted from pay days.
        Call Manage.LeaveTypeManagement.GetLeaveTypeDetails(LeaveTypedv, errorObject)
        '-------------------------------------------------------------------------

        Dim NewRow As DataRow
        NewRow = dsTarget.Tables("EmployeeAttendance").NewRow

        NewRow("EmployeeId") = objEmployee.EmployeeId
        NewRow("EmployeeCode") = objEmployee.EmployeeCode
        NewRow("EmployeeName") = objEmployee.EmployeeName
        NewRow("Department") = objEmployee.DepartmentSName
        NewRow("Company") = objEmployee.CompanySName
        NewRow("CompanyLogo") = objEmployee.CompanyLogo
        Dim empDor As Date = objEmployee.DOR
        ' Formatting DOR to a day-month-year string and converting it back in the loop compares on
        ' the date alone, dropping any time part.
        Dim str2 As String = empDor.ToString("dd-MMM-yyyy")
        Dim i As Integer = 0
        Dim Present As Double = 0.0
        Dim Absent As Double = 0.0
        Dim LeaveDays As Double = 0.0
        Dim WeeklyOffCount As Integer = 0
        Dim HolidayCount As Integer = 0
        Dim WeeklyOffPresent As Double = 0.0
        Dim HolidayPresent As Double = 0.0
        Dim PL As Double = 0.0
        Dim CL As Double = 0.0
        Dim SL As Double = 0.0
        Dim OtherLeave As Double = 0.0
        Dim AbsentPaidLeave As Double = 0.0
        Dim PayDays As Double = 0.0
        Dim LateByCount As Integer = 0
        Dim EarlyByCount As Integer = 0
        Dim NoOfDaysFromDOR As Integer = 0
        Dim TotalWeekendHours As Double = 0.0
        Dim dtStartdate As Date = Fromdate

        Dim AttendanceDetailsView = New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        While (i <= Days)
            ' Day columns are named by plain day number, "1" to "Days + 1", and are created only
            ' once across all employees sharing dsTarget.
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(CStr(i + 1)) Is Nothing) Then

                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If

            Dim dv As DataView = New DataView(AttendanceDetailsView.ToTable(), "AttendanceDate=#" & dtStartdate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            ' Dates after DOR are not read at all, so their status cell stays empty and they count
            ' only toward NoOfDaysFromDOR.
            If CDate(str2) >= dtStartdate Then
                If dv.Count = 1 Then
                    NewRow(CStr(i + 1)) = CStr(dv.Item(0).Item("StatusCode"))
                    Present = Present + CDbl(dv.Item(0).Item("Present"))
                    Absent = Absent + CDbl(dv.Item(0).Item("Absent"))
                    WeeklyOffCount = WeeklyOffCount + CInt(dv.Item(0).Item("WeeklyOff"))
                    LeaveDays = LeaveDays + CDbl(dv.Item(0).Item("LeaveDuration"))
                    HolidayCount = HolidayCount + CInt(dv.Item(0).Item("Holiday"))
                    ' Adds the OverTime of the counted weekly-off days.
                    If CInt(dv.Item(0).Item("WeeklyOff")) > 0 Then
                        ' Overtime is summed only for days flagged as weekly off, giving the
                        ' weekend hours total.
                        TotalWeekendHours = TotalWeekendHours + CDbl(dv.Item(0).Item("OverTime"))
                    End If
                    'To Calculate the no of days Present on Weekoff
                    If CDbl(dv.Item(0).Item("Present")) > 0.0 And CInt(dv.Item(0).Item("WeeklyOff")) > 0 Then
                        WeeklyOffPresent = WeeklyOffPresent + CDbl(dv.Item(0).Item("Present"))
                    End If
                    'To Calculate the no of days Present on Holiday
                    If CDbl(dv.Item(0).Item("Present")) > 0.0 And CInt(dv.Item(0).Item("Holiday")) > 0 Then
                        HolidayPresent = HolidayPresent + CDbl(dv.Item(0).Item("Present"))
                    End If
                    ' For a leave day, each leave type whose short name matches the day's
                    ' LeaveType and is marked as Absent adds the leave duration to
                    ' AbsentPaidLeave, which is later subtracted from pay days.
                    If dv.Item(0).Item("IsOnLeave") = "-1" Then
                        Dim leaveTypeSname As String = CStr(dv.Item(0).Item("LeaveType"))
                        For count As Integer = 0 To LeaveTypedv.Count - 1 Step 1
                            If LeaveTypedv.Item(count)("LeaveTypeSName") = leaveTypeSname AndAlso LeaveTypedv.Item(count)("MarkedAs") = "Absent" Then
                                AbsentPaidLeave = AbsentPaidLeave + CDbl(dv.Item(0).Item("LeaveDuration"))
                            End If
                        Next count
                    End If
                    'Update columns based on LeaveType
                    If CStr(dv.Item(0).Item("LeaveType")) = "PL" Then
                        PL = PL + CDbl(dv.Item(0).Item("LeaveDuration"))
                    ElseIf CStr(dv.Item(0).Item("LeaveType")) = "CL" Then
                        CL = CL + CDbl(dv.Item(0).Item("LeaveDuration"))
                    ElseIf CStr(dv.Item(0).Item("LeaveType")) = "SL" Then
                        SL = SL + CDbl(dv.Item(0).Item("LeaveDuration"))
                    Else
                        OtherLeave = OtherLeave + CDbl(dv.Item(0).Item("LeaveDuration"))
                    End If
                    ' LateBy and EarlyBy count days with any positive late or early value, not
                    ' minutes.
                    If CInt(dv.Item(0).Item("LateBy")) > 0 Then
                        LateByCount = LateByCount + 1
                    End If
                    If CInt(dv.Item(0).Item("EarlyBy")) > 0 Then
                        EarlyByCount = EarlyByCount + 1
                    End If
                End If
            Else
                NoOfDaysFromDOR = NoOfDaysFromDOR + 1
            End If

            dtStartdate = DateAdd(DateInterval.Day, 1, dtStartdate)
            i = i + 1
        End While
        'This Block is to find Days from DOR of Employee
        Dim DaysFromDOR As Double = Days + 1 - NoOfDaysFromDOR
        ' Continuing the example, Absent 2 and AbsentPaidLeave 1 give PayDays = 20 - 3 = 17.
        PayDays = DaysFromDOR - (Absent + AbsentPaidLeave)
        NewRow("PresentDays") = CStr(Present)
        NewRow("AbsentDays") = CStr(Absent)

        NewRow("WeeklyOff") = CStr(WeeklyOffCount)
        NewRow("Holidays") = CStr(HolidayCount)
        NewRow("LeaveDays") = CStr(LeaveDays)
        NewRow("WeeklyOffPresent") = CStr(WeeklyOffPresent)
        NewRow("HolidayPresent") = CStr(HolidayPresent)
        NewRow("PL") = CStr(PL)
        NewRow("SL") = CStr(SL)
        NewRow("CL") = CStr(CL)
        NewRow("OtherLeave") = CStr(OtherLeave)
        NewRow("PayDays") = CStr(PayDays)
        NewRow("LateBy") = CStr(LateByCount)
        NewRow("EarlyBy") = CStr(EarlyByCount)
        NewRow("TotalWeekendHours") = CStr(TotalWeekendHours)
        ' The row is appended only if the employee had at least one source record in the whole
        ' dataset, whatever the DOR cutoff.
        If AttendanceDetailsView.Count > 0 Then
            dsTarget.Tables("EmployeeAttendance").Rows.Add(NewRow)
        End If

    End Sub

    ''' <summary>
    ''' Fills one EmployeeAttendance row with each day's overall status plus three period statuses,
    ''' and puts a readable text of the period totals into LogRecords. Each day gets four columns,
    ''' for day 1 "1", "1d1", "1d2" and "1d3", holding StatusCode, P1Status, P2Status and P3Status.
    ''' </summary>
    Private Sub CalculatePeriodwiseReportSummary(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)
        Dim NewRow As DataRow
        NewRow = dsTarget.Tables("EmployeeAttendance").NewRow
        NewRow("EmployeeId") = objEmployee.EmployeeId
        NewRow("EmployeeCode") = objEmployee.EmployeeCode
        NewRow("EmployeeName") = objEmployee.EmployeeName
        NewRow("Department") = objEmployee.DepartmentSName
        NewRow("Company") = objEmployee.CompanySName
        NewRow("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0
        Dim dtStartdate As Date = Fromdate

        Dim Present As Double = 0.0
        Dim Absent As Double = 0.0
        Dim WeeklyOff As Double = 0.0
        Dim HolidayCount As Double = 0.0
        Dim LeavesTaken As Double = 0.0
        Dim OverTimeTotal As Double = 0.0
        Dim OverTimeTotal1 As Double = 0.0
        Dim ShiftDurationTotal As Double = 0.0
        Dim OverTimeString As String
        Dim ShiftDurationString As String
        Dim WeeklyCountEarlyGoing As Integer = 0
        Dim WeeklyCountLateBy As Integer = 0
        ' LateTotal starts at zero as an Integer default and collects late minutes, formatted
        ' later as LateHrs.
        Dim LateTotal As Integer
        Dim LateHrs As String
        Dim dateformat As New Utilities.DateFormat
        Dim AttendanceDetailsView = New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        While (i <= Days)

            Dim dv As DataView = New DataView(AttendanceDetailsView.ToTable(), "AttendanceDate=#" & dtStartdate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)

            ' All four columns of a day are created on first use and reused for later employees
            ' sharing dsTarget.
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(CStr(i + 1)) Is Nothing) Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(CStr(i + 1))
            End If
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(i + 1 & "d" & 1) Is Nothing) Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d" & 1)
            End If
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(i + 1 & "d" & 2) Is Nothing) Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d" & 2)
            End If
            If (dsTarget.Tables("EmployeeAttendance").Columns.Item(i + 1 & "d" & 3) Is Nothing) Then
                dsTarget.Tables("EmployeeAttendance").Columns.Add(i + 1 & "d" & 3)
            End If
            ' Days without exactly one matching row leave the four status cells blank and add
            ' nothing.
            If dv.Count = 1 Then
                NewRow(CStr(i + 1)) = CStr(dv.Item(0).Item("StatusCode"))
                NewRow(i + 1 & "d" & 1) = CStr(dv.Item(0).Item("P1Status"))
                NewRow(i + 1 & "d" & 2) = CStr(dv.Item(0).Item("P2Status"))
                NewRow(i + 1 & "d" & 3) = CStr(dv.Item(0).Item("P3Status"))
                Present = Present + CDbl(dv.Item(0).Item("Present"))
                Absent = Absent + CDbl(dv.Item(0).Item("Absent"))
                WeeklyOff = WeeklyOff + CInt(dv.Item(0).Item("WeeklyOff"))
                HolidayCount = HolidayCount + CInt(dv.Item(0).Item("Holiday"))
                LeavesTaken = LeavesTaken + CDbl(dv.Item(0).Item("LeaveDuration"))
                ShiftDurationTotal = ShiftDurationTotal + CInt(dv.Item(0).Item("Duration"))
                OverTimeTotal1 = OverTimeTotal1 + CInt(dv.Item(0).Item("OverTime"))
                LateTotal = LateTotal + CInt(dv.Item(0).Item("LateBy"))
                ' Late and early counts are days with a positive value, while LateTotal above sums
                ' the minutes.
                If CInt(dv.Item(0).Item("LateBy")) > 0 Then WeeklyCountLateBy = WeeklyCountLateBy + 1
                If CInt(dv.Item(0).Item("EarlyBy")) > 0 Then WeeklyCountEarlyGoing = WeeklyCountEarlyGoing + 1
            End If

            dtStartdate = DateAdd(DateInterval.Day, 1, dtStartdate)
            i = i + 1
        End While
        ' Duration, overtime and late totals are in minutes and are formatted here once the whole
        ' period has been summed.
        OverTimeString = dateformat.ConvertMinuteToProperFormat(CInt(OverTimeTotal1))
        ShiftDurationString = dateformat.ConvertMinuteToProperFormat(CInt(ShiftDurationTotal))
        LateHrs = dateformat.ConvertMinuteToProperFormat(LateTotal)

        ' Presence, absence, weekly-off, holiday and leave counts are written as plain numbers,
        ' and durations in the formatted form.
        NewRow("LogRecords") = " Total Duration: " & ShiftDurationString & " Hrs. Total OT: " & OverTimeString & " Hrs. Present: " & Present & " Absent: " & Absent & " WeeklyOff: " & WeeklyOff & " Holidays: " & HolidayCount & " Leaves Taken: " & LeavesTaken & " Late By Hrs: " & LateHrs & " Late By Days: " & WeeklyCountLateBy & " Early going By Days: " & WeeklyCountEarlyGoing
        If AttendanceDetailsView.Count > 0 Then
            dsTarget.Tables("EmployeeAttendance").Rows.Add(NewRow)
        End If

    End Sub

    ''' <summary>
    ''' Builds the header of day labels in the Dates table: one column per date from fromdate to
    ''' Todate inclusive, all in a single row. DateDiff from the 1st to the 30th is 29, so columns
    ''' "1" to "30" are filled.
    ''' </summary>
    Private Sub getAttendanceDates(ByVal fromdate As Date, ByVal Todate As Date, ByRef dsTarget As DataSet)
        Dim dateTable As DataTable
        dateTable = New DataTable
        dateTable.TableName = "AttendanceDetails_Dates"

        dsTarget.Tables.Add(dateTable)
        Dim count As Integer = CInt(DateDiff(DateInterval.Day, fromdate, Todate))
        Dim i As Integer = 0
        Dim dtStartdate As Date = fromdate
        While (i <= count)

            If (dsTarget.Tables("Dates").Columns.Item(CStr(i + 1)) Is Nothing) Then
                dsTarget.Tables("Dates").Columns.Add(CStr(i + 1))
            End If
            Dim NewRow As DataRow
            ' The first date creates and adds the row; every later date writes into that same
            ' Rows(0), so the table never holds more than one label row.
            If dsTarget.Tables("Dates").Rows.Count <> 0 Then
                NewRow = dsTarget.Tables("Dates").Rows(0)
                ' Labels join the day of month and a weekday letter, so a Monday on the 5th reads
                ' "5 M"; the Monthly First In Report replaces this with the date in yyyy-MM-dd
                ' form.
                NewRow(CStr(i + 1)) = CStr(dtStartdate.Day) & " " & GetDayOfTheWeek(dtStartdate.DayOfWeek)
                If ReportType = "Monthly First In Report" Then
                    NewRow(CStr(i + 1)) = dtStartdate.ToString("yyyy-MM-dd")
                End If
                ' AcceptChanges marks the row's edits as committed, so the row keeps an unchanged
                ' state after each update.
                NewRow.AcceptChanges()
            Else
                NewRow = dsTarget.Tables("Dates").NewRow
                NewRow(CStr(i + 1)) = CStr(dtStartdate.Day) & " " & GetDayOfTheWeek(dtStartdate.DayOfWeek)
                If ReportType = "Monthly First In Report" Then
                    NewRow(CStr(i + 1)) = dtStartdate.ToString("yyyy-MM-dd")
                End If
                dsTarget.Tables("Dates").Rows.Add(NewRow)
            End If

            dtStartdate = DateAdd(DateInterval.Day, 1, dtStartdate)
            i = i + 1
        End While

    End Sub

    ''' <summary>
    ''' Maps a weekday number, 0 for Sunday through 6 for Saturday, to a short label; Thursday and
    ''' Saturday get two letters so they differ from Tuesday and Sunday. Any other number gives an
    ''' empty string.
    ''' </summary>
    Public Function GetDayOfTheWeek(ByVal Day As Integer) As String
        Select Case Day
            Case 0
                Return "S"
            Case 1
                Return "M"
            Case 2
                Return "T"
            Case 3
                Return "W"
            Case 4
                Return "Th"
            Case 5
                Return "F"
            Case 6 : Return "St"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Writes a CSV with one line per employee who has records: code, present days, one total per
    ''' leave type, weekly offs, holidays and absent days. EmployeeList only sets the loop count,
    ''' while objEmployeeList supplies the employee at the same index, so it needs at least as many
    ''' entries.
    ''' </summary>
    Public Sub ExportToExcelMonthlySummaryDetailsForSpine(ByVal EmployeeDataTable As DataTable, ByVal EmployeeList As ArrayList, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)

        Dim i As Integer = 0
        Dim dateFrmt As New Utilities.DateFormat
        Dim Str As String = ""
        Str = "Employee Code ,Present Days,"

        Dim leaveListArray As New ArrayList
        Dim empError As New Data.Common.ErrorObj()

        Dim LeaveTypeListValue As Integer = 0
        ' The leave type names become header columns in list order, and the same entries hold each
        ' employee's running totals, keeping header and values aligned.
        Manage.LeaveTypeManagement.GetLeaveTypeNamesList(leaveListArray, empError)
        While (leaveListArray.Count > LeaveTypeListValue)

            Str = Str & CType(leaveListArray(LeaveTypeListValue), Data.Common.RecordList).Name.ToString & ","
            LeaveTypeListValue = LeaveTypeListValue + 1
        End While

        Str = Str & "Weekly Off,Holiday,Absent Days" & vbCrLf

        While (i < EmployeeList.Count)
            LeaveTypeListValue = 0
            '---------------------------- Resetting the Leave Types values to zero for every employee
            While (leaveListArray.Count > LeaveTypeListValue)

                CType(leaveListArray(LeaveTypeListValue), Data.Common.RecordList).Valuename = CStr(0)
                LeaveTypeListValue = LeaveTypeListValue + 1
            End While
            '-----------------------------------------------------------------------------
            Dim WeeklyOff As Integer = 0
            Dim Present As Double = 0.0
            Dim Absent As Double = 0.0
            Dim WeeklyOffCount As Integer = 0
            Dim HolidayCount As Integer = 0
            Dim WeeklyOffPresent As Double = 0.0
            Dim HolidayPresent As Double = 0.0
            Dim fromDateTime As Date = CDate(FromDate)
            Dim AttendanceDetailsView = New DataView(EmployeeDataTable, "EmployeeId=" & CType(objEmployeeList.Item(i), Data.Master.Employee).EmployeeId, "", DataViewRowState.CurrentRows)
            ' Walks every date from FromDate to ToDate inclusive, comparing on the date part of
            ' the running value.
            While CDate(fromDateTime.ToString("yyyy-MM-dd")) <= CDate(ToDate)
                Dim dv As DataView = New DataView(AttendanceDetailsView.ToTable(), "AttendanceDate=#" & fromDateTime.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)

                If dv.Count = 1 Then
                    Present = Present + CDbl((dv.Item(0).Item("Present")))
                    Absent = Absent + CDbl((dv.Item(0).Item("Absent")))
                    WeeklyOffCount = WeeklyOffCount + CInt((dv.Item(0).Item("WeeklyOff")))
                    HolidayCount = HolidayCount + CInt((dv.Item(0).Item("Holiday")))

                    'To Calculate the no of days Present on Weekoff
                    If CDbl(dv.Item(0).Item("Present")) > 0.0 And CInt(dv.Item(0).Item("WeeklyOff")) > 0 Then
                        WeeklyOffPresent = WeeklyOffPresent + CDbl(dv.Item(0).Item("Present"))
                    End If
                    'To Calculate the no of days Present on Holiday
                    If CDbl(dv.Item(0).Item("Present")) > 0.0 And CInt(dv.Item(0).Item("Holiday")) > 0 Then
                        HolidayPresent = HolidayPresent + CDbl(dv.Item(0).Item("Present"))
                    End If
                    ' Leave duration goes to the first leave type whose Id equals the day's
                    ' LeaveTypeId; a day with an unknown id adds to none.
                    If CBool(dv.Item(0).Item("IsOnLeave")) = True Then
                        LeaveTypeListValue = 0
                        While (leaveListArray.Count > LeaveTypeListValue)

                            If CType(leaveListArray(LeaveTypeListValue), Data.Common.RecordList).Id = CInt(dv.Item(0).Item("LeaveTypeId")) Then
                                ' Valuename is kept as text, so each addition converts it to a
                                ' number, adds the duration and stores the result back as text;
                                ' "0" plus 0.5 gives "0.5".
                                CType(leaveListArray(LeaveTypeListValue), Data.Common.RecordList).Valuename = CStr(CDbl(CType(leaveListArray(LeaveTypeListValue), Data.Common.RecordList).Valuename) + CDbl(dv.Item(0).Item("LeaveDuration")))
                                Exit While
                            End If
                            LeaveTypeListValue = LeaveTypeListValue + 1
                        End While

                    End If


                End If

                fromDateTime = DateAdd(DateInterval.Day, 1, fromDateTime)

            End While
            ' Employees with no records produce no CSV line.
            If AttendanceDetailsView.Count > 0 Then
                ' Unless the include boxes are checked, presence on holidays and weekly offs is
                ' removed from present days; 22 present with 1 holiday-present and 2
                ' weekly-off-present gives 19.
                If Not chk_IncludeHPInPR.Checked Then
                    If HolidayPresent > 0.0 Then Present = Present - HolidayPresent
                End If
                If Not chk_IncludeWOPInPR.Checked Then
                    If WeeklyOffPresent > 0.0 Then Present = Present - WeeklyOffPresent
                End If
                ' Commas in the employee code become spaces so the code stays in one CSV field.
                Dim _EmployeeCode As String = CType(objEmployeeList.Item(i), Data.Master.Employee).EmployeeCode.ToString.Replace(",", " ")
                If chk_prefixZero.Checked Then
                    ' The digit count comes from the drp_NoofDigit text, which must parse as an
                    ' integer for the conversion to succeed.
                    Utilities.CommonFunctions.PrefixZeroInString(_EmployeeCode, CType(drp_NoofDigit.Text, Integer))
                End If
                Str = Str & _EmployeeCode & ","
                Str = Str & Present.ToString.Replace(",", " ") & ","
                LeaveTypeListValue = 0
                While (leaveListArray.Count > LeaveTypeListValue)
                    Str = Str & CType(leaveListArray.Item(LeaveTypeListValue), Data.Common.RecordList).Valuename & ","
                    LeaveTypeListValue = LeaveTypeListValue + 1
                End While
                Str = Str & WeeklyOffCount & ","

                Str = Str & HolidayCount & ","

                ' Present and Absent also have commas replaced, since some number formats use a
                ' comma as the decimal separator.
                Str = Str & Absent.ToString.Replace(",", " ") & "," & vbCrLf

                If Str <> "" Then
                    ' The line built so far ends in ",", vbCrLf; cutting from the last comma drops
                    ' that trailing comma and line break, and a fresh vbCrLf ends the line without
                    ' an empty field.
                    Str = Str.Remove(Str.LastIndexOf(",")) & vbCrLf
                End If
            End If

            i = i + 1
        End While
        ' The attachment header makes the browser save the text as MonthlySummaryCSVExport.csv,
        ' with a content type that spreadsheet programs open.
        Response.AddHeader("Content-Disposition", "attachment; filename=MonthlySummaryCSVExport.csv")
        Response.ContentType = "application/vnd.ms-excel"

        Response.Write(Str)
        Response.Flush()
        ' Ending the response stops the page from rendering its own markup after the CSV text.
        Response.End()
    End Sub

End Class
