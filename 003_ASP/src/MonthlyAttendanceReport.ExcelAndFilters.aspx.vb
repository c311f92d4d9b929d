' Builds the monthly attendance report page's exports and filter inputs: a CSV monthly summary
' written straight to the response, a rendered ReportViewer file download, DataView filter
' expressions for employees and date ranges, and the loaders that fill the dropdowns and lists
' those filters read. The filter builder reads the controls the loaders fill, so the loaders must
' have run before a filter is built. For example, the category "All" entry with Id 0 is what the
' filter treats as no category restriction. Both export methods call Response.End, so nothing
' later in the page lifecycle runs for that request. WeekDays splits a date span into per-month,
' Sunday-to-Saturday week ranges.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports Microsoft.Reporting.WebForms
Imports System.DateTime

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState

Imports System.Web.UI.WebControls.WebControl
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data

Imports System.Web.UI.WebControls.Expressions
Imports System.Web.Services
Imports System.Web.Script.Services

Imports Utilities
Imports DataControl

Partial Public Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes one CSV row per employee that sums the day rows in EmployeeDataTable from FromDate to
    ''' ToDate. The loop runs over EmployeeList.Count but reads each employee from objEmployeeList
    ''' at the same index, so both lists must match in length and order. FromDate and ToDate must be
    ''' strings CDate can parse.
    ''' </summary>
    Public Sub ExportToExcelMonthlySummaryDetails(ByVal EmployeeDataTable As DataTable, ByVal EmployeeList As ArrayList, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        Dim index As Integer = 0
        Dim objDateFormat As DateFormat = New DateFormat
        Dim csvStr As String = ""
        ' The fixed columns come first, then one column per leave type in the order
        ' GetLeaveTypeNamesList returns, then the fixed trailing columns. Each row writes its
        ' leave values in that same list order, so the header and the rows line up.
        csvStr = "Employee Code ,Present Days,Absent Days ,Normal Working Hours, OT Hours , OT Days ,"
        Dim objLeaveTypeList As ArrayList = New ArrayList
        Dim objError As New ErrorObj
        Dim leaveCount As Integer
        LeaveTypeManagement.GetLeaveTypeNamesList(objLeaveTypeList, objError)
        While objLeaveTypeList.Count > leaveCount
            csvStr = csvStr & CType(objLeaveTypeList(leaveCount), RecordList).Name.ToString & ","
            leaveCount = leaveCount + 1
        End While
        csvStr = csvStr & "Total Leave,Late Coming Days,Late Coming Hours, Early Going Days , Early Going Hours ,Weekly Off , Weekly Off Present ,Holiday,Holiday Present" & vbCrLf

        While index < EmployeeList.Count
            ' objLeaveTypeList is reused as the per-employee accumulator. Each RecordList's
            ' Valuename holds this employee's running total for that leave type, so it is zeroed
            ' here or the previous employee's totals would carry over.
            leaveCount = 0
            While objLeaveTypeList.Count > leaveCount
                CType(objLeaveTypeList(leaveCount), Data.Common.RecordList).Valuename = 0
                leaveCount = leaveCount + 1
            End While
            Dim PresentCount As Integer = 0
            Dim PresentDays As Double = 0
            Dim AbsentDays As Double = 0
            Dim LeaveDays As Double = 0
            Dim WeeklyOffDays As Integer = 0
            Dim HolidayDays As Integer = 0
            Dim WeeklyOffPresent As Double = 0
            Dim HolidayOffPresent As Double = 0
            Dim LeaveNotification As Double = 0
            Dim LateDays As Integer = 0
            Dim EarlyDays As Integer = 0
            Dim LateHours As Integer = 0
            Dim EarlyHours As Integer = 0
            Dim OTHours As Integer = 0
            Dim OTDays As Integer = 0
            Dim TotalDuration As Integer = 0
            Dim tempFromDate As DateTime = CDate(FromDate)
            ' Narrows the table to this employee's rows once. Each per-day view below is built
            ' from a copy of this view made by ToTable.
            Dim tempEmployeeTable As DataView = New DataView(EmployeeDataTable, "EmployeeId=" & CType(objEmployeeList(index), Employee).EmployeeId, "", DataViewRowState.CurrentRows)
            ' Walks every calendar day from FromDate to ToDate inclusive. Formatting tempFromDate
            ' drops its time part, so the comparison is by date only.
            While CDate(tempFromDate.ToString("yyyy-MM-dd")) <= CDate(ToDate)
                ' The # delimiters make the DataView filter compare AttendanceDate as a date
                ' literal in yyyy-MM-dd form.
                Dim tempAttendanceList As DataView = New DataView(tempEmployeeTable.ToTable, "AttendanceDate=#" & tempFromDate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                ' A day counts only when exactly one row matches. Days with no row or with
                ' duplicate rows add nothing to any total.
                If tempAttendanceList.Count = 1 Then
                    ' Present, Absent and LeaveDuration are summed as Double so fractional days
                    ' add up; for example, two half-present days give PresentDays 1.
                    PresentDays = PresentDays + CDbl(tempAttendanceList(0).Item("Present"))
                    AbsentDays = AbsentDays + CDbl(tempAttendanceList(0).Item("Absent"))
                    WeeklyOffDays = WeeklyOffDays + CInt(tempAttendanceList(0).Item("WeeklyOff"))
                    LeaveDays = LeaveDays + CDbl(tempAttendanceList(0).Item("LeaveDuration"))
                    HolidayDays = HolidayDays + CInt(tempAttendanceList(0).Item("Holiday"))
                    ' A weekly-off day that also has a Present value adds that value here as well
                    ' as to PresentDays, so 0.5 present on a weekly off adds 0.5 to
                    ' WeeklyOffPresent.
                    If CDbl(tempAttendanceList(0).Item("Present")) > 0 And CInt(tempAttendanceList(0).Item("WeeklyOff")) > 0 Then
                        WeeklyOffPresent = WeeklyOffPresent + CDbl(tempAttendanceList(0).Item("Present"))
                    End If
                    If CDbl(tempAttendanceList(0).Item("Present")) > 0 And CInt(tempAttendanceList(0).Item("Holiday")) > 0 Then
                        HolidayOffPresent = HolidayOffPresent + CDbl(tempAttendanceList(0).Item("Present"))
                    End If
                    ' A leave day's duration is added to the leave type whose Id equals
                    ' LeaveTypeId. If no type matches, the duration still reaches
                    ' LeaveNotification, which becomes the Total Leave column.
                    If CBool(tempAttendanceList(0).Item("IsOnLeave")) Then
                        leaveCount = 0
                        While objLeaveTypeList.Count > leaveCount
                            If CType(objLeaveTypeList(leaveCount), Data.Common.RecordList).Id = CInt(tempAttendanceList(0).Item("LeaveTypeId")) Then
                                ' Valuename is text, so the running total is converted to Double,
                                ' increased and stored back as a string; for example, "0" plus 0.5
                                ' becomes "0.5".
                                CType(objLeaveTypeList(leaveCount), Data.Common.RecordList).Valuename = CStr(CType(CType(objLeaveTypeList(leaveCount), Data.Common.RecordList).Valuename, Double) + CDbl(tempAttendanceList(0).Item("LeaveDuration")))
                                Exit While
                            End If
                            leaveCount = leaveCount + 1
                        End While
                        LeaveNotification = LeaveNotification + CDbl(tempAttendanceList(0).Item("LeaveDuration"))

                    End If
                    ' LateBy, EarlyBy, OverTime and Duration are summed as whole numbers and later
                    ' formatted by ConvertMinuteToProperFormat. Each positive LateBy, EarlyBy or
                    ' OverTime value also counts one day.
                    If CInt(tempAttendanceList(0).Item("LateBy")) > 0 Then
                        LateDays = LateDays + 1
                        LateHours = LateHours + CInt(tempAttendanceList(0).Item("LateBy"))
                    End If
                    If CInt(tempAttendanceList(0).Item("EarlyBy")) > 0 Then
                        EarlyDays = EarlyDays + 1
                        EarlyHours = EarlyHours + CInt(tempAttendanceList(0).Item("EarlyBy"))
                    End If
                    If CInt(tempAttendanceList(0).Item("OverTime")) > 0 Then
                        OTHours = OTHours + CInt(tempAttendanceList(0).Item("OverTime"))
                        OTDays = OTDays + 1
                    End If
                    If CInt(tempAttendanceList(0).Item("Duration")) > 0 Then
                        TotalDuration = TotalDuration + CInt(tempAttendanceList(0).Item("Duration"))

                    End If
                End If
                tempFromDate = DateAdd(DateInterval.Day, 1, tempFromDate)
            End While
            ' Employees with no rows at all in the table get no CSV line, even though they are in
            ' the employee list.
            If tempEmployeeTable.Count > 0 Then
                ' Commas become spaces because the row is split on commas. The same replacement is
                ' applied to numeric fields whose text could contain a comma as a decimal
                ' separator.
                Dim empcode As String = CType(objEmployeeList(index), Employee).EmployeeCode.ToString.Replace(",", " ")
                ' With the prefix option on, the code is padded using the digit count chosen in
                ' drp_NoofDigit, which LoadNoOfDigit fills with 0 to 15.
                If chk_prefixZero.Checked = True Then
                    CommonFunctions.PrefixZeroInString(empcode, CInt(drp_NoofDigit.Text))
                End If
                csvStr = csvStr & empcode & ","
                csvStr = csvStr & PresentDays.ToString.Replace(",", " ") & ","
                csvStr = csvStr & AbsentDays.ToString.Replace(",", " ") & ","
                ' Each colon in the formatted minutes is replaced with " Hours " and " Mins" is
                ' appended, so a formatted value of the form a:b reads as "a Hours b Mins".
                csvStr = csvStr & objDateFormat.ConvertMinuteToProperFormat(TotalDuration).Replace(":", " Hours ") & " Mins,"
                csvStr = csvStr & objDateFormat.ConvertMinuteToProperFormat(OTHours).Replace(":", " Hours ") & " Mins,"
                csvStr = csvStr & OTDays & ","
                leaveCount = 0
                While objLeaveTypeList.Count > leaveCount
                    csvStr = csvStr & CType(objLeaveTypeList(leaveCount), Data.Common.RecordList).Valuename & ","
                    leaveCount = leaveCount + 1
                End While
                csvStr = csvStr & LeaveNotification & ","
                csvStr = csvStr & LateDays & ","
                csvStr = csvStr & objDateFormat.ConvertMinuteToProperFormat(LateHours).Replace(":", " Hours ") & " Mins,"
                csvStr = csvStr & EarlyDays & ","
                csvStr = csvStr & objDateFormat.ConvertMinuteToProperFormat(EarlyHours).Replace(":", " Hours ") & " Mins,"
                csvStr = csvStr & WeeklyOffDays & ","
                csvStr = csvStr & WeeklyOffPresent & ","
                csvStr = csvStr & HolidayDays & ","
                ' The row ends in a comma and a line break. The next step cuts from that last
                ' comma, removing both, and then adds the line break back. The header means csvStr
                ' is never empty at this point.
                csvStr = csvStr & HolidayOffPresent & "," & vbCrLf
                If csvStr <> "" Then
                    csvStr = csvStr.Remove(csvStr.LastIndexOf(",")) + vbCrLf
                End If

            End If

            index = index + 1
        End While
        ' The CSV text is sent as an attachment with the Excel MIME type. Response.End then stops
        ' all further processing of the request.
        Response.AddHeader("Content-Disposition", "attachment; filename=MonthlySummaryDetails.csv")
        Response.ContentType = "application/vnd.ms-excel"
        Response.Write(csvStr)
        Response.Flush()
        Response.End()
    End Sub

    'this function return filterExpression for Employee and Sequence and true . and if department or company is selected
    'then it will add those expression and also return true
    'if department is check(filter) then return false if Department list.selectedvalu="" otherwise return true
    'if company is check(filter) then return false if company list.selectedvalu="" otherwise return true
    'if company is check(filter) and it's list table's row count is 0 then also return false
    Private Function GetFilterExpressionForEmployeeArrayList(ByRef FilterExpression As String) As Boolean
        ' Every clause ends with " and " so any mix of clauses can be chained. The final
        ' EmployeeId>0 closes the chain and keeps the expression valid when no filter is chosen.
        FilterExpression = ""
        If chk_FilterEmployee.Checked = True Then
            If chk_Exact.Checked = True Then
                If txt_EmployeeCode.Text <> "" Then
                    ' Single quotes are doubled so a value containing an apostrophe stays inside
                    ' the DataView string literal.
                    FilterExpression = FilterExpression & " EmployeeCode='" & txt_EmployeeCode.Text.Replace("'", "''") & "' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName='" & txt_EmployeeName.Text.Replace("'", "''") & "' and "
                End If
            Else
                ' Without the exact option, code and name match as substrings through Like with %
                ' on both sides; for example, "12" matches the codes 012 and 1201.
                If txt_EmployeeCode.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeCode Like '%" & txt_EmployeeCode.Text.Replace("'", "''") & "%' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName Like '%" & txt_EmployeeName.Text.Replace("'", "''") & "%' and "
                End If
            End If

            ' SelectedValue is compared with the "All" entry the loaders add first, and the clause
            ' uses the dropdown's Text. For these lists, filled with plain strings, text and value
            ' are the same.
            If drp_EmployeeDesignation.SelectedValue() <> "All" Then
                FilterExpression = FilterExpression & " Designation Like '%" & drp_EmployeeDesignation.Text.Replace("'", "''") & "%' and "
            End If
            If drp_EmployeeLocation.SelectedValue() <> "All" Then
                FilterExpression = FilterExpression & " Location Like '%" & drp_EmployeeLocation.Text.Replace("'", "''") & "%' and "
            End If
            If drp_EmployeeType.SelectedValue() <> "All" Then
                FilterExpression = FilterExpression & " EmployementType Like '%" & drp_EmployeeType.Text.Replace("'", "''") & "%' and "
            End If
            ' Category uses "0" as its no-filter value, which matches the Id 0 "All" entry that
            ' LoadCategory puts in the list.
            If drp_EmployeeCategory.SelectedValue() <> "0" Then
                FilterExpression = FilterExpression & " CategoryId=" & drp_EmployeeCategory.SelectedValue & " and "
            End If
        End If

        If chk_FilterDepartment.Checked = True Then
            If Lst_FilterDepartment.Rows <> 0 Then
                Dim DepartmentIdList As String = ""
                ' Selected Ids are joined with trailing commas, and the last comma is then
                ' trimmed; for example, Ids 3 and 7 give "DepartmentId In(3,7) and ".
                For Each ListItem As ListItem In Lst_FilterDepartment.Items
                    If ListItem.Selected = True Then
                        DepartmentIdList = DepartmentIdList + ListItem.Value & ","
                    End If
                Next
                ' When select-all is chosen, no department clause is added, so every department
                ' passes whatever items are selected.
                If rdo_SelectAllDepartment.Checked = False Then
                    If DepartmentIdList <> "" Then
                        DepartmentIdList = DepartmentIdList.Substring(0, DepartmentIdList.Length - 1)
                        FilterExpression = FilterExpression & " DepartmentId In(" & DepartmentIdList & ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Department.")
                        Return False
                    End If
                End If
            End If
        End If
        If chk_FilterCompany.Checked = True Then
            If Lst_FilterCompany.Rows <> 0 Then
                Dim companyIdList As String = ""
                Dim i As Integer = 0
                For Each ListItem As ListItem In Lst_FilterCompany.Items
                    If ListItem.Selected = True Then
                        companyIdList = companyIdList + ListItem.Value & ","
                    End If
                Next
                If rdo_SelectAllCompany.Checked = False Then
                    If companyIdList <> "" Then
                        companyIdList = companyIdList.Substring(0, companyIdList.Length - 1)
                        FilterExpression = FilterExpression & " CompanyId In(" & companyIdList & ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Company.")
                        Return False
                    End If
                End If
            Else
                DisplayMessageBox("Please select Atleast One Company.")
                Return False
            End If
        End If

        FilterExpression = FilterExpression & " EmployeeId>0"
        Return True
    End Function
    ''' <summary>
    ''' Appends a clause that keeps records whose FromDate–ToDate period overlaps the requested
    ''' range. The incoming expression must be non-empty, because the new clause is joined to it
    ''' with " and ".
    ''' </summary>
    Public Function DatewiseFilterExpressionwithFromDateAndTodate(ByVal FilterExpression As String, ByVal FromDate As Date, ByVal ToDate As Date) As String
        ' Strings in yyyy-MM-dd form sort in date order, so this string comparison works as a date
        ' check. The message is only shown; the expression is still built and returned.
        If FromDate.ToString("yyyy-MM-dd") > ToDate.ToString("yyyy-MM-dd") Then
            DisplayMessageBox("FromDate should Be less than ToDate")
        End If
        ' There are three alternatives: the record starts inside the range, ends inside it, or
        ' covers all of it. For a range of 1–15 March, a record of 10–25 March matches the first,
        ' 20 February–5 March the second, and 20 February–30 April the third.
        FilterExpression = FilterExpression & " and ((FromDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression = FilterExpression & " FromDate <= #" & ToDate.ToString("yyyy-MM-dd") & "#) or "
        FilterExpression = FilterExpression & " (ToDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression = FilterExpression & " ToDate <= #" & ToDate.ToString("yyyy-MM-dd") & "# ) or "
        FilterExpression = FilterExpression & " (FromDate <= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression = FilterExpression & " ToDate >= #" & ToDate.ToString("yyyy-MM-dd") & "# ))"
        Return FilterExpression
    End Function
    Public Sub LoadNoOfDigit()
        ' The counts 0 to 15 are added as text, and the export reads the chosen one with
        ' CInt(drp_NoofDigit.Text). Items are appended without clearing the list first.
        Dim NoofDigit() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15"}
        For Each digit As String In NoofDigit
            drp_NoofDigit.Items.Add(digit)
        Next
    End Sub 'LoadNoOfDigit
    Public Sub SetDateForMonthlyAttendanceReport()
        Dim AttendanceYearStartDate As String = CType(Session("MasterSettings"), Data.Admin.MasterSettings).AttendanceYearStartDate
        Dim AttendanceMonthStartDate As String = Now.Month
        Dim AttendanceMonthStartyear As String = Now.Year
        ' The period starts on the AttendanceYearStartDate day of the current month, or on its last
        ' day if the month is shorter, and ends the day before that day next month. A start day of
        ' 21 in March gives 21 March to 20 April; a start day of 1 gives the calendar month.
        Dim ModifiedAttendanceDate As String = AttendanceMonthStartyear & "-" & AttendanceMonthStartDate & "-" & Math.Min(CInt(AttendanceYearStartDate), DateTime.DaysInMonth(CInt(AttendanceMonthStartyear), CInt(AttendanceMonthStartDate)))
        Dim FromDate As Date
        Dim ToDAte As Date
        ' The year-month-day string is converted to a Date implicitly. The period end is one month
        ' later minus one day.
        FromDate = ModifiedAttendanceDate
        ToDAte = DateAdd(DateInterval.Month, 1, FromDate)
        ToDAte = DateAdd(DateInterval.Day, -1, ToDAte)

        ' The day dropdown gets the configured start day as stored, while all three to-date
        ' dropdowns come from the computed end date.
        Drp_FromDateDD.SelectedValue = AttendanceYearStartDate
        Drp_FromDateMM.SelectedValue = AttendanceMonthStartDate
        Drp_FromDateYYYY.SelectedValue = AttendanceMonthStartyear
        Dim AttendanceToDateDay As String = ToDAte.Day
        Dim AttendanceToDateMonth As String = ToDAte.Month
        Dim AttendanceToDateyear As String = ToDAte.Year

        Drp_ToDateDD.SelectedValue = AttendanceToDateDay
        Drp_ToDateMM.SelectedValue = AttendanceToDateMonth
        Drp_ToDateYYYY.SelectedValue = AttendanceToDateyear
    End Sub
    ''' <summary>
    ''' Rebuilds the period from the selected year and month plus the configured start day, without
    ''' reading the day dropdown. If the parts do not form a valid date, the exception is caught and
    ''' FromDate and Todate keep the values passed in.
    ''' </summary>
    Private Sub LoadMothlyStatusFromAndToDate(ByRef FromDate As Date, ByRef Todate As Date)

        Try
            FromDate = Drp_FromDateYYYY.SelectedValue() & "-" & Drp_FromDateMM.SelectedValue() & "-" & CType(Session("MasterSettings"), Data.Admin.MasterSettings).AttendanceYearStartDate
            Todate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, FromDate))
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A non-empty message is shown in lblStatus as HTML with a bold Error prefix; an empty message
    ''' clears the label.
    ''' </summary>
    Public Sub DisplayMessageBox(ByVal message As String)
        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" & message
        Else
            lblStatus.Text = message.ToString
        End If
    End Sub

    ''' <summary>
    ''' Renders ReportViewer1's local report in the format of the first radio item if it is
    ''' selected, otherwise the second, and sends the bytes as a download. Render fills MimeType and
    ''' extension, which then set the content type and file extension.
    ''' </summary>
    Private Sub GeneratePDFReport()
        lblStatus.Text = ""
        Dim warnings() As Microsoft.Reporting.WebForms.Warning = Nothing
        Dim streamids() As String = Nothing
        Dim MimeType As String = ""
        Dim encoding As String = ""
        Dim extension As String = ""

        Dim exportFormat As String = ""

        If rbtn_FileFormat.Items(0).Selected = True Then
            exportFormat = rbtn_FileFormat.Items(0).Value.ToString()
        Else
            exportFormat = rbtn_FileFormat.Items(1).Value.ToString()
        End If
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render(exportFormat, Nothing, MimeType, encoding, extension, streamids, warnings)
        lblStatus.Text = ""
        Response.Buffer = True
        Response.Clear()
        Response.ContentType = MimeType
        ' The two named report types use ReportType as the file name; every other type uses
        ' ReportProtoType.Title.
        If ReportType = "Monthly First In Report" Then
            Response.AddHeader("content-disposition", "attachment; filename=" & ReportType & "." + extension)
        ElseIf ReportType = "Late+Early Muster Detail" Then
            Response.AddHeader("content-disposition", "attachment; filename=" & ReportType & "." + extension)
        Else
            Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." + extension)
        End If
        Response.BinaryWrite(bytes)
        Response.Flush()

        Response.End()


    End Sub
    Private Sub LoadDateInToDateDrp()
        ' Fills the to-date year, month and day dropdowns through CommonFunctions.LoadCalender.
        ' These items must exist before SetDateForMonthlyAttendanceReport sets SelectedValue on
        ' them.
        CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
    End Sub
    Private Sub LoadReportType(ByVal objDrp As DropDownList)
        Dim indexCount As Integer = 0
        Dim reportNameList() As String
        Try
            ' "Monthly CSV Export" gets 15 entries, with "Custom CSV Export" in place of "CSV
            ' Export" and Form13 included. "Form13 Report" gets 15 entries with "CSV Export" and
            ' Form13. Any other name gets 14 entries without Form13.
            If Request.QueryString("ReportName").ToString() = "Monthly CSV Export" Then
                reportNameList = New String(14) {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "Custom CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Form13 Report", "Detailed Work Duration(Four Punch)"}
            ElseIf Request.QueryString("ReportName").ToString() <> "Form13 Report" Then
                reportNameList = New String(13) {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Detailed Work Duration(Four Punch)"}
            Else
                reportNameList = New String(14) {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Form13 Report", "Detailed Work Duration(Four Punch)"}
            End If
        Catch ex As Exception
            ' When ReportName is absent, QueryString returns Nothing and ToString throws, so this
            ' fallback gives the 14-entry list.
            reportNameList = New String(13) {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Detailed Work Duration(Four Punch)"}
        End Try

        objDrp.DataSource = reportNameList
        objDrp.DataBind()
    End Sub
    Private Sub LoadDepartment()
        Dim objDepartmentList As New ArrayList

        ' Uses the page-level objError, and on any error message the list stays unbound. The
        ' values are department Ids, which the filter builder joins into DepartmentId In(...).
        DepartmentManagement.GetDepartmentNamesList(objDepartmentList, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If

        If objDepartmentList.Count() > 0 Then
            Lst_FilterDepartment.DataSource = objDepartmentList
            Lst_FilterDepartment.DataValueField = "Id"
            Lst_FilterDepartment.DataTextField = "Name"
            Lst_FilterDepartment.DataBind()
        End If
    End Sub

    Private Sub LoadCompany()
        Dim objCompanyList As New ArrayList
        Dim objCompany As New RecordList
        ' The logged-in user's AccessInvisible and CompanyIdList from session are passed to the
        ' lookup, so the companies offered depend on that user. Their Ids become the CompanyId
        ' In(...) values.
        CompanyManagement.GetCompanyNamesList(objCompanyList, CType(Session("LoginUser"), Data.Admin.User).AccessInvisible, CType(Session("LoginUser"), Data.Admin.User).CompanyIdList, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If

        If objCompanyList.Count() > 0 Then
            Lst_FilterCompany.DataSource = objCompanyList
            Lst_FilterCompany.DataValueField = "Id"
            Lst_FilterCompany.DataTextField = "Name"
            Lst_FilterCompany.DataBind()
        End If

    End Sub

    Private Sub LoadDesignation()
        Dim objError As New ErrorObj
        Dim objDesignation As New ArrayList

        EmployeeManagement.GetDesignationFromEmployee(objDesignation, objError)

        If objError.Message = "" Then
            If objDesignation.Count > 0 Then
                drp_EmployeeDesignation.DataSource = objDesignation
                ' Items are added one by one with "All" first, and the filter builder treats "All"
                ' as no designation filter.
                drp_EmployeeDesignation.Items.Add("All")
                For Each Designation As String In objDesignation
                    drp_EmployeeDesignation.Items.Add(Designation)
                Next
            End If
        End If
    End Sub
    Private Sub LoadLocation()
        ' Resets the shared objError before the lookup so an earlier error message cannot stop
        ' this load.
        objError = New ErrorObj
        Dim objLocation As New ArrayList

        EmployeeManagement.GetLocationFromEmployee(objLocation, objError)

        If objError.Message <> "" Then
            Exit Sub
        Else
            If objLocation.Count > 0 Then
                drp_EmployeeLocation.DataSource = objLocation
                ' "All" goes first, and the filter builder treats it as no location filter.
                drp_EmployeeLocation.Items.Add("All")
                For Each Location As String In objLocation
                    drp_EmployeeLocation.Items.Add(Location)
                Next
            End If

        End If


    End Sub
    Private Sub LoadCategory()
        objError = New ErrorObj
        Dim objCategory As New ArrayList
        Dim obj As New RecordList
        ' A RecordList with Id 0 and Name "All" is added before the lookup runs. The filter
        ' builder skips the category clause when "0" is selected.
        obj.Id = 0
        obj.Name = "All"
        objCategory.Add(obj)
        CategoryManagement.GetCategoryNamesList(objCategory, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If


        If objCategory.Count() > 0 Then

            drp_EmployeeCategory.DataSource = objCategory
            drp_EmployeeCategory.DataValueField = "Id"
            drp_EmployeeCategory.DataTextField = "Name"

            drp_EmployeeCategory.DataBind()

        End If
    End Sub
    Private Sub LoadEmployeeType()
        Dim objError As New ErrorObj
        Dim objEmployeeType As New ArrayList

        EmployeeManagement.GetEmployeementTypeFromEmployee(objEmployeeType, objError)

        If objError.Message = "" Then
            If objEmployeeType.Count > 0 Then
                drp_EmployeeType.DataSource = objEmployeeType
                ' "All" goes first, and the filter builder treats it as no employment type filter.
                drp_EmployeeType.Items.Add("All")
                For Each EmployementType As String In objEmployeeType
                    drp_EmployeeType.Items.Add(EmployementType)
                Next
            End If

        End If
    End Sub

    Private Sub LoadDateInFromDateDrp()
        CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub
    ''' <summary>
    ''' Splits startDate to endDate into Sunday-to-Saturday weeks that never cross a month boundary,
    ''' numbered from 1 within each month. If a month's 1st is a Friday, week 1 is the 1st–2nd and
    ''' week 2 the 3rd–9th. A month whose last day is a Sunday ends with a one-day week.
    ''' </summary>
    Public Function WeekDays(startDate As DateTime, endDate As DateTime) As List(Of WeekRange)

        Dim dateProcess = startDate
        Dim tempDate = startDate
        Dim startWeek = tempDate
        Dim endWeek = endDate
        Dim Weeks As New List(Of WeekRange)()
        Dim weekInfo As New WeekRange
        ' Year*12+Month turns a date into a month count so months compare across years; December
        ' of one year is less than January of the next.
        While (dateProcess.Year * 12 + dateProcess.Month) <= (endDate.Year * 12 + endDate.Month) AndAlso _
        tempDate <= endDate
            Dim weekNo = 0
            ' Emits weeks while tempDate stays in the month being processed; weekNo restarts at 1
            ' for each month.
            While dateProcess.Month = tempDate.Month AndAlso _
            tempDate <= endDate
                weekNo = weekNo + 1

                ' DayOfWeek is 0 for Sunday, so these give the Sunday on or before tempDate and
                ' the Saturday on or after it.
                startWeek = tempDate.AddDays(-CType(tempDate.DayOfWeek, Integer))
                endWeek = tempDate.AddDays(6 - CType(tempDate.DayOfWeek, Integer))

                ' Check Month
                If startWeek.Date < tempDate Then
                    ' A week that starts in the previous month is cut to begin at tempDate.
                    If Not startWeek.Date.Month = tempDate.Month Then
                        startWeek = New DateTime(tempDate.Year, tempDate.Month, tempDate.Day)
                    End If

                End If
                If endWeek.Date > tempDate Then
                    ' A week that runs into the next month is cut to this month's last day. The
                    ' first of the next month minus its Day, which is 1, gives that last day.
                    If Not endWeek.Date.Month = tempDate.Month Then
                        Dim m As New DateTime(tempDate.Year, tempDate.Month, 1)
                        m = m.AddMonths(1)
                        endWeek = (m.AddDays(-m.Day))
                    End If
                End If

                ' A week that ends past endDate keeps endWeek's year and month and takes endDate's
                ' day number. With endDate on the 20th and the Saturday on the 23rd, the week ends
                ' on the 20th.
                If endWeek.Date > endDate Then
                    endWeek = New DateTime(endWeek.Year, endWeek.Month, endDate.Day)
                End If
                weekInfo = New WeekRange()
                weekInfo.StartDate = startWeek
                weekInfo.EndDate = endWeek
                weekInfo.Range = startWeek.Date.ToShortDateString() & "-" & endWeek.Date.ToShortDateString()
                weekInfo.Month = tempDate.Month
                weekInfo.Year = tempDate.Year
                weekInfo.Week = weekNo
                Weeks.Add(weekInfo)

                ' The next week starts the day after this one ends. Once that day falls in the
                ' next month or past endDate, the inner loop stops.
                tempDate = endWeek.AddDays(1)
            End While
            ' dateProcess moves on one month. The outer loop ends when it passes endDate's month
            ' or tempDate passes endDate.
            dateProcess = dateProcess.AddMonths(1)
        End While
        Return Weeks
    End Function

End Class 'Reports_MonthlyAttendanceReport
