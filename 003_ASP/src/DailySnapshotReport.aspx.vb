' Builds a downloadable daily punch snapshot report from attendance logs for employees chosen with
' on-page filters. On the first request Page_Load checks the session token, the license limits and
' the GenerateReports permission, then fills the date, time, report-type and employee filter
' controls. Clicking generate validates the date and time range, turns the filter controls into a
' DataTable-style filter string, fetches the matching employees and hands them to
' Generate_Daily_Attendence. That method loads log rows into the shared ObjSourceDataset and
' builds LogRecords rows per employee with Calculate_Basic_LogSnapshotReport according to the
' selected report type. It then adds a ReportDetails header row and renders the RDLC report
' straight to the response as a file attachment.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Utilities
Imports Microsoft.Reporting.WebForms
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind page whose markup controls are the WithEvents fields below. A new page instance
''' serves every request, so ReportType, ObjSourceDataset and IsShortWorkedReport only carry state
''' between method calls within one request.
''' </summary>
Public Class Reports_DailySnapshotReport
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents MyHeader As header
    Protected WithEvents lbl_GroupBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents drp_GroupOrder As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateDD As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateMM As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateYYYY As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateDD As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateMM As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateYYYY As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_ReportType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_StartHour As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_StartMinuts As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EndHour As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EndMinuts As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_FilterEmployee As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chk_Exact As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents drp_EmployeeCategory As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeDesignation As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeLocation As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_FilterCompany As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_FilterDepartment As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Lst_FilterCompany As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Lst_FilterDepartment As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents rdo_SelectAllCompany As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllCompany As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_SelectAllDepartment As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllDepartment As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The selected item's Value is passed unchanged to LocalReport.Render as the render format
    ''' name, so each option's value must be a format the local report renderer accepts.
    ''' </summary>
    Protected WithEvents rbtn_FileFormat As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chk_RecalculateAttendance As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_ShowCompanyLogo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btn_GenerateReport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its Title becomes the download file name in GeneratePDFReport and GenerateImageReport, and
    ''' Page_Load changes that title when the query string Id is 1.
    ''' </summary>
    Protected WithEvents ReportProtoType As Global.DrameTec.Window.Window
    Protected WithEvents Lnk_SelectAllCompany As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllCompany As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_SelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Generate_Daily_Attendence replaces this with a new ReportViewer before attaching data
    ''' sources, so the rendered report comes from that new instance.
    ''' </summary>
    Protected WithEvents ReportViewer1 As Global.Microsoft.Reporting.WebForms.ReportViewer
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Error holder shared by the Load helpers and btn_GenerateReport_Click. Several methods assign
    ''' a new instance before use, so an earlier message does not carry into the next check.
    ''' </summary>
    Dim objError As New ErrorObj
    ''' <summary>
    ''' Text of the selected report type. Generate_Daily_Attendence sets it and GetReportDetails
    ''' reads it to suffix the report name, so it stays empty until that assignment runs.
    ''' </summary>
    Dim ReportType As String

    ''' <summary>
    ''' Read by Calculate_Daily_Attendance to keep only days whose worked minutes fall short of the
    ''' shift length; btn_GenerateReport_Click resets it to False at the start of each generation.
    ''' </summary>
    Dim IsShortWorkedReport As Boolean = False
    ''' <summary>
    ''' Log rows for the requested range, filled through the ByRef parameter of LoadReportData and
    ''' then filtered per employee by the Calculate methods.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session token must equal the AuthToken cookie. A missing value on either side, or
        ' any mismatch, sends the user to the logout page, and Response.Redirect ends the current
        ' response by default, so nothing below runs in that case.
        If ((Session("AuthToken") IsNot Nothing) AndAlso (Request.Cookies("AuthToken") IsNot Nothing)) Then
            If (Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value)) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        If Session("LoginUser") Is Nothing Then
            ' The script navigates the parent window rather than this page, so when the page sits
            ' inside a frame the whole window goes back to the start page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Setup runs only on the first request. On postbacks the controls keep their items and
            ' selections through view state, and running the loaders again would add duplicate
            ' items because they append with Items.Add.
            If Page.IsPostBack = False Then
                ' License and permission checks come before any control is filled, so a request
                ' that fails either check is redirected before the lookup data is queried.
                CheckLicenseKeyLimit()
                CheckPermission()
                LoadDateInFromDateDrp()
                LoadDateInToDateDrp()
                LoadReportType()
                drp_ReportType.Text = "Basic Report"
                LoadCompany()
                LoadDepartment()
                LoadCategory()
                LoadEmployeeType()
                LoadTimings()
                LoadDesignation()
                LoadLocation()
                ' Both date pickers default to today; the values set here must exist among the
                ' items LoadCalender added.
                Drp_FromDateDD.SelectedValue = Now.Date.Day
                Drp_FromDateMM.SelectedValue = Now.Date.Month
                Drp_FromDateYYYY.SelectedValue = Now.Date.Year
                Drp_ToDateDD.SelectedValue = Now.Date.Day
                Drp_ToDateMM.SelectedValue = Now.Date.Month
                Drp_ToDateYYYY.SelectedValue = Now.Date.Year
                ' Query string Id=1 relabels the window title, which also becomes the download
                ' file name, and locks the report-type dropdown at its current selection.
                Dim QueryId As String = Request.QueryString("Id")
                If QueryId = "1" Then
                    ReportProtoType.Title = "Employee Wise Attendance Report"
                    drp_ReportType.Enabled = False
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The start time defaults to midnight and the end time to the current hour and minute, so an
    ''' unchanged form covers the day up to now. The selected values are two-digit strings that must
    ''' match the items LoadTime adds; for example, at 7:05 the end is "07" and "05".
    ''' </summary>
    Sub LoadTimings()
        CommonFunctions.LoadTime(drp_StartHour, drp_StartMinuts)
        drp_StartHour.SelectedValue = "00"
        drp_StartMinuts.SelectedValue = "00"

        CommonFunctions.LoadTime(drp_EndHour, drp_EndMinuts)
        drp_EndHour.SelectedValue = Now.ToString("HH")
        drp_EndMinuts.SelectedValue = Now.ToString("mm")
    End Sub
    ''' <summary>
    ''' Counts employees and devices, then applies one of three rules chosen by the license flags in
    ''' the MasterSettings session object. An invalid non-trial license fails when it has expired or
    ''' when there are more than 5 devices or 200 employees. An invalid trial license fails only on
    ''' those fixed limits. Any other license is held to the device and employee limits stored in
    ''' the settings. Every failure redirects to the violation page.
    ''' </summary>
    Sub CheckLicenseKeyLimit()
        Dim EmployeeTotalCount As Integer = 0
        Dim DeviceTotalCount As Integer = 0
        Dim objError As New ErrorObj
        EmployeeManagement.getEmployeeAndDeviceCount(EmployeeTotalCount, DeviceTotalCount, objError)
        If (Not CType(Session("MasterSettings"), MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), MasterSettings).IsTrialLicense) Then
            Dim ExpiryDate As Date = CType(Session("MasterSettings"), MasterSettings).ExpiryDate
            ' The dates are compared as yyyy-MM-dd strings. Their text order matches calendar
            ' order because the year comes first and every field is zero-padded, so an expiry one
            ' day before today gives the smaller string and fails.
            If (ExpiryDate.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd")) Or (DeviceTotalCount > 5 Or EmployeeTotalCount > 200) Then
                'throw error
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf (Not CType(Session("MasterSettings"), MasterSettings).IsValidLicense And CType(Session("MasterSettings"), MasterSettings).IsTrialLicense) Then
            If (DeviceTotalCount > 5 Or EmployeeTotalCount > 200) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            ' When the device count is 990 or more, the licensed limits are not checked at all.
            ' Below that, exceeding either the device limit or the employee limit fails.
            If DeviceTotalCount < 990 AndAlso ((DeviceTotalCount > CType(Session("MasterSettings"), MasterSettings).LDevices) Or EmployeeTotalCount > CType(Session("MasterSettings"), MasterSettings).LEmployees) Then
                'throw error
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Requires GenerateReports among the logged-in user's permission names; without it the user is
    ''' sent to the permissions page.
    ''' </summary>
    Sub CheckPermission()
        Dim PermissionAllowed As Boolean = CType(Session("LoginUser"), User).PermissionNameList.Contains("GenerateReports")
        If Not PermissionAllowed Then
            'throw error
            Response.Redirect("~/UserPermissions.aspx")
        End If

    End Sub
    ''' <summary>
    ''' Validates the date and time inputs, builds the employee filter, loads the matching employees
    ''' and passes them, together with the combined filter and the timestamp range, to
    ''' Generate_Daily_Attendence. Each validation failure writes a message to lblStatus and returns
    ''' before any report work.
    ''' </summary>
    Protected Sub btn_GenerateReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_GenerateReport.Click

        ' Reset so this request always produces the full report rather than the short-worked
        ' subset.
        Me.IsShortWorkedReport = False

        Dim FilterExpressionForEmployeeMaster As String = ""
        Dim FilterExpressionForAttendenceLogs As String = ""
        Dim FilterExpression As String = ""
        Dim objEmployeeList As New ArrayList
        Dim ReportFromDate As String = ""
        Dim ReportToDate As String = ""

        Dim ReportCriteriaForWorkedDateRange As String = ""
        Dim EndDateTime As Date
        Dim StartDateTime As Date
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' These display-text dates are overwritten further down with timestamp strings before they
        ' are used.
        ReportFromDate = Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text
        ReportToDate = Drp_ToDateYYYY.SelectedItem.Text & "-" & Drp_ToDateMM.SelectedItem.Text & "-" & Drp_ToDateDD.SelectedItem.Text

        'date should be saved in Format yyyy-MM-dd
        Dim ReportFromDate_NewFormat As String = Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value
        ' The date is built from the item Values and checked with CommonFunctions.ValidateTime
        ' before any conversion to Date, so a rejected value never reaches the CType calls below.
        Dim ReportToDate_NewFormat As String = Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value
        If CommonFunctions.ValidateTime(ReportFromDate_NewFormat) = False Then
            DisplayMessageBox("Invalid From Date.")
            Exit Sub
        End If
        ' The start timestamp is assembled as yyyy-MM-dd HH:mm. Parsing and reformatting the date
        ' pads single-digit month and day values, so a month value of 3 becomes 03.
        Dim WorkDateRange(4) As String
        WorkDateRange(0) = CType(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value, Date).ToString("yyyy-MM-dd")
        WorkDateRange(1) = " "
        WorkDateRange(2) = drp_StartHour.SelectedValue
        WorkDateRange(3) = ":"
        WorkDateRange(4) = drp_StartMinuts.SelectedValue
        'date should be saved into Format yyyy-MM-dd having time also.
        ReportFromDate = String.Concat(WorkDateRange)
        ' The end timestamp is assembled the same way, from the From-date dropdowns with the end
        ' hour and minute.
        Dim WorkDateRangeTo(4) As String
        WorkDateRangeTo(0) = CType(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value, Date).ToString("yyyy-MM-dd")
        WorkDateRangeTo(1) = " "
        WorkDateRangeTo(2) = drp_EndHour.SelectedValue

        WorkDateRangeTo(3) = ":"
        WorkDateRangeTo(4) = drp_EndMinuts.SelectedValue
        'date should be saved into Format yyyy-MM-dd having time also.
        ReportToDate = String.Concat(WorkDateRangeTo)

        If CommonFunctions.ValidateTime(ReportToDate_NewFormat) = False Then
            DisplayMessageBox("Invalid To Date.")
            Exit Sub
        End If
        ' Both strings parse to dates with times, so the comparison includes hours and minutes;
        ' for example, a start of 10:00 and an end of 09:30 on the same day are rejected.
        StartDateTime = CType(ReportFromDate, Date)
        EndDateTime = CType(ReportToDate, Date)
        If StartDateTime > EndDateTime Then
            DisplayMessageBox("To Date  must be Greater than From Date.")
            Exit Sub
        End If

        'Employee Master
        If GetFilterExpressionForEmployeeArrayList(FilterExpressionForEmployeeMaster) = False Then
            Return
        Else
            EmployeeManagement.GetEmployeeDetailsInArraylist(CType(Session("LoginUser"), User).CompanyIdList, CType(Session("LoginUser"), User).AccessInvisible, FilterExpressionForEmployeeMaster, objEmployeeList, objError, Nothing)
            If objError.Message = "" Then
                ' An empty employee list stops here with a message. The attendance-log filter is
                ' always empty, so the combined expression equals the employee filter.
                If objEmployeeList.Count <= 0 Then
                    DisplayMessageBox("No Record Found")
                    Return
                ElseIf objError.Message = "" Then
                    If GetFilterExpressionForAttendenceLogs(FilterExpressionForAttendenceLogs) = False Then
                        Return
                    Else
                        FilterExpression = FilterExpressionForAttendenceLogs & FilterExpressionForEmployeeMaster
                    End If
                End If
            Else
                DisplayMessageBox(objError.Message)
                Return
            End If
        End If
        ' Reached only when every check has passed and the combined filter has been set.
        Generate_Daily_Attendence(FilterExpression, ReportFromDate, ReportToDate, objEmployeeList)
    End Sub
    ''' <summary>
    ''' Appends the timestamp range to the filter as DataTable date literals and asks
    ''' ReportManagement to fill the dataset in ascending order. The employee filter always ends
    ''' with EmployeeId&gt;0, so on the button path the first branch is taken, giving for example
    ''' '... EmployeeId&gt;0 and LogDate &gt;= #&lt;from&gt; # and LogDate &lt;= #&lt;to&gt;# '. An
    ''' error only shows a message; the caller then checks the table count.
    ''' </summary>
    Private Sub LoadReportData(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef ObjSourceDataset As DataSet)
        If FilterExpression <> "" Then
            FilterExpression = FilterExpression & " and " & "LogDate >= #" + FromDate + " # and "
        Else
            FilterExpression = FilterExpression & "  LogDate >= #" + FromDate + "# and "
        End If
        FilterExpression = FilterExpression & "LogDate <= #" + ToDate + "# "
        Dim ObjErr As New ErrorObj
        ' The range is passed a second time as separate arguments, so the library receives both
        ' the filter text and the bounds.
        ReportManagement.GetEmployeeLogDetailsByDatasset(ObjSourceDataset, FilterExpression, ObjErr, FromDate, ToDate, " Asc")
        If ObjErr.Message <> "" Then

            DisplayMessageBox(ObjErr.Message)
        End If

    End Sub
    ''' <summary>
    ''' Recalculates attendance for each employee id matching the filter over the date range. When
    ''' the recalculate box is ticked, existing attendance rows are deleted first. The loop stops at
    ''' the first employee whose calculation returns a message and shows that message, so the
    ''' employees after it are not processed.
    ''' </summary>
    Private Sub calculateAttendance(ByVal FromDate As Date, ByVal Todate As Date, ByVal FilterExpression As String)
        Dim EmployeeIdList As New ArrayList
        EmployeeManagement.GetEmployeeIdList(EmployeeIdList, CType(Session("LoginUser"), User).CompanyIdList, FilterExpression, " asc")
        'EmployeeList from employeemaster
        Dim Cnt As Integer = 0
        Dim LogResult As String = ""
        Dim SourceDataSet1 As DataSet = Nothing
        Dim objErrorCalculateAttendence As New ErrorObj
        If chk_RecalculateAttendance.Checked Then 'if user want to recalculate attendence then physically delete data from attendence logs
            ' The deletion is limited to the user's companies, the filter and the range, and the
            ' same checkbox value is passed to every per-employee calculation.
            CalculateAttendenceManagement.DeleteAttendanceLogByFilter(CType(Session("LoginUser"), User).CompanyIdList, FilterExpression, FromDate, Todate, objError)
            If objErrorCalculateAttendence.Message <> "" Then
                DisplayMessageBox(objErrorCalculateAttendence.Message)
                Exit Sub
            End If
        End If
        While (Cnt < EmployeeIdList.Count)
            LogResult = CalculateAttendenceManagement.CalculateEmployeeAttendance(EmployeeIdList.Item(Cnt), FromDate, Todate, SourceDataSet1, FilterExpression, chk_RecalculateAttendance.Checked, False)
            If LogResult <> "" Then
                DisplayMessageBox(LogResult)
                Exit While
            End If
            Cnt = Cnt + 1
        End While
    End Sub
    ''' <summary>
    ''' Returns an empty filter and True, so it never blocks report generation and adds nothing to
    ''' the combined expression.
    ''' </summary>
    Private Function GetFilterExpressionForAttendenceLogs(ByRef FilterExpression As String) As Boolean

        FilterExpression = ""
        Return True
    End Function


    ''' <summary>
    ''' Builds a DataTable-style filter from the employee, company and department controls. Each
    ''' clause ends with ' and ', and the expression is closed with ' EmployeeId&gt;0', so any
    ''' number of clauses, including none, yields valid syntax; an exact code E01 gives "
    ''' EmployeeCode='E01' and  EmployeeId&gt;0". It returns False after showing a message when a
    ''' company or department filter is ticked with nothing selected.
    ''' </summary>
    Private Function GetFilterExpressionForEmployeeArrayList(ByRef FilterExpression As String) As Boolean
        FilterExpression = ""

        'Employee detail filteration
        If chk_FilterEmployee.Checked = True Then
            If (chk_Exact.Checked = True) Then
                If txt_EmployeeCode.Text <> "" Then
                    ' Single quotes are doubled so a value containing an apostrophe stays inside
                    ' the quoted literal instead of ending it.
                    FilterExpression = FilterExpression & " EmployeeCode='" & txt_EmployeeCode.Text.Replace("'", "''") & "' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName='" & txt_EmployeeName.Text.Replace("'", "''") & "' and "
                End If

            Else
                If txt_EmployeeCode.Text <> "" Then
                    ' Without Exact, both the code and the name become substring matches using
                    ' Like with % on both sides.
                    FilterExpression = FilterExpression & " EmployeeCode Like '%" & txt_EmployeeCode.Text.Replace("'", "''") & "%' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName Like '%" & txt_EmployeeName.Text.Replace("'", "''") & "%' and "
                End If

            End If
            'Designation
            If drp_EmployeeDesignation.SelectedItem IsNot Nothing Then
                ' The All item added by the loaders disables this clause. Any other choice is
                ' matched as a substring, not as an exact value.
                If drp_EmployeeDesignation.SelectedItem.Value <> "All" Then
                    FilterExpression = FilterExpression & " Designation Like '%" & drp_EmployeeDesignation.Text.Replace("'", "''") & "%' and "
                End If
            End If
            'Location
            If drp_EmployeeLocation.SelectedItem IsNot Nothing Then
                If drp_EmployeeLocation.SelectedValue <> "All" Then
                    FilterExpression = FilterExpression & " Location Like '%" & drp_EmployeeLocation.Text.Replace("'", "''") & "%' and "
                End If
            End If

            'Employee Type
            If drp_EmployeeType.SelectedItem IsNot Nothing Then
                If drp_EmployeeType.SelectedItem.Value <> "All" Then
                    FilterExpression = FilterExpression & " EmployementType Like '%" & drp_EmployeeType.Text.Replace("'", "''") & "%' and "
                End If
            End If
            ' Category Id 0 is the All entry that LoadCategory puts first. Any other value is
            ' converted with CInt, so only a number reaches the expression.
            If drp_EmployeeCategory.SelectedItem.Value <> "0" Then
                FilterExpression = FilterExpression & " CategoryId=" & CInt(drp_EmployeeCategory.SelectedValue).ToString() & " and "
            End If

        End If
        'Company Fileration
        If chk_FilterCompany.Checked = True Then
            ' Item values are converted with CInt before joining, so only numbers reach the In
            ' list; selected ids 1 and 3 give ' CompanyId In(1,3) and '.
            If Lst_FilterCompany.Rows <> 0 Then

                Dim CompanyId As String = ""
                Dim chk_CountCompanyChecked As Integer = 0
                For Each LstItem As System.Web.UI.WebControls.ListItem In Lst_FilterCompany.Items
                    If LstItem.Selected Then
                        CompanyId = CompanyId + CInt(LstItem.Value).ToString() + ","
                    End If
                Next
                ' When the select-all radio is checked, no company clause is added and every
                ' company the employee query already allows stays in.
                If rdo_SelectAllCompany.Checked = False Then
                    If CompanyId <> "" Then
                        ' Drops the trailing comma the loop leaves behind.
                        CompanyId = CompanyId.Substring(0, CompanyId.Length - 1)
                        FilterExpression = FilterExpression & " CompanyId In(" & CompanyId & ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Company.")
                        GetFilterExpressionForEmployeeArrayList = False
                        Exit Function
                    End If
                End If
            Else
                DisplayMessageBox("Please select Atleast One Company.")
                GetFilterExpressionForEmployeeArrayList = False
                Exit Function
            End If
        End If
        'department filteration
        If chk_FilterDepartment.Checked = True Then
            ' Departments follow the company rules: numeric ids are joined into an In list, the
            ' clause is skipped when select-all is checked, and an error is shown when nothing is
            ' selected.
            If Lst_FilterDepartment.Rows <> 0 Then

                Dim DepartmentId As String = ""
                For Each LstItem As System.Web.UI.WebControls.ListItem In Lst_FilterDepartment.Items
                    If LstItem.Selected Then
                        DepartmentId = DepartmentId + CInt(LstItem.Value).ToString() + ","
                    End If
                Next

                If rdo_SelectAllDepartment.Checked = False Then
                    If DepartmentId <> "" Then
                        DepartmentId = DepartmentId.Substring(0, DepartmentId.Length - 1)
                        FilterExpression = FilterExpression & " DepartmentId In(" & DepartmentId & ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Department.")
                        GetFilterExpressionForEmployeeArrayList = False
                        Exit Function
                    End If
                End If
            Else
                DisplayMessageBox("Please select Atleast One Department.")
                GetFilterExpressionForEmployeeArrayList = False
                Exit Function
            End If
        End If
        ' Closing clause that absorbs the trailing ' and ' left by the earlier clauses.
        FilterExpression = FilterExpression & " EmployeeId>0"

        GetFilterExpressionForEmployeeArrayList = True
    End Function
    ''' <summary>
    ''' Adds one header row to the ReportDetails table with the formatted range, the print time and
    ''' the logged-in user's login and role. The columns are added only on first use, with names
    ''' copied from a temporary table; later calls just add the row.
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)

        'Create the report details table if it has no columns yet.
        If TargetDataset.Tables("ReportDetails").Columns.Count = 0 Then

            Dim ObjDt As DataTable
            'Creating Source table

            ObjDt = New DataTable
            ObjDt.Columns.Add("ReportName")
            ObjDt.Columns.Add("FromDate")
            ObjDt.Columns.Add("ToDate")
            ObjDt.Columns.Add("PrintDate")
            ObjDt.Columns.Add("UserName")
            ObjDt.Columns.Add("UserRole")
            ObjDt.TableName = "AttendanceDetails_ReportDetails"
            For Each col As DataColumn In ObjDt.Columns
                TargetDataset.Tables("ReportDetails").Columns.Add(col.ColumnName)
            Next

            'Creating Target table(s)
        End If

        Dim ObjRow2 As DataRow = TargetDataset.Tables("ReportDetails").NewRow
        ' FromDate and ToDate arrive as yyyy-MM-dd HH:mm strings and are shown in MMM dd yyyy
        ' form, which drops the time.
        ObjRow2("FromDate") = CType(FromDate, DateTime).ToString("MMM dd yyyy")
        ObjRow2("ToDate") = CType(ToDate, DateTime).ToString("MMM dd yyyy")
        ' With ReportType 'Punched' and the name 'Daily Attendance Report', the stored name is
        ' 'Daily Attendance Report (Punched)'.
        If ReportType = "" Then
            ObjRow2("ReportName") = ReportName
        Else
            ObjRow2("ReportName") = ReportName & " (" & ReportType & ")"
        End If

        ObjRow2("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")
        ObjRow2("UserName") = CType(Session("LoginUser"), User).Login
        ObjRow2("UserRole") = CType(Session("LoginUser"), User).RoleName
        TargetDataset.Tables("ReportDetails").Rows.Add(ObjRow2)


    End Sub
    ''' <summary>
    ''' Loads the log rows and builds the snapshot rows for every employee. Both tables are then
    ''' attached to a new ReportViewer under the data source names the RDLC files expect, the layout
    ''' is picked by report type, and the report is rendered. ShowLogo is passed as 'Y' or 'N'. When
    ''' no LogRecords row was produced, a message is shown instead of rendering.
    ''' </summary>
    Sub Generate_Daily_Attendence(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        Dim ShowCompanyLogo As String = "N"
        If chk_ShowCompanyLogo.Checked Then
            ShowCompanyLogo = "Y"
        End If
        Dim EmployeeIdx As Integer = 0
        Dim ReportError As New ErrorObj
        Dim ObjDailyAttendance As New AttendanceDetails
        Dim ObjEmployee As New Employee

        ' Must be set before GetReportDetails runs, because that method reads this field to name
        ' the report.
        ReportType = drp_ReportType.SelectedItem.Text
        'Reading events from attendence logs
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        ' Only a dataset with no table at all stops here. A table with zero rows still continues,
        ' and in All mode it produces a 'Not Punched' row for each employee.
        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub
        End If
        ' Each employee is processed on its own against the same source dataset; the ArrayList
        ' items are passed where an Employee is expected.
        While EmployeeIdx < objEmployeeList.Count
            Calculate_Basic_LogSnapshotReport(ObjSourceDataset, ObjDailyAttendance, CType(FromDate, Date), CType(ToDate, Date), objEmployeeList.Item(EmployeeIdx), ReportType)

            EmployeeIdx = EmployeeIdx + 1
        End While

        'Retieve the Report Details (Report name from date to date print date 
        'and print user, and then add it to SourceDataset along with the main report data
        GetReportDetails(ObjDailyAttendance, FromDate, ToDate, "Daily Attendance Report")

        'Filling data source in report
        Dim ReportDataSource1 As New ReportDataSource()
        ' These names must match the dataset names declared in the RDLC layouts, or the local
        ' report cannot bind its data.
        ReportDataSource1.Name = "AttendanceDetails_LogRecords"
        ReportDataSource1.Value = ObjDailyAttendance.Tables("LogRecords")
        'Filling data source in report
        Dim ReportDataSource2 As New ReportDataSource()
        ReportDataSource2.Name = "AttendanceDetails_ReportDetails"
        ReportDataSource2.Value = ObjDailyAttendance.Tables("ReportDetails")
        ' A new viewer is created and its data sources cleared, so only the two tables and the
        ' parameter below reach this render.
        ReportViewer1 = New Microsoft.Reporting.WebForms.ReportViewer
        ReportViewer1.LocalReport.EnableExternalImages = True
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(ReportDataSource1)
        ReportViewer1.LocalReport.DataSources.Add(ReportDataSource2)
        'passing parameters
        Dim params As New List(Of ReportParameter)

        Dim param As New ReportParameter("ShowLogo", ShowCompanyLogo)
        params.Add(param)
        ' Direction-In and Direction-Out use their own layouts; All, Punched and Not Punched share
        ' the default layout.
        If ReportType = "Direction-In" Then
            ReportViewer1.LocalReport.ReportPath = "Reports/LogSnapShotReportIn.rdlc"
        ElseIf ReportType = "Direction-Out" Then
            ReportViewer1.LocalReport.ReportPath = "Reports/LogSnapShotReportOut.rdlc"
        Else
            ReportViewer1.LocalReport.ReportPath = "Reports/LogSnapShotReport.rdlc"
        End If

        ReportViewer1.LocalReport.SetParameters(params)
        ' GeneratePDFReport ends the response, so nothing after it runs when rows exist.
        If ObjDailyAttendance.Tables("LogRecords").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No LogRecords exists .")
        End If

    End Sub
    ''' <summary>
    ''' Adds at most one LogRecords row for one employee, built from that employee's log rows sorted
    ''' by LogDate. The report type decides both whether a row is added and what its Direction and
    ''' DeviceName columns hold: joined punch times, a single last punch time, or the 'Not Punched'
    ''' marker.
    ''' </summary>
    Sub Calculate_Basic_LogSnapshotReport(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As Employee, ByVal ReportTy As String)


        Dim ObjDt As DataTable
        Dim ObjDv As DataView
        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            'Creating Source table

            ObjDt = New DataTable
            ObjDt.Columns.Add("EmployeeCode")
            ObjDt.Columns.Add("EmployeeName")
            ObjDt.Columns.Add("Company")
            ObjDt.Columns.Add("Department")
            ObjDt.Columns.Add("EmployementType")
            ObjDt.Columns.Add("Category")
            ObjDt.Columns.Add("LogDate")
            ObjDt.Columns.Add("Direction")
            ObjDt.Columns.Add("DeviceName")
            ObjDt.Columns.Add("Date", Type.GetType("System.DateTime"))
            ObjDt.Columns.Add("CompanyLogo")

            TargetDataset.Tables.Add("LogRecords")

            'Creating Target table(s)

        End If

        ' Filters the source to this employee's logs, oldest first, so the joined times and the
        ' last-punch lookups below follow time order.
        ObjDv = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "LogDate Asc", DataViewRowState.CurrentRows)
        ' The report day, taken from the range start. It fills the Date column and, when there is
        ' no punch, the LogDate column.
        Dim AttendanceDateNewFormat As Date = Fromdate.ToString("yyyy-MM-dd")
        Dim ObjDr1 As DataRow = TargetDataset.Tables("LogRecords").NewRow
        ' All: every employee gets a row. With logs, the identity columns come from the log rows,
        ' LogDate from the last log, and every punch time is joined into DeviceName; logs at
        ' 09:00:05 and 18:02:10 give '09:00:05;18:02:10;'. Without logs, the identity comes from
        ' the Employee object and Direction is 'Not Punched'.
        If ReportTy = "All" Then
            If ObjDv.Count > 0 Then
                Dim cntr As Integer = 0
                Dim DeviceName1 As String = ""
                While ObjDv.Count > cntr

                    ObjDr1("EmployeeCode") = ObjDv(cntr)("EmployeeCode")
                    ObjDr1("EmployeeName") = ObjDv(cntr)("EmployeeName")
                    ObjDr1("Department") = ObjDv(cntr)("DepartmentSName")
                    ObjDr1("Category") = ObjDv(cntr)("CategorySName")
                    ObjDr1("EmployementType") = ObjDv(cntr)("EmployementType")
                    ObjDr1("Company") = ObjDv(cntr)("CompanySName")
                    ObjDr1("LogDate") = CType(ObjDv(cntr)("LogDate"), Date).ToString("dd-MMM-yyyy")
                    ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                    ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                    ' A log value that cannot be converted to Date is skipped silently, and the
                    ' other times stay in the list.
                    Try
                        DeviceName1 = DeviceName1 & CType(ObjDv(cntr)("LogDate"), Date).ToString("HH:mm:ss;")
                    Catch ex As Exception

                    End Try
                    cntr = cntr + 1

                End While
                ObjDr1("DeviceName") = DeviceName1
                ObjDr1("Direction") = "Punched"
                TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)

            Else
                'No punch
                ObjDr1("EmployeeCode") = ObjEmployee.EmployeeCode
                ObjDr1("EmployeeName") = ObjEmployee.EmployeeName
                ObjDr1("Department") = ObjEmployee.DepartmentSName
                ObjDr1("Category") = ObjEmployee.CategorySName
                ObjDr1("EmployementType") = ObjEmployee.EmployementType
                ObjDr1("Company") = ObjEmployee.CompanySName
                ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                ObjDr1("LogDate") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                ObjDr1("DeviceName") = ""
                ObjDr1("Direction") = "Not Punched"
                ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)
            End If
        ElseIf ReportTy = "Punched" Then
            If ObjDv.Count > 0 Then
                Dim cntr As Integer = 0
                Dim DeviceName11 As String = ""
                While ObjDv.Count > cntr

                    ObjDr1("EmployeeCode") = ObjDv(cntr)("EmployeeCode")
                    ObjDr1("EmployeeName") = ObjDv(cntr)("EmployeeName")
                    ObjDr1("Department") = ObjDv(cntr)("DepartmentSName")
                    ObjDr1("Category") = ObjDv(cntr)("CategorySName")
                    ObjDr1("EmployementType") = ObjDv(cntr)("EmployementType")
                    ObjDr1("Company") = ObjDv(cntr)("CompanySName")
                    ObjDr1("LogDate") = CType(ObjDv(cntr)("LogDate"), Date).ToString("dd-MMM-yyyy")
                    ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                    ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                    Try
                        DeviceName11 = DeviceName11 & CType(ObjDv(cntr)("LogDate"), Date).ToString("HH:mm:ss;")
                    Catch ex As Exception

                    End Try
                    cntr = cntr + 1
                End While
                ObjDr1("DeviceName") = DeviceName11
                ObjDr1("Direction") = "Punched"
                TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)

            End If
        ElseIf ReportTy = "Not Punched" Then
            If ObjDv.Count <= 0 Then
                'No punch
                ObjDr1("EmployeeCode") = ObjEmployee.EmployeeCode
                ObjDr1("EmployeeName") = ObjEmployee.EmployeeName
                ObjDr1("Department") = ObjEmployee.DepartmentSName
                ObjDr1("Category") = ObjEmployee.CategorySName
                ObjDr1("EmployementType") = ObjEmployee.EmployementType
                ObjDr1("Company") = ObjEmployee.CompanySName
                ObjDr1("LogDate") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                ObjDr1("DeviceName") = ""
                ObjDr1("Direction") = "Not Punched"
                ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)
            End If
        ElseIf ReportTy = "Direction-In" Then
            If ObjDv.Count > 0 Then
                'here calculate for I/p direction 

                Dim cntr As Integer = 0
                Dim IsMissedOutPunch As Boolean = False
                ObjDr1("EmployeeCode") = ObjDv(cntr)("EmployeeCode")
                ObjDr1("EmployeeName") = ObjDv(cntr)("EmployeeName")
                ObjDr1("Department") = ObjDv(cntr)("DepartmentSName")
                ObjDr1("Category") = ObjDv(cntr)("CategorySName")
                ObjDr1("EmployementType") = ObjDv(cntr)("EmployementType")
                ObjDr1("Company") = ObjDv(cntr)("CompanySName")

                ObjDr1("LogDate") = CType(ObjDv(cntr)("LogDate"), Date).ToString("dd-MMM-yyyy")
                ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                Dim outdate As String = ""
                Dim ky As Integer = ObjDv.Count
                Dim out As Integer = ky Mod 2
                If out <> 0 Then
                    Try
                        IsMissedOutPunch = True
                        outdate = CType(ObjDv(ky - 1)("LogDate"), Date).ToString("HH:mm:ss")
                    Catch ex As Exception

                    End Try
                End If
                If IsMissedOutPunch Then
                    ObjDr1("DeviceName") = outdate
                    ObjDr1("Direction") = "Punched"
                    TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)
                End If
            End If
        ElseIf ReportTy = "Direction-Out" Then
            If ObjDv.Count > 0 Then

                Dim cntr As Integer = 0
                Dim IsMissedOutPunch As Boolean = False
                ObjDr1("EmployeeCode") = ObjDv(cntr)("EmployeeCode")
                ObjDr1("EmployeeName") = ObjDv(cntr)("EmployeeName")
                ObjDr1("Department") = ObjDv(cntr)("DepartmentSName")
                ObjDr1("Category") = ObjDv(cntr)("CategorySName")
                ObjDr1("EmployementType") = ObjDv(cntr)("EmployementType")
                ObjDr1("Company") = ObjDv(cntr)("CompanySName")
                ObjDr1("CompanyLogo") = ObjEmployee.CompanyLogo
                ObjDr1("LogDate") = CType(ObjDv(cntr)("LogDate"), Date).ToString("dd-MMM-yyyy")
                ObjDr1("Date") = AttendanceDateNewFormat.ToString("yyyy-MM-dd")
                Dim outdate As String = ""
                Dim ky As Integer = ObjDv.Count
                Dim out As Integer = ky Mod 2
                If out = 0 Then
                    Try
                        IsMissedOutPunch = True
                        outdate = CType(ObjDv(ky - 1)("LogDate"), Date).ToString("HH:mm:ss")
                    Catch ex As Exception

                    End Try
                End If
                If IsMissedOutPunch Then
                    ObjDr1("DeviceName") = outdate
                    ObjDr1("Direction") = "Punched"
                    TargetDataset.Tables("LogRecords").Rows.Add(ObjDr1)
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Builds one row per day of the range for one employee, spreading that day's punch records
    ''' into numbered Log columns, with odd slots for in and even slots for out. It reads
    ''' AttendanceDate, ShiftSName and PunchRecords from the source rows.
    ''' </summary>
    Sub Calculate_DailyINOUTPunch_Report(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As Employee)


        Dim ObjDt As DataTable
        Dim ObjDv As DataView
        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            'Creating Source table

            ObjDt = New DataTable
            ObjDt.Columns.Add("EmployeeCode")
            ObjDt.Columns.Add("EmployeeName")
            ObjDt.Columns.Add("Company")
            ObjDt.Columns.Add("Department")
            ObjDt.Columns.Add("EmployementType")
            ObjDt.Columns.Add("Category")
            ObjDt.Columns.Add("LogDate")
            ObjDt.Columns.Add("Direction")
            ObjDt.Columns.Add("DeviceName")
            ObjDt.Columns.Add("Date", Type.GetType("System.DateTime"))

            TargetDataset.Tables.Add("LogRecords")

            'Creating Target table(s)

        End If

        ObjDv = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        Dim AttendanceDateNewFormat As Date = Fromdate.ToString("yyyy-MM-dd")
        If ObjDv.Table.Rows.Count > 0 Then
            ' The Date is compared with a yyyy-MM-dd string, which VB converts back to a Date, so
            ' every day from the start through the end date is visited in order.
            While AttendanceDateNewFormat <= ToDate.ToString("yyyy-MM-dd")
                ' Selects this day's attendance row by matching AttendanceDate at midnight.
                Dim ObjDvDeviceId As New DataView(ObjDv.ToTable, "AttendanceDate =#" & AttendanceDateNewFormat.ToString("yyyy-MM-dd") & " 00:00# ", "", DataViewRowState.CurrentRows)
                Dim DvCounter As Integer = 0
                Dim ObjDr As DataRow = TargetDataset.Tables("LogRecords").NewRow
                ObjDr("EmployeeCode") = ObjEmployee.EmployeeCode
                ObjDr("EmployeeName") = ObjEmployee.EmployeeName
                ObjDr("Department") = ObjEmployee.DepartmentSName
                ObjDr("Category") = ObjEmployee.CategorySName
                ObjDr("EmployementType") = ObjEmployee.EmployementType
                ObjDr("Company") = ObjEmployee.CompanySName
                ObjDr("Date") = AttendanceDateNewFormat.ToString("dd-MMMM-yyyy")
                ObjDr("ShiftName") = ObjDvDeviceId.Item(DvCounter)("ShiftSName")

                ' PunchRecords is split on commas. Each unit is read as hour:minute:direction, and
                ' anything from '(' onward is ignored in the direction part.
                Dim PunchedString As String = ObjDvDeviceId.Item(DvCounter)("PunchRecords")
                Dim SingleUnit() As String
                SingleUnit = PunchedString.Split(",")
                Dim CurrentDirection As String = "in"
                Dim ExpectedPunchDirection As String = "in"
                Dim PunchDirection As String = ""
                Dim TotalPunchArrCnt As Integer = 1
                If SingleUnit.Length > 1 Then
                    ' Units are processed only while another element follows the current one, so
                    ' the final element is never read as a punch. The loop also exits when the
                    ' slot counter reaches exactly 10.
                    While SingleUnit.Length > DvCounter + 1
                        If TotalPunchArrCnt = 10 Then
                            Exit While
                        End If

                        Dim NextDvCounter As Integer = DvCounter + 1
                        Dim PunchTime As Date = CType(AttendanceDateNewFormat.ToString("yyyy-MM-dd ") & SingleUnit(DvCounter).Split(":")(0) & ":" & SingleUnit(DvCounter).Split(":")(1), Date)
                        If DvCounter + 1 <> SingleUnit.Length Then
                            ' Skips following units that lie within MinDiffBetweenTwoPunch minutes
                            ' of the current punch, so near-duplicate punches count once. With a
                            ' 5-minute setting, 09:01 after 09:00 is skipped and a later 18:00 is
                            ' the next punch processed.
                            While SingleUnit.Length > NextDvCounter + 1
                                Dim CompareDateTIme As Date = CType(AttendanceDateNewFormat.ToString("yyyy-MM-dd ") & SingleUnit(NextDvCounter).Split(":")(0) & ":" & SingleUnit(NextDvCounter).Split(":")(1), Date)
                                If Math.Abs(DateDiff(DateInterval.Minute, PunchTime, CompareDateTIme)) < CType(Session("MasterSettings"), MasterSettings).MinDiffBetweenTwoPunch Then
                                    NextDvCounter = NextDvCounter + 1
                                Else
                                    Exit While
                                End If


                            End While
                        End If
                        ' A unit without a direction takes the alternating direction, starting
                        ' with in. A unit with a direction uses it and sets CurrentDirection to
                        ' it, so a following unit without a direction repeats that same direction.
                        If SingleUnit(DvCounter).Split(":")(2).Split("(")(0) = "" Then
                            PunchDirection = CurrentDirection
                            If CurrentDirection = "in" Then
                                CurrentDirection = "out"
                            Else
                                CurrentDirection = "in"
                            End If
                        Else
                            PunchDirection = SingleUnit(DvCounter).Split(":")(2).Split("(")(0)
                            CurrentDirection = PunchDirection
                        End If


                        ' The counter jumps past every skipped near-duplicate, so the next pass
                        ' starts at the first unit outside the window.
                        DvCounter = NextDvCounter

                        ' Odd slots take in punches and even slots take out punches. A punch that
                        ' does not fit the current slot goes one slot further and the counter
                        ' moves by two, leaving a gap; two in punches in a row fill Log1 and Log3.
                        If PunchDirection = "in" And TotalPunchArrCnt Mod 2 = 1 Then
                            ObjDr("Log" & CStr(TotalPunchArrCnt)) = PunchTime.ToString("HH:mm")
                            TotalPunchArrCnt = TotalPunchArrCnt + 1

                        ElseIf PunchDirection = "out" And TotalPunchArrCnt Mod 2 = 0 Then
                            ObjDr("Log" & CStr(TotalPunchArrCnt)) = PunchTime.ToString("HH:mm")
                            TotalPunchArrCnt = TotalPunchArrCnt + 1
                        Else

                            ObjDr("Log" & CStr(TotalPunchArrCnt + 1)) = PunchTime.ToString("HH:mm")
                            TotalPunchArrCnt = TotalPunchArrCnt + 2
                        End If
                    End While
                End If
                ' A row is added for every day in the range, even when no punch was placed in any
                ' slot.
                TargetDataset.Tables("LogRecords").Rows.Add(ObjDr)
                AttendanceDateNewFormat = DateAdd(DateInterval.Day, 1, AttendanceDateNewFormat)
            End While
        End If

    End Sub
    ''' <summary>
    ''' For each day in the range that has an attendance row for the employee, adds two LogRecords
    ''' rows, one for the in time and one for the out time. A time of 1900-01-01 00:00 counts as no
    ''' punch, so Logdate then shows only the day and no device is set.
    ''' </summary>
    Sub Calculate_Last_DayStatus(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As Employee, Optional ByVal IsShortWorkedReport As Boolean = False)
        Dim i As Integer = 0
        Dim objDateFormat As New DateFormat
        Dim AttendanceDate As Date = CType(Fromdate, Date)
        Dim AttendanceDateNewFormat As Date = AttendanceDate.ToString("yyyy-MM-dd")
        Dim ObjDv As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If ObjDv.Count > 0 Then
            ' Steps one day per pass with DateAdd from Fromdate through ToDate inclusive; days
            ' without an attendance row add nothing.
            While AttendanceDateNewFormat <= CType(ToDate, Date).ToString("yyyy-MM-dd")
                Dim ObjDv2 As New DataView(ObjDv.ToTable, "AttendanceDate=#" & AttendanceDateNewFormat.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If ObjDv2.Count > 0 Then
                    Dim ObjDr As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    ObjDr("EmployeeCode") = ObjDv2.Item(0)("EmployeeCode")
                    ObjDr("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    ObjDr("EmployeeName") = ObjDv2.Item(0)("EmployeeName")
                    ObjDr("Department") = ObjDv2.Item(0)("DepartmentSName")
                    ObjDr("Company") = ObjDv2.Item(0)("CompanySName")
                    ObjDr("Date") = AttendanceDateNewFormat.ToString("dd-MM-yyyy")
                    Dim PunchDate As Date = ObjDv2.Item(0)("InTime")
                    If PunchDate.ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        ObjDr("Logdate") = AttendanceDateNewFormat.ToString("dd-MM-yyyy")
                    Else
                        ObjDr("Logdate") = CType(ObjDv2.Item(0)("InTime"), Date).ToString("dd-MM-yyyy HH:mm")
                        ObjDr("DeviceName") = ObjDv2.Item(0)("InDeviceId")
                    End If
                    ObjDr("Direction") = "IN"
                    TargetDataset.Tables("LogRecords").Rows.Add(ObjDr)

                    Dim ObjDrOUT As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    ObjDrOUT("EmployeeCode") = ObjDv2.Item(0)("EmployeeCode")
                    ObjDrOUT("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    ObjDrOUT("EmployeeName") = ObjDv2.Item(0)("EmployeeName")
                    ObjDrOUT("Department") = ObjDv2.Item(0)("DepartmentSName")
                    ObjDrOUT("Company") = ObjDv2.Item(0)("CompanySName")
                    ObjDrOUT("Date") = AttendanceDateNewFormat.ToString("dd-MM-yyyy")
                    Dim PunchDateOut As Date = ObjDv2.Item(0)("OutTime")
                    If PunchDateOut.ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        ObjDrOUT("Logdate") = AttendanceDateNewFormat.ToString("dd-MM-yyyy")
                    Else
                        ObjDrOUT("Logdate") = CType(ObjDv2.Item(0)("OutTime"), Date).ToString("dd-MM-yyyy HH:mm")
                        ObjDrOUT("DeviceName") = ObjDv2.Item(0)("OutDeviceId")
                    End If
                    ObjDrOUT("Direction") = "OUT"
                    TargetDataset.Tables("LogRecords").Rows.Add(ObjDrOUT)
                End If
                AttendanceDateNewFormat = DateAdd(DateInterval.Day, 1, AttendanceDateNewFormat)
            End While
        End If
    End Sub
    ''' <summary>
    ''' Adds one AttendanceLog row for each day that has an attendance row for the employee,
    ''' formatting times, minute counts and statuses for display. When IsShortWorkedReport is set, a
    ''' day is kept only when its worked minutes are below the shift length minus breaks.
    ''' </summary>
    Sub Calculate_Daily_Attendance(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As Employee)
        Dim i As Integer = 0
        Dim objDateFormat As New DateFormat
        Dim AttendanceDate As Date = CType(Fromdate, Date)
        Dim AttendanceDateNewFormat As Date = AttendanceDate.ToString("yyyy-MM-dd")

        ' An empty source table returns before any view is built.
        If SourceDataset.Tables(0).Rows.Count = 0 Then
            'No record exists
            Return
        End If
        Dim ObjDv As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        If ObjDv.Count > 0 Then
            While AttendanceDateNewFormat <= CType(ToDate, Date).ToString("yyyy-MM-dd")
                Dim ObjDv2 As New DataView(ObjDv.ToTable, "AttendanceDate=#" & AttendanceDateNewFormat.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
                If ObjDv2.Count > 0 Then
                    Dim ObjDr As DataRow = TargetDataset.Tables("AttendanceLog").NewRow
                    ObjDr("EmployeeCode") = ObjDv2.Item(0)("EmployeeCode")
                    ObjDr("Grade") = ObjEmployee.Grade
                    ObjDr("Team") = ObjEmployee.Team
                    ObjDr("Location") = ObjEmployee.Location
                    ObjDr("EmployeeName") = ObjDv2.Item(0)("EmployeeName")
                    ObjDr("Department") = ObjDv2.Item(0)("DepartmentSName")
                    ObjDr("Designation") = ObjDv2.Item(0)("Designation")
                    ObjDr("Category") = ObjDv2.Item(0)("CategorySName")
                    ObjDr("EmployementType") = ObjDv2.Item(0)("EmployementType")
                    ObjDr("Company") = ObjDv2.Item(0)("CompanySName")

                    ObjDr("AttendanceDate") = CType(ObjDv2.Item(0)("AttendanceDate"), Date).ToString("dd-MMM-yyyy")
                    ObjDr("ShiftName") = ObjDv2.Item(0)("ShiftSName")
                    ObjDr("ShiftBeginTime") = ObjDv2.Item(0)("BeginTime")
                    ObjDr("ShiftEndTime") = ObjDv2.Item(0)("EndTime")
                    ObjDr("Grade") = ObjEmployee.Grade
                    ObjDr("Team") = ObjEmployee.Team
                    ObjDr("Remarks") = ObjDv2.Item(0)("Remarks")
                    Dim IntimeNew As Date = ObjDv2.Item(0)("InTime")
                    ' 1900-01-01 00:00 marks a missing in time, so the cell is left blank and no
                    ' in device is set.
                    If IntimeNew.ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        ObjDr("InTime") = ""
                    Else
                        ObjDr("InDevice") = ObjDv2.Item(0)("InDeviceId")
                        ObjDr("InTime") = CType(ObjDv2.Item(0)("InTime"), Date).ToString("HH:mm:ss")
                    End If

                    Dim OutTimeNew As Date = ObjDv2.Item(0)("OutTime")
                    If OutTimeNew.ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        ObjDr("OutTime") = ""
                    Else
                        ObjDr("OutDevice") = ObjDv2.Item(0)("OutDeviceId")
                        ObjDr("OutTime") = CType(ObjDv2.Item(0)("OutTime"), Date).ToString("HH:mm:ss")
                    End If

                    ' Duration1 keeps the raw minute total of duration plus overtime, while
                    ' Duration and the other time columns use the display format from
                    ' ConvertMinuteToProperFormat.
                    ObjDr("Duration") = objDateFormat.ConvertMinuteToProperFormat(ObjDv2.Item(0)("Duration"))
                    ObjDr("Duration1") = CInt(ObjDv2.Item(0)("Duration")) + CInt(ObjDv2.Item(0)("Overtime"))
                    ObjDr("LateBy") = objDateFormat.ConvertMinuteToProperFormat(ObjDv2.Item(0)("LateBy"))
                    ObjDr("EarlyBy") = objDateFormat.ConvertMinuteToProperFormat(ObjDv2.Item(0)("EarlyBy"))
                    ' A missed out punch appends ' (No OutPunch)' to the status and blanks the out
                    ' time, even when an out time was written above.
                    If CBool(ObjDv2.Item(0)("MissedOutPunch")) Then
                        ObjDr("Status") = ObjDv2.Item(0)("Status") & " (No OutPunch)"
                        ObjDr("OutTime") = ""
                    Else
                        ObjDr("Status") = ObjDv2.Item(0)("Status")
                    End If

                    ObjDr("PunchRecords") = ObjDv2.Item(0)("PunchRecords")
                    ObjDr("Overtime") = objDateFormat.ConvertMinuteToProperFormat(ObjDv2.Item(0)("Overtime"))
                    ObjDr("Present") = ObjDv2.Item(0)("Present")
                    ObjDr("Absent") = ObjDv2.Item(0)("Absent")
                    ObjDr("Holiday") = ObjDv2.Item(0)("Holiday")
                    ObjDr("WeeklyOff") = ObjDv2.Item(0)("WeeklyOff")
                    ObjDr("LeaveDuration") = ObjDv2.Item(0)("LeaveDuration")
                    ObjDr("PunchRecords") = ObjDv2.Item(0)("PunchRecords")
                    ObjDr("Total") = objDateFormat.ConvertMinuteToProperFormat(CInt(ObjDv2.Item(0)("Overtime")) + CInt(ObjDv2.Item(0)("Duration")))
                    'Insert InDuration & OutDuration
                    Dim totalToDuration As Integer = 0
                    Dim OutDuration As Integer = 0
                    ' Runs only when both punches exist. OutDuration is the in-to-out span minus
                    ' duration and overtime, and InDuration is the span minus OutDuration, which
                    ' equals duration plus overtime. For 09:00 to 18:00 the span is 540 minutes;
                    ' with Duration 480 and Overtime 30, OutDuration is 30 and InDuration is 510.
                    ' Otherwise both stay 0.
                    If IntimeNew.ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" AndAlso OutTimeNew.ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" Then
                        OutDuration = Math.Abs(DateDiff(DateInterval.Minute, ObjDv2.Item(0)("OutTime"), ObjDv2.Item(0)("InTime"))) - ObjDv2.Item(0)("Duration") - ObjDv2.Item(0)("Overtime")
                        totalToDuration = Math.Abs(DateDiff(DateInterval.Minute, ObjDv2.Item(0)("OutTime"), ObjDv2.Item(0)("InTime"))) - OutDuration
                    End If
                    ObjDr("OutDuration") = objDateFormat.ConvertMinuteToProperFormat(OutDuration)
                    ObjDr("InDuration") = objDateFormat.ConvertMinuteToProperFormat(totalToDuration)
                    'set the partial day shift begin and end time if applicable
                    If IsDBNull(ObjDv2.Item(0)("IsPartialDayApplicable")) Then
                        ObjDv2.Item(0)("IsPartialDayApplicable") = False
                    End If
                    ' When the partial-day flag is set and the day's DayOfWeek number equals
                    ' PartialDay, the partial-day begin and end times replace the shift times.
                    If CBool(ObjDv2.Item(0)("IsPartialDayApplicable")) AndAlso CInt(AttendanceDateNewFormat.DayOfWeek) = CInt(ObjDv2.Item(0)("PartialDay")) Then
                        ObjDr("ShiftBeginTime") = ObjDv2.Item(0)("PartialDayBeginTime")  'if weekly off has partial day then set the shift begin time and end time 
                        ObjDr("ShiftEndTime") = ObjDv2.Item(0)("PartialDayEndTime") 'if weekly off has partial day then set the shift begin time and end time 
                    End If
                    ' Shift times are placed on today's date only to measure their length. An end
                    ' before the begin is moved to the next day, so 22:00 to 06:00 counts as 480
                    ' minutes.
                    Dim BeginTime As Date = CType(Now.ToString("yyyy-MM-dd") & " " & ObjDr("ShiftBeginTime"), Date)
                    Dim EndTime As Date = CType(Now.ToString("yyyy-MM-dd") & " " & ObjDr("ShiftEndTime"), Date)
                    If BeginTime > EndTime Then
                        EndTime = DateAdd(DateInterval.Day, 1, EndTime)
                    End If
                    If Me.IsShortWorkedReport Then
                        ' A 09:00 to 18:00 shift is 540 minutes, and with breaks of 45 and 15 the
                        ' expected time is 480. A day with Duration 450 is kept, and one with 480
                        ' is not.
                        If Math.Abs(DateDiff(DateInterval.Minute, BeginTime, EndTime)) - CInt(ObjDv2.Item(0)("Break1Duration")) - CInt(ObjDv2.Item(0)("Break2Duration")) > CInt(ObjDv2.Item(0)("Duration")) Then
                            TargetDataset.Tables("AttendanceLog").Rows.Add(ObjDr)
                        End If

                    Else
                        TargetDataset.Tables("AttendanceLog").Rows.Add(ObjDr)
                    End If

                End If
                AttendanceDateNewFormat = DateAdd(DateInterval.Day, 1, AttendanceDateNewFormat)
            End While
        End If
    End Sub
    ''' <summary>
    ''' Writes to lblStatus: a non-empty message is shown with a bold 'Error:' prefix, and an empty
    ''' one clears the label.
    ''' </summary>
    Sub DisplayMessageBox(ByVal message As String)
        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" & message
        Else
            lblStatus.Text = message.ToString
        End If
    End Sub
    ''' <summary>
    ''' Renders the local report in the format chosen in rbtn_FileFormat and sends the bytes as an
    ''' attachment. The file is named after the window title plus the extension the renderer
    ''' returns. Response.End stops the request, so the page itself is not rendered afterward.
    ''' </summary>
    Private Sub GeneratePDFReport()
        lblStatus.Text = ""
        Dim streams As String() = Nothing
        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim fileNameExtension As String = ""

        Dim renderFormat As String = rbtn_FileFormat.SelectedItem.Value
        'Render the report
        Dim warnings As Warning()
        Dim renderedBytes() As Byte
        renderedBytes = ReportViewer1.LocalReport.Render(renderFormat, Nothing, mimeType, encoding, fileNameExtension, streams, warnings)

        'Clear the response stream and write the bytes to the outputstream
        'Set content-disposition to "attachment" so that user is prompted to take an action
        'on the file (open or save)
        lblStatus.Text = ""
        Response.Buffer = True
        ' Clearing discards any buffered page output so only the file bytes are sent.
        Response.Clear()
        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & fileNameExtension)
        Response.BinaryWrite(renderedBytes)
        Response.Flush()
        Response.End()
    End Sub
    ''' <summary>
    ''' Delivers the report the same way as GeneratePDFReport, but passes the 'Image' format name to
    ''' Render.
    ''' </summary>
    Private Sub GenerateImageReport()
        lblStatus.Text = ""
        Dim streams As String() = Nothing
        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim fileNameExtension As String = ""

        Dim renderFormat As String = ""
        If rbtn_FileFormat.Items(0).Selected = True Then
            renderFormat = rbtn_FileFormat.Items(0).Value
        Else
            renderFormat = rbtn_FileFormat.Items(1).Value
        End If

        'Render the report
        Dim warnings As Warning()
        Dim renderedBytes() As Byte
        renderedBytes = ReportViewer1.LocalReport.Render("Image", Nothing, mimeType, encoding, fileNameExtension, streams, warnings)

        'Clear the response stream and write the bytes to the outputstream
        'Set content-disposition to "attachment" so that user is prompted to take an action
        'on the file (open or save)
        lblStatus.Text = ""
        Response.Buffer = True
        Response.Clear()
        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & fileNameExtension)
        Response.BinaryWrite(renderedBytes)
        Response.Flush()
        Response.End()
    End Sub
    ''' <summary>
    ''' Fills the To-date year, month and day dropdowns through the shared calendar helper.
    ''' </summary>
    Private Sub LoadDateInToDateDrp()
        CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
    End Sub
    ''' <summary>
    ''' Fills the From-date year, month and day dropdowns through the same helper.
    ''' </summary>
    Private Sub LoadDateInFromDateDrp()
        CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub
    ''' <summary>
    ''' Adds the five report types in a fixed order and ends with the first, All, selected. The
    ''' names must match the strings tested in Calculate_Basic_LogSnapshotReport and
    ''' Generate_Daily_Attendence, because the selected text drives both the rows built and the
    ''' layout chosen.
    ''' </summary>
    Private Sub LoadReportType()
        Dim ArrReportType(4) As String
        ArrReportType(0) = "All"
        ArrReportType(1) = "Punched"
        ArrReportType(2) = "Not Punched"
        ArrReportType(3) = "Direction-In"
        ArrReportType(4) = "Direction-Out"
        Dim i As Integer = 0
        While i < ArrReportType.Length
            drp_ReportType.Items.Add(ArrReportType(i))
            drp_ReportType.Text = ArrReportType(i)
            drp_ReportType.SelectedValue = ArrReportType(i)
            i = i + 1
        End While
        drp_ReportType.DataSource = ArrReportType
        drp_ReportType.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Binds department names with Id as the value. The Id must be numeric, because the filter
    ''' converts each selected value with CInt. On a library error the list stays empty and no
    ''' message is shown.
    ''' </summary>
    Private Sub LoadDepartment()
        Dim DptNameList As New ArrayList

        DepartmentManagement.GetDepartmentNamesList(DptNameList, objError)

        If objError.Message <> "" Then
            Exit Sub
        Else
            If DptNameList.Count > 0 Then
                Lst_FilterDepartment.DataSource = DptNameList
                Lst_FilterDepartment.DataValueField = "Id"
                Lst_FilterDepartment.DataTextField = "Name"
                Lst_FilterDepartment.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads only the companies allowed by the user's CompanyIdList and AccessInvisible values,
    ''' bound with Id as the value and Name as the text. An error leaves the list empty without a
    ''' message.
    ''' </summary>
    Private Sub LoadCompany()
        Dim ComNameList As New ArrayList
        Dim objRecord As New RecordList
        CompanyManagement.GetCompanyNamesList(ComNameList, CType(Session("LoginUser"), User).AccessInvisible, CType(Session("LoginUser"), User).CompanyIdList, objError)

        If objError.Message <> "" Then
            Exit Sub
        Else
            If ComNameList.Count > 0 Then
                Lst_FilterCompany.DataSource = ComNameList
                Lst_FilterCompany.DataValueField = "Id"
                Lst_FilterCompany.DataTextField = "Name"
                Lst_FilterCompany.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Places an All entry with Id 0 first in the list passed to the library, so the dropdown
    ''' offers it together with the returned categories. The filter builder skips the category
    ''' clause for value 0.
    ''' </summary>
    Private Sub LoadCategory()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim lst As New ArrayList
        Dim objRecord As New RecordList
        objRecord.Id = 0
        objRecord.Name = "All"
        lst.Add(objRecord)
        CategoryManagement.GetCategoryNamesList(lst, objError)
        If objError.Message <> "" Then
            Exit Sub
        Else
            If lst.Count > 0 Then
                drp_EmployeeCategory.DataSource = lst
                drp_EmployeeCategory.DataValueField = "Id"
                drp_EmployeeCategory.DataTextField = "Name"
                drp_EmployeeCategory.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the type dropdown with All followed by each distinct employment type. The items are
    ''' added as plain strings, so value and text are the same, and that text is what the filter's
    ''' Like clause uses.
    ''' </summary>
    Private Sub LoadEmployeeType()
        Dim DistinctEmployeeTypeError As New ErrorObj
        Dim ArrDistinctEmployeeType As New ArrayList
        EmployeeManagement.GetEmployeementTypeFromEmployee(ArrDistinctEmployeeType, DistinctEmployeeTypeError)
        If DistinctEmployeeTypeError.Message = "" Then
            If ArrDistinctEmployeeType.Count > 0 Then
                drp_EmployeeDesignation.DataSource = ArrDistinctEmployeeType
                drp_EmployeeType.Items.Add("All")
                For Each Employeementtype As String In ArrDistinctEmployeeType
                    drp_EmployeeType.Items.Add(Employeementtype)
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the designation dropdown with All followed by each distinct designation as plain
    ''' string items. An error or an empty result leaves the dropdown unfilled.
    ''' </summary>
    Private Sub LoadDesignation()
        Dim DistinctDesignationError As New ErrorObj
        Dim ArrDistinctDesignation As New ArrayList
        EmployeeManagement.GetDesignationFromEmployee(ArrDistinctDesignation, DistinctDesignationError)
        If DistinctDesignationError.Message = "" Then
            If ArrDistinctDesignation.Count > 0 Then
                drp_EmployeeDesignation.DataSource = ArrDistinctDesignation
                drp_EmployeeDesignation.Items.Add("All")
                For Each Designation As String In ArrDistinctDesignation
                    drp_EmployeeDesignation.Items.Add(Designation)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the location dropdown with All followed by each distinct location. It resets the
    ''' shared objError first, so an earlier loader's message cannot stop this one.
    ''' </summary>
    Private Sub LoadLocation()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim lst As New ArrayList
        EmployeeManagement.GetLocationFromEmployee(lst, objError)
        If objError.Message <> "" Then
            Exit Sub
        Else
            If lst.Count > 0 Then
                drp_EmployeeLocation.DataSource = lst
                drp_EmployeeLocation.Items.Add("All")
                For Each Location As String In lst
                    drp_EmployeeLocation.Items.Add(Location)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the given table as a CSV download with a fixed 18-column header and one line per row.
    ''' Commas inside values are replaced by spaces so each value stays in its own column.
    ''' AttendanceDate must convert to Date and every named column must exist in the table.
    ''' Response.End finishes the request after the text is written.
    ''' </summary>
    Sub ExportToExcelDailyAttendance(ByVal EmployeeDataTable As DataTable)


        Dim strbuilder As String = ""
        strbuilder = "Date, Employee Code ,Employee Name,Company ,Department,Category ,Degination,Grade ,Team,Shift, In Time ,Out Time , Duration ,Late By ,Early By ,Status ,Punch Records ,Overtime" & vbCrLf

        For cnt As Integer = 0 To EmployeeDataTable.Rows.Count - 1

            ' The date is written as yyyy-MM-dd, whatever its display format in the table.
            strbuilder = strbuilder & CType(EmployeeDataTable.Rows(cnt)("AttendanceDate"), Date).ToString("yyyy-MM-dd").Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("EmployeeCode").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("EmployeeName").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Company").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Department").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Category").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Designation").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Grade").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Team").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("ShiftName").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("InTime").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("OutTime").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Duration").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("LateBy").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("EarlyBy").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Status").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("PunchRecords").ToString.Replace(",", " ")
            strbuilder = strbuilder & "," & EmployeeDataTable.Rows(cnt)("Overtime").ToString.Replace(",", " ") & vbCrLf
        Next

        ' The download name ends in .csv while the content type is the Excel MIME type.
        Response.AddHeader("Content-Disposition", "attachment; filename=DailyAttendanceLogsDetails.csv")
        Response.ContentType = "application/vnd.ms-excel"
        Response.Write(strbuilder)
        Response.Flush()
        Response.End()


    End Sub

End Class
