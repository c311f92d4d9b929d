' Builds a daily attendance report page where a signed-in user picks a date range, employee,
' company, department, shift and status filters, and a report layout, then downloads the result.
' On the first request, Page_Load checks the session token, the licence limits and the user's
' permission, then fills every filter control. The Generate button runs DoReportProcess, which
' does the following in order. It builds an employee filter and fetches the matching employees. It
' recalculates their attendance and then prefixes a shift/status filter. It hands everything to
' Generate_Daily_Attendence, which loads the attendance rows into ObjSourceDataset and runs one of
' three row builders per employee. Finally it renders an RDLC report through a fresh ReportViewer,
' or writes a CSV. The fields ReportType, IsShortWorkedReport and ObjSourceDataset carry state
' between these steps within a single request only, because ASP.NET creates a new page instance
' per request.
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Report
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Manage
Imports Microsoft.Reporting.WebForms
Partial Public Class Reports_DailyAttendanceReport
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared error holder. DoReportProcess, LoadCategory and LoadLocation replace it with a new
    ''' instance; LoadDepartment, LoadCompany and LoadShift read whatever message it already holds.
    ''' </summary>
    Dim objError As New ErrorObj
    ''' <summary>
    ''' Set from the report type drop-down inside Generate_Daily_Attendence. GetReportDetails reads
    ''' it afterwards to append the type in brackets to the printed report name.
    ''' </summary>
    Dim ReportType As String
    ''' <summary>
    ''' Reset at the start of each run and switched on only when the "Short Worked" status is
    ''' chosen. Calculate_Daily_Attendance reads it to apply a second per-row shift-length check.
    ''' </summary>
    Dim IsShortWorkedReport As Boolean = False
    ''' <summary>
    ''' Filled by LoadReportData with the attendance rows for the whole run; every per-employee row
    ''' builder then filters it by EmployeeId and date.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet
#Region "Page Load"
    ''' <summary>
    ''' Each request must carry a session token equal to the AuthToken cookie. A missing or
    ''' different token redirects to the logout page, and Response.Redirect ends the response, so
    ''' nothing below runs in that case.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Session("AuthToken") Is Nothing AndAlso Not Request.Cookies("AuthToken") Is Nothing Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' With no logged-in user the page writes a script that sends the parent window, not this
        ' frame, back to the start page.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Licence and permission checks and all list loading happen only on the first request;
            ' postbacks rely on view state to keep the lists and selections.
            If Not Me.IsPostBack Then
                CheckLicenseKeyLimit()
                CheckPermission()
                ' The day, month and year lists must be filled before the selected values are set
                ' further down, so those values can be matched to existing items.
                LoadDateInFromDateDrp()
                LoadDateInToDateDrp()
                LoadReportType()
                ' LoadReportType leaves its last entry selected, so the default is forced back to
                ' the basic layout here.
                drp_ReportType.Text = "Basic Report"
                LoadSelectStatus()
                LoadCompany()
                LoadDepartment()
                LoadCategory()
                LoadEmployeeType()
                LoadShift()
                LoadDesignation()
                LoadLocation()
                ' Both date pickers start on today's day, month and year, giving a one-day range
                ' by default.
                Drp_FromDateDD.SelectedValue = Now.Date.Day
                Drp_FromDateMM.SelectedValue = Now.Date.Month
                Drp_FromDateYYYY.SelectedValue = Now.Date.Year
                Drp_ToDateDD.SelectedValue = Now.Date.Day
                Drp_ToDateMM.SelectedValue = Now.Date.Month
                Drp_ToDateYYYY.SelectedValue = Now.Date.Year
                ' Id=1 in the query string switches to the employee-wise layout. The report type
                ' is locked because Generate_Daily_Attendence picks the employee-wise RDLC by
                ' Title before it looks at the type.
                Select Case Request.QueryString("Id")
                    Case "1"
                        ReportProtoType.Title = "Employee Wise Attendance Report"
                        drp_ReportType.Enabled = False

                End Select

            End If
        End If
    End Sub
    ''' <summary>
    ''' Enforces licence limits from the MasterSettings object kept in session. With neither a valid
    ''' nor a trial licence, the check fails if the expiry has passed or there are more than 5
    ''' devices or 200 employees. With a trial licence, only the 5-device and 200-employee caps
    ''' apply. With a valid licence, the device and employee limits stored in the settings apply,
    ''' unless the device count is 990 or more, which skips the check. Any failure redirects to the
    ''' violation page.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()
        Dim NoOfEmployee As Integer = 0
        Dim NoOfDevices As Integer = 0
        Dim objError As New ErrorObj
        EmployeeManagement.getEmployeeAndDeviceCount(NoOfEmployee, NoOfDevices, objError)
        If Not CType(Session("MasterSettings"), MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), MasterSettings).IsTrialLicense Then
            Dim ExpiryDate As Date = CType(Session("MasterSettings"), MasterSettings).ExpiryDate
            ' Expiry is compared as yyyy-MM-dd strings. Because the fields are zero-padded and run
            ' from most to least significant, string order matches date order.
            If CDate(ExpiryDate).ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd") Or NoOfDevices > 5 Or NoOfEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Not CType(Session("MasterSettings"), MasterSettings).IsValidLicense And CType(Session("MasterSettings"), MasterSettings).IsTrialLicense Then
            If NoOfDevices > 5 Or NoOfEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            If NoOfDevices < 990 Then
                If NoOfDevices > CType(Session("MasterSettings"), MasterSettings).LDevices Or NoOfEmployee > CType(Session("MasterSettings"), MasterSettings).LEmployees Then
                    Response.Redirect("~/LicenseKeyViolation.aspx")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Report generation requires the "GenerateReports" entry in the signed-in user's permission
    ''' list; without it the user is redirected to the permissions page.
    ''' </summary>
    Public Sub CheckPermission()
        If Not CType(Session("LoginUser"), User).PermissionNameList.Contains("GenerateReports") Then
            Response.Redirect("~/UserPermissions.aspx")
        End If
    End Sub
    Protected Sub btn_GenerateReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_GenerateReport.Click
        DoReportProcess()
    End Sub

    ''' <summary>
    ''' Runs one report request. It validates the range, builds the employee filter and loads the
    ''' employee list. It recalculates attendance for that list, adds the shift/status filter, then
    ''' generates the output. Each failing step shows a message through DisplayMessageBox and stops.
    ''' </summary>
    Private Sub DoReportProcess()
        ' Cleared on every run so a Short Worked choice from an earlier run cannot carry over.
        IsShortWorkedReport = False
        Dim FilterExpression As String = ""
        Dim AttFilterExpression As String = ""
        Dim CompanyIDs As String = ""
        Dim EmployeeIDs As New ArrayList
        Dim AttendenceLogs As New ArrayList
        objError = New ErrorObj
        Dim strStartToDate As String = Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text
        Dim strEndToDate As String = Drp_ToDateYYYY.SelectedItem.Text & "-" & Drp_ToDateMM.SelectedItem.Text & "-" & Drp_ToDateDD.SelectedItem.Text
        ' The range check uses the item values rather than the displayed text, in year-month-day
        ' order.
        Dim strStartDate As String = Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value
        Dim strEndDate As String = Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value
        If Not ValidateTime(strStartDate) Then
            DisplayMessageBox("Invalid From Date.")
            Exit Sub

        End If

        If Not ValidateTime(strEndDate) Then
            DisplayMessageBox("Invalid To Date.")
            Exit Sub

        End If
        ' An equal From and To date is allowed and produces a one-day report.
        If CDate(strStartDate) > CDate(strEndDate) Then
            DisplayMessageBox("To Date  must be Greater than From Date.")
            Exit Sub
        End If
        ' The start is pinned to 00:00:00 and the end to 23:59:59 so the whole last day falls
        ' inside the range.
        strStartToDate = CDate(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") & " 00:00:00"
        strEndToDate = CDate(Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") & " 23:59:59"
        ' The # delimiters are the date-literal form used in DataTable filter expressions.
        strStartToDate = "#" & strStartToDate & "#"
        strEndToDate = "#" & strEndToDate & "#"
        ' A False result means the filter builder has already shown its own message.
        If Not GetFilterExpressionForEmployeeArrayList(FilterExpression) Then
            Exit Sub
        End If
        ' The employee list is limited to the companies the user may access and to the user's
        ' AccessInvisible setting, on top of the filter built above.
        EmployeeManagement.GetEmployeeDetailsInArraylist(CType(Session("LoginUser"), User).CompanyIdList, CType(Session("LoginUser"), User).AccessInvisible, FilterExpression, EmployeeIDs, objError, Nothing)
        If objError.Message = "" Then
            If EmployeeIDs.Count <= 0 Then
                DisplayMessageBox("No Record Found")
                Exit Sub
            End If
        Else
            DisplayMessageBox(objError.Message)
            Exit Sub
        End If
        If objError.Message = "" Then
            ' Attendance is recalculated using only the employee filter, before the shift and
            ' status conditions are added. Every matching employee is therefore recalculated, and
            ' the status and shift filters only narrow what is reported.
            calculateAttendance(strStartToDate, strEndToDate, FilterExpression)
            If Not GetFilterExpressionForAttendenceLogs(AttFilterExpression) Then
                Exit Sub
            Else
                ' The attendance fragment is empty or ends in "and", so it can sit in front of the
                ' employee filter. For example, shift 3 plus the Present status gives " ShiftId
                ' In(3) and ( Present > 0 ) and  EmployeeId>0".
                FilterExpression = AttFilterExpression & FilterExpression
            End If
        Else
            Exit Sub
        End If
        Generate_Daily_Attendence(FilterExpression, strStartToDate, strEndToDate, EmployeeIDs)
    End Sub

    ''' <summary>
    ''' Adds a whole-day AttendanceDate range to the filter and lets ReportManagement fill the
    ''' dataset. The incoming filter must be non-empty, which holds because the employee filter
    ''' always ends with "EmployeeId&gt;0". On error the message is shown, and the caller's own
    ''' table check decides whether to continue.
    ''' </summary>
    Private Sub LoadReportData(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef ObjSourceDataset As DataSet)
        ' Only the date part of each bound is kept, so the range covers AttendanceDate values from
        ' the first day through the last day inclusive.
        FilterExpression = FilterExpression & " and AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & "#"
        Dim objErrror As New ErrorObj
        ReportManagement.LoadReportData(FilterExpression, objErrror, ObjSourceDataset)
        If objErrror.Message <> "" Then
            DisplayMessageBox(objErrror.Message)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Recalculates stored attendance for every employee matching the filter, in ascending id
    ''' order. When Recalculate is ticked, existing logs for the filter and range are deleted first;
    ''' a delete error stops before any calculation. Each employee is then calculated in turn, and
    ''' the first error string shown ends the loop, leaving later employees uncalculated.
    ''' </summary>
    Private Sub calculateAttendance(ByVal FromDate As Date, ByVal Todate As Date, ByVal FilterExpression As String)
        Dim EmployeeIDs As New ArrayList
        EmployeeManagement.GetEmployeeIdList(EmployeeIDs, CType(Session("LoginUser"), User).CompanyIdList, FilterExpression, " asc")
        Dim index As Integer = 0
        Dim TargetDatset As DataSet = Nothing
        Dim objDeleteError As New ErrorObj
        If chk_RecalculateAttendance.Checked = True Then
            CalculateAttendenceManagement.DeleteAttendanceLogByFilter(CType(Session("LoginUser"), User).CompanyIdList, FilterExpression, FromDate, Todate, objDeleteError)
            If objDeleteError.Message <> "" Then
                DisplayMessageBox(objDeleteError.Message)
                Exit Sub
            End If
        End If
        While index < EmployeeIDs.Count
            Dim objErrorString As String = ""
            ' An empty return string means success for that employee; the Recalculate flag is
            ' passed on as well.
            objErrorString = CalculateAttendenceManagement.CalculateEmployeeAttendance(CInt(EmployeeIDs(index)), FromDate, Todate, TargetDatset, FilterExpression, chk_RecalculateAttendance.Checked, False)
            If objErrorString <> "" Then
                DisplayMessageBox(objErrorString)
                Exit While
            End If

            Dim Percent As Integer = CInt(index / EmployeeIDs.Count * 100)

            index = index + 1
        End While
    End Sub

    ''' <summary>
    ''' Builds the attendance-level part of the filter from the shift and status choices. It returns
    ''' True with an empty string when neither box is ticked. It returns False after showing a
    ''' message when a ticked box has nothing selected.
    ''' </summary>
    Private Function GetFilterExpressionForAttendenceLogs(ByRef FilterExpression As String) As Boolean
        FilterExpression = ""
        If chk_FilterShift.Checked = True Then
            If Lst_FilterShift.Rows <> 0 Then
                Dim ShiftIDs As String = ""
                Dim index As Integer = 0
                Dim Item As System.Web.UI.WebControls.ListItem
                For Each Item In Lst_FilterShift.Items
                    Dim ShiftId As Integer
                    ' Only selected items whose value parses as an integer are used, so text
                    ' cannot reach the expression. Picking shifts 3 and 7 gives "3,7," before the
                    ' trailing comma is trimmed.
                    If Item.Selected = True AndAlso Integer.TryParse(Item.Value, ShiftId) Then
                        ShiftIDs = ShiftIDs & ShiftId.ToString() & ","
                    End If
                Next
                If ShiftIDs <> "" Then
                    ShiftIDs = ShiftIDs.Substring(0, ShiftIDs.Length - 1)
                    ' For example, this yields " ShiftId In(3,7) and".
                    FilterExpression = FilterExpression & " ShiftId In(" & ShiftIDs & ") and"
                Else
                    DisplayMessageBox("Please select Atleast One Shift.")
                    Return False
                End If
            Else
                DisplayMessageBox("Please select Atleast One Shift.")
                Return False
            End If
        End If

        ' Selected statuses are OR-ed inside one pair of brackets. Present plus Late Coming gives
        ' " ( Present > 0 or LateBy > 0  ) and ", so any one status is enough for a row to match.
        ' The counter both places the "or" separators and detects an empty selection.
        If chk_SelectStatus.Checked = True Then
            If Lst_SelectStatus.Rows <> 0 Then
                Dim index As Integer = 0
                FilterExpression = FilterExpression & " ( "
                Dim Item As System.Web.UI.WebControls.ListItem
                For Each Item In Lst_SelectStatus.Items
                    If Item.Selected = True Then


                        If index > 0 Then
                            FilterExpression = FilterExpression & " or "
                        End If
                        index = index + 1
                        ' The texts compared here must match the entries added by LoadSelectStatus
                        ' exactly, or the item adds nothing to the expression.
                        If Item.Text = "Present" Then
                            FilterExpression = FilterExpression & "Present > 0"
                        ElseIf Item.Text = "Absent" Then
                            FilterExpression = FilterExpression & "Absent > 0"
                        ElseIf Item.Text = "Late Coming" Then
                            FilterExpression = FilterExpression & "LateBy > 0 "
                        ElseIf Item.Text = "Early Going" Then
                            FilterExpression = FilterExpression & "EarlyBy > 0"
                        ElseIf Item.Text = "On Leave" Then
                            FilterExpression = FilterExpression & "IsOnLeave=-1 "
                        ElseIf Item.Text = "On OutDoor Duty" Then
                            FilterExpression = FilterExpression & "( IsOnSpecialOff=-1 and SpecialOffType='OD')  "
                        ElseIf Item.Text = "Short Worked" Then
                            ' Besides the column test, the flag makes Calculate_Daily_Attendance
                            ' keep only rows whose shift length, less breaks, exceeds the worked
                            ' minutes.
                            IsShortWorkedReport = True
                            FilterExpression = FilterExpression & "ShiftDuration > Duration  "
                        ElseIf Item.Text = "Extra Worked" Then
                            FilterExpression = FilterExpression & "(ShiftDuration < Duration or OverTime>0)"
                        ElseIf Item.Text = "Missed Out Punch" Then
                            FilterExpression = FilterExpression & "MissedOutPunch=-1"
                        End If
                    End If
                Next

                ' An empty selection would leave an unclosed "( " in the expression, so the method
                ' returns before that can be used.
                If index = 0 Then
                    DisplayMessageBox("Please select Atleast One Status.")
                    Return False
                End If
                FilterExpression = FilterExpression & " ) and "
            Else
                DisplayMessageBox("Please select Atleast One Status.")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the employee-level DataTable filter from the employee, company and department
    ''' controls. Text values have single quotes doubled, so a code of E'1 becomes
    ''' EmployeeCode='E''1'. Numeric ids are parsed as integers before use. Every clause ends in
    ''' "and", and " EmployeeId&gt;0" is always appended last, so the expression is never empty and
    ''' never ends with a dangling "and".
    ''' </summary>
    Private Function GetFilterExpressionForEmployeeArrayList(ByRef FilterExpression As String) As Boolean
        FilterExpression = ""
        If chk_FilterEmployee.Checked = True Then
            ' Exact matching uses "=". Otherwise the value is wrapped in % wildcards, so "12" also
            ' matches codes such as "A123".
            If chk_Exact.Checked Then
                If Me.txt_EmployeeCode.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeCode='" & Me.txt_EmployeeCode.Text.Replace("'", "''") & "' and "
                End If
                If Me.txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName='" & Me.txt_EmployeeName.Text.Replace("'", "''") & "' and "
                End If
            Else
                If Me.txt_EmployeeCode.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeCode Like '%" & Me.txt_EmployeeCode.Text.Replace("'", "''") & "%' and "
                End If
                If Me.txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName Like '%" & Me.txt_EmployeeName.Text.Replace("'", "''") & "%' and "
                End If

            End If
            If drp_EmployeeDesignation.SelectedItem IsNot Nothing Then
                If drp_EmployeeDesignation.SelectedItem.Value <> "All" Then
                    ' The drop-down's Text returns its selected value. These lists are filled with
                    ' plain strings, so that value is the displayed name.
                    FilterExpression = FilterExpression & " Designation Like '%" & drp_EmployeeDesignation.Text.Replace("'", "''") & "%' and "
                End If
            End If
            If drp_EmployeeLocation.SelectedItem IsNot Nothing Then
                If drp_EmployeeLocation.SelectedValue <> "All" Then
                    FilterExpression = FilterExpression & " Location Like '%" & drp_EmployeeLocation.Text.Replace("'", "''") & "%' and "
                End If
            End If

            If drp_EmployeeType.SelectedItem IsNot Nothing Then
                If drp_EmployeeType.SelectedItem.Value <> "All" Then

                    FilterExpression = FilterExpression & " EmployementType Like '%" & drp_EmployeeType.Text.Replace("'", "''") & "%' and "

                End If
            End If
            ' Value "0" is the "All" entry that LoadCategory puts first in the list.
            If drp_EmployeeCategory.SelectedItem.Value <> "0" Then
                Dim CategoryId As Integer
                If Integer.TryParse(drp_EmployeeCategory.SelectedValue, CategoryId) Then
                    FilterExpression = FilterExpression & " CategoryId=" & CategoryId.ToString() & " and "
                End If
            End If

        End If
        If chk_FilterCompany.Checked = True Then
            If Lst_FilterCompany.Rows <> 0 Then
                Dim CompanyIDs As String = ""
                Dim index As Integer = 0
                Dim Item As System.Web.UI.WebControls.ListItem
                For Each Item In Lst_FilterCompany.Items
                    Dim CompanyId As Integer
                    If Item.Selected = True AndAlso Integer.TryParse(Item.Value, CompanyId) Then
                        CompanyIDs = CompanyIDs & CompanyId.ToString() & ","
                    End If
                Next
                ' Selected company ids are collected in any case but used only when the "select
                ' all" option is off. With it on, the company filter adds nothing and an empty
                ' selection is accepted.
                If rdo_SelectAllCompany.Checked = False Then
                    If CompanyIDs <> "" Then
                        CompanyIDs = CompanyIDs.Substring(0, CompanyIDs.Length - 1)
                        FilterExpression = FilterExpression & " CompanyId In(" & CompanyIDs & ") and "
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
        If chk_FilterDepartment.Checked = True Then
            If Lst_FilterDepartment.Rows <> 0 Then
                Dim DepartmentIDs As String = ""
                Dim Item As System.Web.UI.WebControls.ListItem
                For Each Item In Lst_FilterDepartment.Items
                    Dim DepartmentId As Integer
                    If Item.Selected = True AndAlso Integer.TryParse(Item.Value, DepartmentId) Then
                        DepartmentIDs = DepartmentIDs & DepartmentId.ToString() & ","
                    End If
                Next
                ' Same rule as for companies: selected departments are required only when the
                ' "select all" option is off.
                If rdo_SelectAllDepartment.Checked = False Then
                    If DepartmentIDs <> "" Then
                        DepartmentIDs = DepartmentIDs.Substring(0, DepartmentIDs.Length - 1)
                        FilterExpression = FilterExpression & " DepartmentId In(" & DepartmentIDs & ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Department.")
                        Return False
                    End If
                End If
            Else
                DisplayMessageBox("Please select Atleast One Department.")
                Return False
            End If
        End If
        FilterExpression = FilterExpression & " EmployeeId>0"
        Return True
    End Function


    ''' <summary>
    ''' Adds the single header row (report name, range, print time, user and role) to the
    ''' ReportDetails table that the report's second data source uses. The table must already exist
    ''' in the AttendanceDetails dataset; only when it has no columns are the six column names
    ''' copied in from a temporary table. Calling it twice on the same dataset would add a second
    ''' header row.
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)
        Dim DataTable As DataTable
        If TargetDataset.Tables("ReportDetails").Columns.Count = 0 Then
            DataTable = New DataTable
            DataTable.Columns.Add("ReportName")
            DataTable.Columns.Add("FromDate")
            DataTable.Columns.Add("ToDate")
            DataTable.Columns.Add("PrintDate")
            DataTable.Columns.Add("UserName")
            DataTable.Columns.Add("UserRole")
            DataTable.TableName = "AttendanceDetails_ReportDetails"
            For Each col As DataColumn In DataTable.Columns
                TargetDataset.Tables("ReportDetails").Columns.Add(col.ColumnName)
            Next
        End If
        Dim DataRow As DataRow = TargetDataset.Tables("ReportDetails").NewRow
        ' Dates print as, for example, "Mar 05 2024"-style text ("MMM dd yyyy"), not as raw date
        ' values.
        DataRow("FromDate") = CDate(FromDate).ToString("MMM dd yyyy")
        DataRow("ToDate") = CDate(ToDate).ToString("MMM dd yyyy")
        If ReportType = "" Then
            DataRow("ReportName") = ReportName
        Else
            ' For example, "Daily Attendance Report (Summary Report)".
            DataRow("ReportName") = ReportName & " (" & ReportType & ")"
        End If


        DataRow("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")


        DataRow("UserName") = CType(Session("LoginUser"), User).Login
        DataRow("UserRole") = CType(Session("LoginUser"), User).RoleName
        TargetDataset.Tables("ReportDetails").Rows.Add(DataRow)
    End Sub


    ''' <summary>
    ''' Turns the filtered attendance rows into report tables and sends the file. The rows are
    ''' loaded once, then one builder runs per employee. IN/OUT Punch fills LogRecords with one row
    ''' per day. The Last Day Status title fills LogRecords with separate IN and OUT rows. All other
    ''' types fill AttendanceLog. Then either a CSV is written, or the header row is added, the RDLC
    ''' file and parameters are chosen, and the result is rendered when the chosen table has rows.
    ''' </summary>
    Public Sub Generate_Daily_Attendence(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        ' Passed to the report as the ShowLogo parameter, "Y" or "N".
        Dim ShowLogo As String = "N"
        If chk_ShowCompanyLogo.Checked Then
            ShowLogo = "Y"
        End If

        Dim index As Integer = 0
        Dim objError As New ErrorObj
        Dim TargetDatset As New AttendanceDetails
        Dim objEmployee As New Employee
        ReportType = drp_ReportType.SelectedItem.Text

        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        ' A dataset with no tables means the load failed or returned nothing, and the run stops
        ' before any builder touches Tables(0).
        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub

        End If
        ' Each list item is passed on as an Employee, so the employee lookup must return Employee
        ' objects. The IN/OUT branch is chosen by report type, while the Last Day Status branch is
        ' chosen by the page Title.
        While index < objEmployeeList.Count
            If ReportType = "IN/OUT Punch Report" Then
                Calculate_DailyINOUTPunch_Report(ObjSourceDataset, TargetDatset, CDate(FromDate), CDate(ToDate), objEmployeeList(index))
            ElseIf ReportProtoType.Title = "Last Day Status Report" Then
                Calculate_Last_DayStatus(ObjSourceDataset, TargetDatset, FromDate, ToDate, objEmployeeList(index), IsShortWorkedReport)
            Else
                Calculate_Daily_Attendance(ObjSourceDataset, TargetDatset, FromDate, ToDate, objEmployeeList(index))
            End If

            index = index + 1
        End While

        ' The CSV writer reads AttendanceLog column names such as AttendanceDate and Status, so
        ' the first table of the dataset must be the one the daily builder filled. Because it ends
        ' the response, no report is rendered afterwards.
        If ReportType = "CSV Export" Then


            ExportToExcelDailyAttendance(TargetDatset.Tables(0))
            Exit Sub
        End If



        GetReportDetails(TargetDatset, FromDate, ToDate, "Daily Attendance Report")

        Dim Datasource1 As New ReportDataSource
        ' The data source names must match the dataset names inside the RDLC files, or rendering
        ' fails to bind the data.
        If ReportType = "IN/OUT Punch Report" Or ReportType = "Last Day Status Report" Then
            Datasource1.Name = "AttendanceDetails_LogRecords"
            Datasource1.Value = TargetDatset.Tables("LogRecords")
        Else
            Datasource1.Name = "AttendanceDetails_AttendanceLog"
            Datasource1.Value = TargetDatset.Tables("AttendanceLog")
        End If

        Dim Datasource2 As New ReportDataSource
        Datasource2.Name = "AttendanceDetails_ReportDetails"
        Datasource2.Value = TargetDatset.Tables("ReportDetails")
        ' A new viewer instance is created just for server-side rendering; it is never shown on
        ' the page.
        ReportViewer1 = New Microsoft.Reporting.WebForms.ReportViewer
        ReportViewer1.LocalReport.EnableExternalImages = True
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(Datasource1)
        ReportViewer1.LocalReport.DataSources.Add(Datasource2)
        ' The employee-wise title is tested before the report type, so that layout wins whatever
        ' type is selected.
        If ReportProtoType.Title = "Employee Wise Attendance Report" Then
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ' The report path is set before the parameters because SetParameters needs the report
            ' definition to check their names.
            ReportViewer1.LocalReport.ReportPath = "Reports/AttlogEmployeeWiseRecord.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)

        ElseIf ReportType = "Basic Report" Then
            ' The Basic and Detailed layouts also receive the grouping order chosen in
            ' drp_GroupOrder as RpGroupType.
            Dim RpGroupType As String = drp_GroupOrder.SelectedValue
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendance_BasicReport.rdlc"
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("RpGroupType", RpGroupType)
            ReportParameters.Add(ReportSettingParameter)
            ReportSettingParameter = New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.SetParameters(ReportParameters)

        ElseIf ReportType = "Summary Report" Then
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendance_SummaryReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)

        ElseIf ReportType = "Detailed Report" Then
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendance_DetailedReport.rdlc"
            Dim RpGroupType As String = drp_GroupOrder.SelectedValue
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("RpGroupType", RpGroupType)
            ReportParameters.Add(ReportSettingParameter)
            ReportSettingParameter = New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.SetParameters(ReportParameters)
        ElseIf ReportType = "In Out Duration Report" Then

            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.ReportPath = "Reports/EmployeeInoutTimeinHrsReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)

        ElseIf ReportType = "IN/OUT Punch Report" Then
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendance_InOutPunchReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)
        ElseIf ReportProtoType.Title = "Last Day Status Report" Then
            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendanDayStatusReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)
        ElseIf ReportType = "Detailed Summary Report" Then

            Dim ReportParameters As New List(Of ReportParameter)
            Dim ReportSettingParameter As New ReportParameter("ShowLogo", ShowLogo)
            ReportParameters.Add(ReportSettingParameter)
            ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendance_DetailSummaryReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(ReportParameters)
        End If
        ' The emptiness check uses the same table that was bound above. An empty result shows a
        ' message instead of sending an empty file.
        If ReportType = "IN/OUT Punch Report" Or ReportType = "Last Day Status Report" Then
            If TargetDatset.Tables("LogRecords").Rows.Count > 0 Then
                GeneratePDFReport()
            Else
                DisplayMessageBox("No Record Exists.")
            End If
        Else
            If TargetDatset.Tables("AttendanceLog").Rows.Count > 0 Then
                GeneratePDFReport()
            Else
                DisplayMessageBox("No Record Exists.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one LogRecords row per employee per day that has an attendance record. The day's
    ''' punch list is spread across numbered Log columns: odd slots hold IN times and even slots
    ''' hold OUT times. Near-duplicate punches are merged using the minimum-gap setting.
    ''' </summary>
    Public Sub Calculate_DailyINOUTPunch_Report(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As Employee)
        Dim LogDataTable As DataTable
        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            LogDataTable = New DataTable
            LogDataTable.Columns.Add("EmployeeCode")
            LogDataTable.Columns.Add("EmployeeName")
            LogDataTable.Columns.Add("Company")
            LogDataTable.Columns.Add("Department")
            LogDataTable.Columns.Add("EmployementType")
            LogDataTable.Columns.Add("Category")
            LogDataTable.Columns.Add("LogDate")
            LogDataTable.Columns.Add("Direction")
            LogDataTable.Columns.Add("DeviceName")
            LogDataTable.Columns.Add("Date", Type.GetType("System.DateTime"))
            LogDataTable.Columns.Add("CompanyLogo")

            TargetDataset.Tables.Add("LogRecords")
        End If
        ' Rows for this employee are picked out once. Each day then filters a copied table, so the
        ' lookups never change the source rows.
        Dim EmployeeView As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        ' Times are stripped from both ends so the loop steps whole days from the first through
        ' the last date.
        Dim index As Date = CDate(Fromdate.ToString("yyyy-MM-dd"))
        While index <= CDate(ToDate.ToString("yyyy-MM-dd"))
            Dim AttendanceView As New DataView(EmployeeView.ToTable, "AttendanceDate=#" & index.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            If AttendanceView.Count > 0 Then
                Dim index2 As Integer = 0
                Dim LogRow As DataRow = TargetDataset.Tables("LogRecords").NewRow
                LogRow.Item("EmployeeCode") = ObjEmployee.EmployeeCode
                LogRow.Item("EmployeeName") = ObjEmployee.EmployeeName
                LogRow.Item("Department") = ObjEmployee.DepartmentSName
                LogRow.Item("Category") = ObjEmployee.CategorySName
                LogRow.Item("EmployementType") = ObjEmployee.EmployementType
                LogRow.Item("Company") = ObjEmployee.CompanySName
                LogRow.Item("Date") = index.ToString("dd-MMMM-yyyy")
                ' The LogRecords table must already hold ShiftName and Log1, Log2 and so on
                ' columns, because this method writes to them.
                LogRow.Item("ShiftName") = AttendanceView(index2).Item("ShiftSName")
                LogRow("CompanyLogo") = ""
                ' A non-null logo is stored as Base64 text; otherwise CompanyLogo stays empty.
                If Not IsDBNull(AttendanceView(0).Item("Logo")) Then
                    Dim bytes As Byte() = Nothing
                    bytes = CType(AttendanceView(0).Item("Logo"), Byte())
                    If bytes Is Nothing Then
                        LogRow("CompanyLogo") = ""
                    Else
                        LogRow("CompanyLogo") = Convert.ToBase64String(CType(AttendanceView(0).Item("Logo"), Byte()))
                    End If
                End If

                ' Each comma-separated entry is read as hour:minute:direction, with anything from
                ' "(" onwards ignored. For example, "09:05:in(X)" gives 09:05 and "in". The loop
                ' never reads the final element as a punch, so a list needs at least two elements
                ' before anything is placed.
                Dim PunchRecord As String = AttendanceView(index2).Item("PunchRecords")
                Dim PunchRecordList As String() = PunchRecord.Split(",")
                Dim logtype As String = "in"
                Dim logIntype As String = "in"
                Dim direction As String = ""
                Dim objPunchType As Integer = 1
                If PunchRecordList.Length > 1 Then
                    While PunchRecordList.Length > index2 + 1
                        ' Slot filling stops once the slot counter reaches 10.
                        If objPunchType = 10 Then
                            Exit While
                        End If
                        ' j skips following punches that lie within MinDiffBetweenTwoPunch minutes
                        ' of the current one. With a gap of 5, the sequence 09:00, 09:02, 09:10
                        ' jumps from 09:00 straight to 09:10.
                        Dim j As Integer = index2 + 1
                        Dim logTimeCurr As Date = CDate(index.ToString("yyyy-MM-dd ") & PunchRecordList(index2).Split(":")(0) & ":" & PunchRecordList(index2).Split(":")(1))
                        If index2 + 1 <> PunchRecordList.Length Then
                            While PunchRecordList.Length > j + 1
                                Dim LogTimeNext As Date = CDate(index.ToString("yyyy-MM-dd ") & PunchRecordList(j).Split(":")(0) & ":" & PunchRecordList(j).Split(":")(1))
                                If Math.Abs(DateDiff(DateInterval.Minute, logTimeCurr, LogTimeNext)) < CType(Session("MasterSettings"), MasterSettings).MinDiffBetweenTwoPunch Then
                                    j = j + 1
                                Else
                                    Exit While
                                End If
                            End While
                        End If
                        ' A punch with no direction takes the running value, which starts at "in"
                        ' and flips on each such punch. A punch with a direction uses it and makes
                        ' it the value the next unlabelled punch takes.
                        If PunchRecordList(index2).Split(":")(2).Split("(")(0) = "" Then
                            direction = logtype
                            If logtype = "in" Then
                                logtype = "out"
                            Else
                                logtype = "in"
                            End If
                        Else
                            direction = PunchRecordList(index2).Split(":")(2).Split("(")(0)
                            logtype = direction
                        End If
                        index2 = j
                        ' A punch whose direction matches the slot's parity fills that slot. A
                        ' mismatched punch skips one slot and advances by two. For example, a
                        ' first punch that is "out" leaves Log1 empty, goes into Log2, and the
                        ' next punch starts at Log3.
                        If direction = "in" And objPunchType Mod 2 = 1 Then
                            LogRow("Log" & objPunchType) = logTimeCurr.ToString("HH:mm")
                            objPunchType = objPunchType + 1
                        ElseIf direction = "out" And objPunchType Mod 2 = 0 Then
                            LogRow("Log" & objPunchType) = logTimeCurr.ToString("HH:mm")
                            objPunchType = objPunchType + 1
                        Else
                            LogRow("Log" & objPunchType + 1) = logTimeCurr.ToString("HH:mm")
                            objPunchType = objPunchType + 2
                        End If
                    End While
                End If

                TargetDataset.Tables("LogRecords").Rows.Add(LogRow)

            End If
            index = DateAdd(DateInterval.Day, 1, index)
        End While

    End Sub


    ''' <summary>
    ''' For each day this employee has a record, adds two LogRecords rows: an IN row carrying the
    ''' recorded in-time and in-device, and an OUT row carrying the out-time and out-device. Both
    ''' rows share the employee, department, company and day fields.
    ''' </summary>
    Public Sub Calculate_Last_DayStatus(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As Employee, Optional ByVal IsShortWorkedReport As Boolean = False)
        Dim EmployeeCount As Integer = 0
        Dim ObjDateFormat As New DateFormat
        Dim index As Date = CDate(Fromdate)
        Dim index2 As Date = CDate(index.ToString("yyyy-MM-dd"))
        Dim EmployeeView As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If EmployeeView.Count > 0 Then
            While index2 <= CDate(CDate(ToDate).ToString("yyyy-MM-dd"))
                Dim AttendanceView As New DataView(EmployeeView.ToTable, "AttendanceDate=#" & index2.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If AttendanceView.Count > 0 Then
                    Dim LogInRow As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    LogInRow.Item("EmployeeCode") = AttendanceView(0).Item("EmployeeCode")
                    LogInRow.Item("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    LogInRow.Item("EmployeeName") = AttendanceView(0).Item("EmployeeName")
                    LogInRow.Item("Department") = AttendanceView(0).Item("DepartmentSName")
                    LogInRow.Item("Company") = AttendanceView(0).Item("CompanySName")
                    LogInRow.Item("Date") = index2.ToString("dd-MM-yyyy")
                    LogInRow("CompanyLogo") = ""
                    If Not IsDBNull(AttendanceView(0).Item("Logo")) Then
                        Dim bytes As Byte() = Nothing
                        bytes = CType(AttendanceView(0).Item("Logo"), Byte())
                        If bytes Is Nothing Then
                            LogInRow("CompanyLogo") = ""
                        Else
                            LogInRow("CompanyLogo") = Convert.ToBase64String(CType(AttendanceView(0).Item("Logo"), Byte()))
                        End If
                    End If
                    ' The fixed placeholder time stamp tested here means no punch was recorded.
                    ' The row then shows just the day and leaves DeviceName empty; otherwise it
                    ' shows the day and time, for example "05-03-2024 09:12"-style "dd-MM-yyyy
                    ' HH:mm".
                    If CDate(AttendanceView(0).Item("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then

                        LogInRow.Item("Logdate") = index2.ToString("dd-MM-yyyy")
                    Else
                        LogInRow.Item("Logdate") = CDate(AttendanceView(0).Item("InTime")).ToString("dd-MM-yyyy HH:mm")
                        LogInRow.Item("DeviceName") = AttendanceView(0).Item("InDeviceId")

                    End If
                    LogInRow.Item("Direction") = "IN"
                    TargetDataset.Tables("LogRecords").Rows.Add(LogInRow)
                    Dim LogOutRow As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    LogOutRow.Item("EmployeeCode") = AttendanceView(0).Item("EmployeeCode")
                    LogOutRow.Item("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    LogOutRow.Item("EmployeeName") = AttendanceView(0).Item("EmployeeName")
                    LogOutRow.Item("Department") = AttendanceView(0).Item("DepartmentSName")
                    LogOutRow.Item("Company") = AttendanceView(0).Item("CompanySName")
                    LogOutRow.Item("Date") = index2.ToString("dd-MM-yyyy")
                    If CDate(AttendanceView(0).Item("OutTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then

                        LogOutRow.Item("Logdate") = index2.ToString("dd-MM-yyyy")
                    Else
                        LogOutRow.Item("Logdate") = CDate(AttendanceView(0).Item("OutTime")).ToString("dd-MM-yyyy HH:mm")

                        LogOutRow.Item("DeviceName") = AttendanceView(0).Item("OutDeviceId")

                    End If
                    LogOutRow.Item("Direction") = "OUT"
                    TargetDataset.Tables("LogRecords").Rows.Add(LogOutRow)

                End If
                index2 = DateAdd(DateInterval.Day, 1, index2)
            End While

        End If
    End Sub
    ''' <summary>
    ''' Adds one AttendanceLog row per day that has a record, formatting minute counts for display.
    ''' With the Short Worked status chosen, a row is added only when the shift length less both
    ''' breaks exceeds the worked minutes.
    ''' </summary>
    Public Sub Calculate_Daily_Attendance(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As Employee)
        Dim EmployeeCount As Integer = 0
        Dim ObjDateFormat As New DateFormat
        Dim index As Date = CDate(Fromdate)
        Dim index2 As Date = CDate(index.ToString("yyyy-MM-dd"))
        ' With no rows loaded at all there is nothing to match, so the method returns before
        ' building views.
        If SourceDataset.Tables(0).Rows.Count = 0 Then
            Exit Sub
        End If
        Dim EmployeeView As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If EmployeeView.Count > 0 Then
            While index2 <= CDate(CDate(ToDate).ToString("yyyy-MM-dd"))
                Dim AttendanceView As New DataView(EmployeeView.ToTable, "AttendanceDate=#" & index2.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If AttendanceView.Count > 0 Then
                    Dim row As DataRow = TargetDataset.Tables("AttendanceLog").NewRow
                    row.Item("EmployeeCode") = AttendanceView(0).Item("EmployeeCode")
                    row.Item("Grade") = ObjEmployee.Grade
                    row.Item("Team") = ObjEmployee.Team
                    row.Item("Location") = ObjEmployee.Location
                    row.Item("EmployeeName") = AttendanceView(0).Item("EmployeeName")
                    row.Item("Department") = AttendanceView(0).Item("DepartmentSName")
                    row.Item("Designation") = AttendanceView(0).Item("Designation")
                    row.Item("Category") = AttendanceView(0).Item("CategorySName")
                    row.Item("EmployementType") = AttendanceView(0).Item("EmployementType")
                    row.Item("Company") = AttendanceView(0).Item("CompanySName")
                    row.Item("AttendanceDate") = CDate(AttendanceView(0).Item("AttendanceDate")).ToString("dd-MMM-yyyy")
                    row.Item("ShiftName") = AttendanceView(0).Item("ShiftSName")
                    row.Item("ShiftBeginTime") = AttendanceView(0).Item("BeginTime")
                    row.Item("ShiftEndTime") = AttendanceView(0).Item("EndTime")
                    row.Item("Grade") = ObjEmployee.Grade
                    row.Item("Team") = ObjEmployee.Team
                    row.Item("IsonOD") = AttendanceView(0).Item("ContactNo")

                    row("CompanyLogo") = ""

                    If Not IsDBNull(AttendanceView(0).Item("Logo")) Then
                        Dim bytes As Byte() = Nothing
                        bytes = CType(AttendanceView(0).Item("Logo"), Byte())
                        If bytes Is Nothing Then
                            row("CompanyLogo") = ""
                        Else
                            row("CompanyLogo") = Convert.ToBase64String(CType(AttendanceView(0).Item("Logo"), Byte()))
                        End If
                    End If
                    ' With the contact box ticked, a number that is not blank after spaces are
                    ' removed is appended to the remarks. For example, remarks "Late" and number
                    ' "98 76" give "Late Ph: 98 76".
                    If chk_ContactNo.Checked = True Then

                        If AttendanceView(0).Item("ContactNo") <> "" Then
                            If AttendanceView(0).Item("ContactNo").ToString.Replace(" ", "") <> "" Then
                                row.Item("Remarks") = AttendanceView(0).Item("Remarks") + " Ph: " + AttendanceView(0).Item("ContactNo")
                            Else
                                row.Item("Remarks") = AttendanceView(0).Item("Remarks")
                            End If
                        Else
                            row.Item("Remarks") = AttendanceView(0).Item("Remarks")
                        End If
                    Else
                        row.Item("Remarks") = AttendanceView(0).Item("Remarks")
                    End If
                    ' The placeholder time stamp marks a missing punch, which prints as an empty
                    ' time with no device.
                    If CDate(AttendanceView(0).Item("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then

                        row.Item("InTime") = ""
                    Else
                        row.Item("InDevice") = AttendanceView(0).Item("InDeviceId")
                        row.Item("InTime") = CDate(AttendanceView(0).Item("InTime")).ToString("HH:mm:ss")
                    End If
                    If CDate(AttendanceView(0).Item("OutTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then

                        row.Item("OutTime") = ""
                    Else
                        row.Item("OutDevice") = AttendanceView(0).Item("OutDeviceId")
                        row.Item("OutTime") = CDate(AttendanceView(0).Item("OutTime")).ToString("HH:mm:ss")
                    End If
                    ' Duration1 keeps the raw minute total of worked time plus overtime, while the
                    ' other duration fields are formatted by ConvertMinuteToProperFormat.
                    row.Item("Duration") = ObjDateFormat.ConvertMinuteToProperFormat(CInt(AttendanceView(0).Item("Duration")))
                    row.Item("Duration1") = CInt(AttendanceView(0).Item("Duration")) + CInt(AttendanceView(0).Item("Overtime"))
                    row.Item("LateBy") = ObjDateFormat.ConvertMinuteToProperFormat(CInt(AttendanceView(0).Item("LateBy")))
                    row.Item("EarlyBy") = ObjDateFormat.ConvertMinuteToProperFormat(CInt(AttendanceView(0).Item("EarlyBy")))
                    ' A missed out-punch adds a note to the status and blanks the out time even
                    ' when one was stored.
                    If CBool(AttendanceView(0).Item("MissedOutPunch")) = True Then
                        row.Item("Status") = AttendanceView(0).Item("Status") & " (No OutPunch)"
                        row.Item("OutTime") = ""
                    Else
                        row.Item("Status") = AttendanceView(0).Item("Status")
                    End If
                    row.Item("PunchRecords") = AttendanceView(0).Item("PunchRecords")
                    row.Item("Overtime") = ObjDateFormat.ConvertMinuteToProperFormat(CInt(AttendanceView(0).Item("Overtime")))
                    row.Item("Present") = AttendanceView(0).Item("Present")
                    row.Item("Absent") = AttendanceView(0).Item("Absent")
                    row.Item("Holiday") = AttendanceView(0).Item("Holiday")
                    row.Item("WeeklyOff") = AttendanceView(0).Item("WeeklyOff")
                    row.Item("LeaveDuration") = AttendanceView(0).Item("LeaveDuration")
                    row.Item("PunchRecords") = AttendanceView(0).Item("PunchRecords")
                    row.Item("Total") = ObjDateFormat.ConvertMinuteToProperFormat(CInt(AttendanceView(0).Item("Overtime")) + CInt(AttendanceView(0).Item("Duration")))
                    Dim InDuration As Integer = 0
                    Dim OutDuration As Integer = 0
                    ' Both punches must exist. The span between them minus worked and overtime
                    ' minutes is the time spent out, and the rest of the span is the time in. For
                    ' example, 09:00 to 18:00 is 540 minutes; with 480 worked and 30 overtime,
                    ' OutDuration is 30 and InDuration is 510. Without both punches, both stay 0.
                    If CDate(AttendanceView(0).Item("InTime")).ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" AndAlso CDate(AttendanceView(0).Item("OutTime")).ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" Then
                        OutDuration = CInt((Math.Abs(DateDiff(DateInterval.Minute, CDate(AttendanceView(0).Item("OutTime")), CDate(AttendanceView(0).Item("InTime")) _
                        )) - AttendanceView(0).Item("Duration") - AttendanceView(0).Item("Overtime")))
                        InDuration = CInt(Math.Abs(DateDiff(DateInterval.Minute, CDate(AttendanceView(0).Item("OutTime")), CDate(AttendanceView(0).Item("InTime")) _
                        )) - OutDuration)
                    End If


                    row.Item("OutDuration") = ObjDateFormat.ConvertMinuteToProperFormat(OutDuration)

                    row.Item("InDuration") = ObjDateFormat.ConvertMinuteToProperFormat(InDuration)

                    ' A null flag is set to False on the copied view table, so the Boolean
                    ' conversion below cannot fail and the loaded source rows are untouched.
                    If IsDBNull(AttendanceView(0).Item("IsPartialDayApplicable")) Then
                        AttendanceView(0).Item("IsPartialDayApplicable") = False
                    End If

                    ' On the weekday stored in PartialDay, the shift times are replaced by the
                    ' partial-day times. DayOfWeek counts Sunday as 0.
                    If CBool(AttendanceView(0).Item("IsPartialDayApplicable")) = True Then
                        If CInt(index2.DayOfWeek) = CInt(AttendanceView(0).Item("PartialDay")) Then
                            row.Item("ShiftBeginTime") = AttendanceView(0).Item("PartialDayBeginTime")
                            row.Item("ShiftEndTime") = AttendanceView(0).Item("PartialDayEndTime")
                        End If

                    End If
                    ' Both times are placed on today's date only to measure the shift length. An
                    ' end earlier than the begin means the shift crosses midnight, so the end
                    ' moves one day on; for example, 22:00 to 06:00 gives 480 minutes.
                    Dim BeginTime As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & row.Item("ShiftBeginTime"))
                    Dim EndTime As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & row.Item("ShiftEndTime"))
                    If BeginTime > EndTime Then


                        EndTime = DateAdd(DateInterval.Day, 1, EndTime)
                    End If
                    ' For example, a 09:00 to 18:00 shift (540 minutes) with two 30-minute breaks
                    ' gives 480. A row with 450 worked minutes is kept, while one with exactly 480
                    ' is dropped.
                    If IsShortWorkedReport = True Then
                        Dim diff As Integer = Math.Abs((DateDiff(DateInterval.Minute, BeginTime, EndTime))) - CInt(AttendanceView(0).Item("Break1Duration")) - CInt(AttendanceView(0).Item("Break2Duration"))

                        If diff > CInt(AttendanceView(0).Item("Duration")) Then
                            TargetDataset.Tables("AttendanceLog").Rows.Add(row)

                        End If
                    Else

                        TargetDataset.Tables("AttendanceLog").Rows.Add(row)

                    End If
                End If
                index2 = DateAdd(DateInterval.Day, 1, index2)
            End While

        End If
    End Sub


    ''' <summary>
    ''' Shows a message in the status label. Any non-empty text, including success notices, gets a
    ''' bold "Error:" prefix; an empty string clears the label.
    ''' </summary>
    Public Sub DisplayMessageBox(ByVal message As String)
        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" & message

        Else
            lblStatus.Text = message.ToString

        End If
    End Sub

    ''' <summary>
    ''' Renders the prepared local report in the format whose value is selected in rbtn_FileFormat.
    ''' Render also supplies the MIME type and file extension. The bytes are sent as an attachment
    ''' named after the page Title. Response.End stops the page, so no page markup is appended to
    ''' the file.
    ''' </summary>
    Private Sub GeneratePDFReport()


        lblStatus.Text = ""

        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim extension As String = ""
        Dim renderType As String = ""
        renderType = rbtn_FileFormat.SelectedItem.Value
        Dim streams() As String = Nothing
        Dim warnings() As Warning
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render(renderType, Nothing, mimeType, encoding, extension, streams, warnings)
        lblStatus.Text = ""

        Response.Buffer = True
        Response.Clear()

        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & extension)

        Response.BinaryWrite(bytes)

        Response.Flush()
        Response.End()

    End Sub
    ''' <summary>
    ''' Same download path as GeneratePDFReport, but the report is always rendered in the "Image"
    ''' format.
    ''' </summary>
    Private Sub GenerateImageReport()


        lblStatus.Text = ""

        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim extension As String = ""
        Dim renderType As String = ""
        If rbtn_FileFormat.Items(0).Selected = True Then
            renderType = rbtn_FileFormat.Items(0).Value
        Else
            renderType = rbtn_FileFormat.Items(1).Value
        End If
        Dim streams() As String = Nothing
        Dim warnings() As Warning
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render("Image", Nothing, mimeType, encoding, extension, streams, warnings)
        lblStatus.Text = ""

        Response.Buffer = True
        Response.Clear()

        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & extension)

        Response.BinaryWrite(bytes)

        Response.Flush()
        Response.End()

    End Sub
    Private Sub LoadDateInToDateDrp()
        LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)

    End Sub
    Private Sub LoadDateInFromDateDrp()
        LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub
    ''' <summary>
    ''' Adds the report type texts that Generate_Daily_Attendence compares against, so the two lists
    ''' must be changed together. The drop-down holds one selection, so each loop pass replaces the
    ''' previous one and the last entry ends up selected; Page_Load then resets it.
    ''' </summary>
    Private Sub LoadReportType()
        Dim Index As Integer = 0
        Dim DropDownValues As String() = {"Basic Report", "Detailed Report", "In Out Duration Report", "Detailed Summary Report", "Summary Report", "IN/OUT Punch Report", "CSV Export"}
        While Index < DropDownValues.Length
            drp_ReportType.Items.Add(DropDownValues(Index))
            drp_ReportType.Text = DropDownValues(Index)
            drp_ReportType.SelectedValue = DropDownValues(Index)
            Index = Index + 1
        End While
        drp_ReportType.DataSource = DropDownValues
    End Sub
    ''' <summary>
    ''' Adds the status texts matched one for one in GetFilterExpressionForAttendenceLogs; renaming
    ''' an entry here silently drops its condition there.
    ''' </summary>
    Private Sub LoadSelectStatus()
        Dim Index As Integer = 0
        Dim DropDownValues As String() = {"Present", "Absent", "Late Coming", "Early Going", "On Leave", "On OutDoor Duty", "Short Worked", "Extra Worked", "Missed Out Punch"}
        While Index < DropDownValues.Length
            Lst_SelectStatus.Items.Add(DropDownValues(Index))
            Lst_SelectStatus.Text = DropDownValues(Index)
            Lst_SelectStatus.SelectedValue = DropDownValues(Index)
            Index = Index + 1
        End While
        Lst_SelectStatus.DataSource = DropDownValues
    End Sub
    ''' <summary>
    ''' Binds departments using each item's Id as value and Name as text. The department filter
    ''' parses the Id as an integer. On error the list is left empty.
    ''' </summary>
    Private Sub LoadDepartment()
        Dim list As New ArrayList
        DepartmentManagement.GetDepartmentNamesList(list, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If
        If list.Count > 0 Then
            Lst_FilterDepartment.DataSource = list
            Lst_FilterDepartment.DataValueField = "Id"
            Lst_FilterDepartment.DataTextField = "Name"
            Lst_FilterDepartment.DataBind()
        End If


    End Sub
    ''' <summary>
    ''' Only companies permitted by the user's company list and AccessInvisible setting are offered.
    ''' The Id values feed the CompanyId In(...) clause.
    ''' </summary>
    Private Sub LoadCompany()
        Dim list As New ArrayList
        Dim Company As New RecordList
        CompanyManagement.GetCompanyNamesList(list, CType(Session("LoginUser"), User).AccessInvisible, CType(Session("LoginUser"), User).CompanyIdList, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If
        If list.Count > 0 Then
            Lst_FilterCompany.DataSource = list
            Lst_FilterCompany.DataValueField = "Id"
            Lst_FilterCompany.DataTextField = "Name"
            Lst_FilterCompany.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' The "All" entry with Id 0 is put first, and the same list is passed to the category lookup
    ''' and then bound. Value "0" is what the employee filter treats as "no category condition".
    ''' </summary>
    Private Sub LoadCategory()
        objError = New ErrorObj
        Dim list As New ArrayList

        Dim Rec As New RecordList
        Rec.Id = 0
        Rec.Name = "All"
        list.Add(Rec)
        CategoryManagement.GetCategoryNamesList(list, objError)
        If objError.Message <> "" Then

            Exit Sub
        End If
        If list.Count > 0 Then

            drp_EmployeeCategory.DataSource = list
            drp_EmployeeCategory.DataValueField = "Id"
            drp_EmployeeCategory.DataTextField = "Name"
            drp_EmployeeCategory.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Fills the employment type drop-down with "All" followed by the type strings. Each item's
    ''' value equals its text, which the filter relies on when comparing against "All".
    ''' </summary>
    Private Sub LoadEmployeeType()
        Dim objError = New ErrorObj
        Dim list = New ArrayList
        EmployeeManagement.GetEmployeementTypeFromEmployee(list, objError)
        If objError.Message = "" Then
            If list.Count > 0 Then
                drp_EmployeeDesignation.DataSource = list

                drp_EmployeeType.Items.Add("All")
                Dim Item As String
                For Each Item In list
                    drp_EmployeeType.Items.Add(Item)
                Next


            End If
        End If

    End Sub

    ''' <summary>
    ''' Only shifts of type "Shift" are offered. Their Id values feed the ShiftId In(...) clause.
    ''' </summary>
    Private Sub LoadShift()
        Dim list As New ArrayList
        Dim Shift As New RecordList, ShiftType = "Shift"


        ShiftManagement.GetShiftNamesListByShiftType(ShiftType, list, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If
        If list.Count > 0 Then

            Lst_FilterShift.DataSource = list
            Lst_FilterShift.DataValueField = "Id"
            Lst_FilterShift.DataTextField = "Name"
            Lst_FilterShift.DataBind()



        End If
    End Sub
    ''' <summary>
    ''' "All" goes first, followed by the designation strings, so each item's value equals its text
    ''' for the Like clause in the filter.
    ''' </summary>
    Private Sub LoadDesignation()

        Dim objError = New ErrorObj
        Dim list = New ArrayList

        EmployeeManagement.GetDesignationFromEmployee(list, objError)
        If objError.Message = "" Then
            If list.Count > 0 Then
                drp_EmployeeDesignation.DataSource = list

                drp_EmployeeDesignation.Items.Add("All")
                Dim Item As String
                For Each Item In list
                    drp_EmployeeDesignation.Items.Add(Item)
                Next


            End If
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as designations: "All" first, then location strings whose values equal their
    ''' text.
    ''' </summary>
    Private Sub LoadLocation()
        objError = New ErrorObj
        Dim list As New ArrayList

        EmployeeManagement.GetLocationFromEmployee(list, objError)
        If objError.Message <> "" Then
            Exit Sub
        End If
        If list.Count > 0 Then
            drp_EmployeeLocation.DataSource = list
            drp_EmployeeLocation.Items.Add("All")
            Dim Item As String
            For Each Item In list
                drp_EmployeeLocation.Items.Add(Item)
            Next

        End If

    End Sub
#End Region


    ''' <summary>
    ''' Writes the AttendanceLog rows as comma-separated text and ends the response. Commas inside
    ''' values are replaced with spaces so they cannot shift columns. Each row ends with CR LF. The
    ''' date text written by Calculate_Daily_Attendance is parsed back and written as yyyy-MM-dd.
    ''' </summary>
    Public Sub ExportToExcelDailyAttendance(ByVal EmployeeDataTable As DataTable)

        Dim result As String = ""

        'First we will write the headers.
        result = "Date, Employee Code ,Employee Name,Company ,Department,Category ,Degination,Grade ,Team,Shift, In Time ,Out Time , Duration ,Late By ,Early By ,Status ,Punch Records ,Overtime" & vbCr & vbLf

        For i As Integer = 0 To EmployeeDataTable.Rows.Count - 1

            result = result & CDate(EmployeeDataTable.Rows(i)("AttendanceDate")).ToString("yyyy-MM-dd").Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("EmployeeCode").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("EmployeeName").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Company").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Department").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Category").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Designation").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Grade").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Team").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("ShiftName").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("InTime").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("OutTime").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Duration").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("LateBy").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("EarlyBy").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Status").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("PunchRecords").ToString().Replace(",", " ")
            result = result & "," & EmployeeDataTable.Rows(i)("Overtime").ToString().Replace(",", " ") & vbCr & vbLf

        Next

        ' The file is named .csv but sent with the Excel MIME type, so browsers tend to open it in
        ' a spreadsheet program.
        Response.AddHeader("Content-Disposition", "attachment; filename=DailyAttendanceLogsDetails.csv")
        Response.ContentType = "application/vnd.ms-excel"
        Response.Write(result)
        Response.Flush()
        Response.End()

    End Sub

    Protected Sub drp_ReportType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drp_ReportType.SelectedIndexChanged


    End Sub

    ''' <summary>
    ''' Polls every three seconds for progress that a background thread leaves in session. The
    ''' status text is shown as it arrives. When it reads "End", the thread stored in session is
    ''' aborted, both session entries are cleared, the timer stops and the Generate button is
    ''' enabled again. With no status stored, the timer stops at once and the button is enabled
    ''' again.
    ''' </summary>
    Protected Sub ProcessTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ProcessTimer.Tick
        ProcessTimer.Interval = 3000
        If Not Session("ProcessAttendanceThreadStatus") Is Nothing Then
            lblStatus.ForeColor = System.Drawing.Color.Blue
            lblStatus.Text = Session("ProcessAttendanceThreadStatus")
            If Session("ProcessAttendanceThreadStatus") = "End" Then
                Dim objTh As Threading.Thread = CType(Session("ProcessAttendanceThread"), Threading.Thread)
                objTh.Abort()
                Session("ProcessAttendanceThread") = Nothing
                Session("ProcessAttendanceThreadStatus") = Nothing
                ProcessTimer.Enabled = False
                btn_GenerateReport.Enabled = True
                DisplayMessageBox("Attendance Calculated Successfully")
            End If

        Else
            ProcessTimer.Enabled = False
            btn_GenerateReport.Enabled = True
        End If
    End Sub
End Class
