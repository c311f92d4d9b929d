Imports eTimeTrackLiteLibrary
Imports Microsoft.Reporting.WebForms
Imports DrameTec
Imports System.Data.SqlClient

Partial Class Reports_SpecialReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page fields last for one request only. ObjSourceDataset, dtEmployeesList and
    ''' dtDistinctResult are filled by one method and read by another within the same click.
    ''' </summary>
    Private objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' <summary>
    ''' Builds attendance, log and work-code reports and sends each one to the browser as a
    ''' downloaded file. Page_Load first checks the auth token, the login, the license and the
    ''' permission. On the first load it fills the filter lists, defaults both dates to today, and
    ''' sets the title from the query-string Id. The Generate button validates the dates, builds a
    ''' filter with GetFilterExpression, fetches the matching employees and dispatches on the title
    ''' to one Generate_ method. That method loads source rows into ObjSourceDataset, runs a
    ''' per-employee Calculate_ helper that fills an AttendanceDetails table, adds a header row
    ''' through GetReportDetails, binds both tables to a new ReportViewer and calls
    ''' GeneratePDFReport, which writes the file and ends the response. Every failure is reported
    ''' through DisplayMessageBox in lblStatus.
    ''' </summary>
    Dim ReportType As String
    ''' <summary>
    ''' The dataset is filled by a library loader inside whichever Generate_ method runs. The
    ''' Calculate_ helpers that method calls then read Tables(0), so it holds rows from only one
    ''' report per click.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet
    ''' <summary>
    ''' Set from the title at the start of the click handler. Generate_EmployementType_Matrix,
    ''' Generate_Graph and Generate_WorkCode_Report read this field to choose their .rdlc path, and
    ''' GetFilterExpression reads it at its end. Generate_WorkCode_Canteen_Report and
    ''' Generate_Daily_Exception_Attendence take a parameter of the same name, which hides this
    ''' field inside them.
    ''' </summary>
    Dim ReportName As String
    ''' <summary>
    ''' Filled only by the designation report, with one row per company and designation. Each row
    ''' carries CompanyId, Designation and Count.
    ''' </summary>
    Dim dtDistinctResult As New DataTable
    ''' <summary>
    ''' Filled by the click handler through GetEmployeeDetailsInArraylist under the same filter as
    ''' the employee list. Only CalculateDailySheetDesignationSummaryReport reads it, filtering on
    ''' CompanyId, Designation and DOR.
    ''' </summary>
    Dim dtEmployeesList As New DataTable

#Region "Page Load"
    ''' <summary>
    ''' Runs in this order: the token check, then the login check, then the first-load setup. Each
    ''' earlier check can end the request or exit before the later ones run, so a user who fails the
    ''' token check never reaches the license or permission checks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session token and the cookie token must both exist and be equal. Otherwise the user
        ' is logged out. Response.Redirect ends the request, so no code below runs.
        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            ' Equals compares the two strings exactly, so any difference in case or content sends
            ' the user to LogOut.aspx.
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' The script navigates the parent window, so when the page sits inside a frame, the whole
        ' frame set goes to the login page.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
            ' Leaving here also skips the license check, the permission check and all list
            ' loading, so the page shows with empty filters and no title set by this method.
            Exit Sub
        End If
        ' Lists and defaults are set only on the first load. On postback, the controls keep the
        ' user's choices from view state.
        If IsPostBack = False Then

            ' The license check runs before the permission check. Both redirect, so a license
            ' violation takes precedence over a missing GenerateReports permission.
            CheckLicenseKeyLimit()

            ' The Id is compared as a number here, so it must be numeric. Ids 6 and 7 skip
            ' GenerateReports because the Select below checks ManageWorkCode for them instead.
            If Request.QueryString("Id") <> 6 And Request.QueryString("Id") <> 7 Then
                CheckPermission()
            End If


            ' The calendar lists are filled before today's date is selected, because SelectedValue
            ' must name an existing item. Day and month are written unpadded ("5", not "05"), so
            ' the item values must be unpadded too.
            LoadDateInFromDateDrp()
            LoadDateInToDateDrp()

            ' Each loader fills one filter control. LoadDepartment, LoadCompany, LoadLocation and
            ' LoadCategory exit silently on a library error, and the designation and employee-type
            ' loaders skip filling on error, so a failed lookup leaves its control empty and shows
            ' no message.
            LoadDepartment()
            LoadCompany()
            LoadDesignation()
            LoadCategory()
            LoadEmployeeType()
            LoadLocation()
            Drp_FromDateDD.SelectedValue = Now.Date.Day
            Drp_FromDateMM.SelectedValue = Now.Date.Month
            Drp_FromDateYYYY.SelectedValue = Now.Date.Year

            ' The To date gets the same day as the From date, so the default range is today only.
            ' Once the handler pads the end to 23:59:59, that range covers the whole day.
            Drp_ToDateDD.SelectedValue = Now.Date.Day
            Drp_ToDateMM.SelectedValue = Now.Date.Month
            Drp_ToDateYYYY.SelectedValue = Now.Date.Year


            ' The title set here is the key the click handler dispatches on, and it is also the
            ' download file name. Each string must match the comparisons in
            ' btn_GenerateReport_Click, Generate_EmployementType_Matrix, Generate_Graph and
            ' Generate_WorkCode_Report character for character. The handler reads it back on
            ' postback, when this block does not run.
            Select Case Request.QueryString("Id")

                ' The query string is compared as text. An Id that is missing or outside "1" to
                ' "14" matches no case, so this method sets no title and the click handler's title
                ' dispatch then matches no branch.
                Case "1"
                    ReportProtoType.Title = "Department vs EmployementType Matrix"
                    ' One company per matrix: the company filter is forced on and locked, and
                    ' deselect-all is set so GetFilterExpression builds CompanyId In(...) from the
                    ' selection instead of skipping the clause.
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Single
                    chk_FilterCompany.Enabled = False
                    chk_FilterCompany.Checked = True
                    Lnk_SelectAllCompany.Enabled = False
                    Lnk_DeSelectAllCompany.Enabled = False
                    rdo_SelectAllCompany.Checked = False
                    rdo_DeselectAllCompany.Checked = True
                    ' "1" goes with the single-company reports and "2" with the multi-company
                    ' ones.
                    hdn_Id.Value = "1"
                    chk_ShowCompanyLogo.Visible = False

                ' This is the multi-company setup: the company filter starts unchecked, so
                ' GetFilterExpression falls back to the user's CompanyIdList unless the user ticks
                ' the box, and the select-all and deselect-all links are hidden.
                Case "2"
                    ReportProtoType.Title = "Company vs EmployementType Matrix"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Visible = False
                    Lnk_DeSelectAllCompany.Visible = False
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                ' This case uses the same multi-company setup as case "2" and differs only in the
                ' title. The employee, department and company graphs all go through
                ' Generate_Graph.
                Case "3"
                    ReportProtoType.Title = "Employee Graph"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Visible = False
                    Lnk_DeSelectAllCompany.Visible = False
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                ' This case uses the single-company setup of case "1": the company filter is
                ' forced on and locked, and deselect mode makes GetFilterExpression emit a
                ' CompanyId In(...) clause from the one selected company.
                Case "4"
                    ReportProtoType.Title = "Department Graph"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Single
                    chk_FilterCompany.Enabled = False
                    chk_FilterCompany.Checked = True
                    Lnk_SelectAllCompany.Enabled = False
                    Lnk_DeSelectAllCompany.Enabled = False
                    rdo_DeselectAllCompany.Checked = True
                    rdo_SelectAllCompany.Checked = False
                    rdo_DeselectAllCompany.Checked = True
                    hdn_Id.Value = "1"
                    chk_ShowCompanyLogo.Visible = False
                ' This case also uses the single-company setup. Generate_Graph then picks
                ' CompanyGraph.rdlc from the title.
                Case "5"
                    ReportProtoType.Title = "Company Graph"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Single
                    chk_FilterCompany.Enabled = False
                    chk_FilterCompany.Checked = True
                    Lnk_SelectAllCompany.Enabled = False
                    Lnk_DeSelectAllCompany.Enabled = False
                    rdo_DeselectAllCompany.Checked = True
                    rdo_SelectAllCompany.Checked = False
                    rdo_DeselectAllCompany.Checked = True
                    hdn_Id.Value = "1"
                    chk_ShowCompanyLogo.Visible = False
                ' The logo checkbox stays visible here because Generate_WorkCode_Report passes its
                ' state as the ShowLogo report parameter for both work-code reports.
                Case "6"
                    ReportProtoType.Title = "WorkCode Wise Daily Report"
                    ' Work-code reports are gated by ManageWorkCode rather than GenerateReports.
                    If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("ManageWorkCode") Then
                        ' Redirect ends the request, so the filter setup below runs only for users
                        ' who hold ManageWorkCode.
                        Response.Redirect("~/UserPermissions.aspx")
                        Exit Sub
                    End If
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                Case "7"
                    ReportProtoType.Title = "WorkCode Wise Summary Report"
                    If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("ManageWorkCode") Then
                        Response.Redirect("~/UserPermissions.aspx")
                        Exit Sub
                    End If
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                ' The logo checkbox stays visible because Generate_LogRecords_Report sends the
                ' ShowLogo parameter to DailyDayWiseLogReport.rdlc.
                Case "8"
                    ReportProtoType.Title = "Daily Log Report Matrix"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                Case "9"
                    ' Attendance Summary goes to Generate_Daily_Attendence. That report sets no
                    ' ShowLogo parameter, so the checkbox is hidden.
                    ReportProtoType.Title = "Attendance Summary Report"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                Case "10"
                    ' Last Day Status keeps the logo checkbox, because
                    ' Generate_LogRecords_Report's sibling Generate_LastDayStatusReport passes
                    ' ShowLogo to its report.
                    ReportProtoType.Title = "Last Day Status Report"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Visible = False
                    Lnk_DeSelectAllCompany.Visible = False
                    hdn_Id.Value = "2"
                Case "11"
                    ' The daily and consolidated work-code reports share
                    ' Generate_WorkCode_Canteen_Report. Only the word "Daily" in this title
                    ' selects the per-day layout.
                    ReportProtoType.Title = "Work Code Report(Daily)"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Visible = False
                    Lnk_DeSelectAllCompany.Visible = False
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                Case "12"
                    ReportProtoType.Title = "Work Code Report(Consolidated)"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Visible = False
                    Lnk_DeSelectAllCompany.Visible = False
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                Case "13"
                    ' The exception report recalculates nothing itself. It reads stored attendance
                    ' plus raw device logs for each employee.
                    ReportProtoType.Title = "Daily Exception Report"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
                Case "14"
                    ' This report deletes and recalculates stored attendance for the whole filter
                    ' and range before it reads it, so it writes to the database.
                    ReportProtoType.Title = "Daily Sheet Designation"
                    Lst_FilterCompany.SelectionMode = ListSelectionMode.Multiple
                    chk_FilterCompany.Enabled = True
                    chk_FilterCompany.Checked = False
                    Lnk_SelectAllCompany.Enabled = True
                    Lnk_DeSelectAllCompany.Enabled = True
                    hdn_Id.Value = "2"
                    chk_ShowCompanyLogo.Visible = False
            End Select

        End If

    End Sub
#End Region

#Region "Check License Key Limit"
    ''' <summary>
    ''' Three cases. With neither a valid nor a trial license, the page is blocked after the expiry
    ''' date or above 5 devices or 200 employees. With a trial license, only the 5-device and
    ''' 200-employee limits apply. With a valid license, the licensed LDevices and LEmployees apply.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()

        Dim EmployeeCount As Integer = 0
        Dim DeviceCount As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' The counts come back through ByRef arguments. Both start at 0, and the branches below
        ' compare them against fixed or licensed limits.
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeAndDeviceCount(EmployeeCount, DeviceCount, objError)
        Dim expiryDate As Date
        ' MasterSettings must be in session; the checks below read it with no null test.
        If Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then

            expiryDate = CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).ExpiryDate

            ' Zero-padded year-month-day strings sort the same way as the dates they hold, so a
            ' string comparison orders them correctly.
            If expiryDate.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd") Or DeviceCount > 5 Or EmployeeCount > 200 Then

                ' Redirect ends the request, so Page_Load does not go on to the permission check
                ' or list loading.
                Response.Redirect("~/LicenseKeyViolation.aspx")
                Exit Sub

            End If

        ElseIf Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then

            ' A trial license skips the expiry test and keeps only the fixed limits. For example,
            ' 6 devices or 201 employees redirect, while 5 devices and 200 employees pass.
            If DeviceCount > 5 Or EmployeeCount > 200 Then

                Response.Redirect("~/LicenseKeyViolation.aspx")
                Exit Sub

            End If

        Else
            ' At 990 devices or more, the licensed counts are not compared.
            If CInt(DeviceCount) < 990 Then
                ' The comparison is strictly greater than. With LDevices 10, a count of 10 passes
                ' and 11 redirects, and the same rule holds for LEmployees.
                If CInt(DeviceCount) > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LDevices Or CInt(EmployeeCount) > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LEmployees Then

                    Response.Redirect("~/LicenseKeyViolation.aspx")
                    Exit Sub

                End If
            End If
        End If
    End Sub
#End Region

#Region "Check Permission"
    ''' <summary>
    ''' Redirects a user whose permission list lacks GenerateReports. Page_Load calls it for every
    ''' Id except 6 and 7, which check ManageWorkCode instead.
    ''' </summary>
    Public Sub CheckPermission()
        If CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("GenerateReports") = False Then
            Response.Redirect("~/UserPermissions.aspx")
            Exit Sub
        End If
    End Sub
#End Region

#Region "Generate Report Button"
    ''' <summary>
    ''' Reads the title, validates both dates, builds the filter and fetches the matching employees,
    ''' then hands all of that to one Generate_ method chosen by the title. Each failure shows a
    ''' message and stops before any file is produced.
    ''' </summary>
    Protected Sub btn_GenerateReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_GenerateReport.Click

        ' Copied into the page field so that GetFilterExpression and the Generate_ methods that
        ' pick an .rdlc path all see the same name during this click.
        ReportName = ReportProtoType.Title
        Dim FilterExpression As String = ""
        Dim FormatedEmployeeList As String = ""
        Dim EmployeeList As New ArrayList

        'Removing existing error
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        ' These text forms are replaced at 621; only the Value forms are validated and used.
        Dim FromDate As String = Drp_FromDateYYYY.SelectedItem.Text + "-" + Drp_FromDateMM.SelectedItem.Text + "-" + Drp_FromDateDD.SelectedItem.Text
        Dim ToDate As String = Drp_ToDateYYYY.SelectedItem.Text + "-" + Drp_ToDateMM.SelectedItem.Text + "-" + Drp_ToDateDD.SelectedItem.Text

        ' The values are unpadded, for example 2024, 3 and 5 give "2024-3-5". The validation below
        ' runs on these strings before any CDate call can throw on an impossible day such as
        ' "2024-2-30".
        Dim FromDateValue As String = Drp_FromDateYYYY.SelectedItem.Value + "-" + Drp_FromDateMM.SelectedItem.Value + "-" + Drp_FromDateDD.SelectedItem.Value
        Dim ToDateValue As String = Drp_ToDateYYYY.SelectedItem.Value + "-" + Drp_ToDateMM.SelectedItem.Value + "-" + Drp_ToDateDD.SelectedItem.Value

        ' Both date strings are checked before any CDate call below.
        If eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(FromDateValue) = False Then
            DisplayMessageBox("Invalid From Date.")
            Exit Sub
        End If

        If eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(ToDateValue) = False Then
            DisplayMessageBox("Invalid To Date.")
            Exit Sub
        End If

        ' Equal dates are allowed and give a one-day report.
        If CDate(FromDateValue) > CDate(ToDateValue) Then
            DisplayMessageBox("To Date  must be Greater than From Date.")
            Exit Sub
        End If

        ' The start gets 00:00:00 and the end gets 23:59:59, so the whole last day is included.
        ' The # marks make the strings date literals in DataView filter expressions.
        FromDate = CDate(Drp_FromDateYYYY.SelectedItem.Value + "-" + Drp_FromDateMM.SelectedItem.Value + "-" + Drp_FromDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") + " 00:00:00"
        ToDate = CDate(Drp_ToDateYYYY.SelectedItem.Value + "-" + Drp_ToDateMM.SelectedItem.Value + "-" + Drp_ToDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") + " 23:59:59"
        ' For 5 March 2024 to 7 March 2024, FromDate becomes "#2024-03-05 00:00:00#" and ToDate
        ' becomes "#2024-03-07 23:59:59#". Every Generate_ method receives these delimited
        ' strings.
        FromDate = "#" + FromDate + "#"
        ToDate = "#" + ToDate + "#"

        ' A False result means GetFilterExpression has already shown its message.
        If GetFilterExpression(FilterExpression) = True Then

            dtEmployeesList = New DataTable()
            ' The employee list is limited to the user's companies and AccessInvisible.
            ' dtEmployeesList is kept for the designation report's per-day head count.
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsInArraylist(CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, _
                                                                                          FilterExpression, EmployeeList, objError, dtEmployeesList)


            ' The library reports failure through objError rather than an exception, so the
            ' message is checked before the list count is trusted.
            If objError.Message = "" Then
                ' No matching employee stops here, before any report data is loaded.
                If EmployeeList.Count <= 0 Then
                    DisplayMessageBox("No Record Found")
                    Exit Sub
                End If
            Else
                DisplayMessageBox(objError.Message)
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' Dispatch is by title text, not by the query-string Id. Renaming a title in Page_Load
        ' without changing the matching branch here means the button does nothing and shows no
        ' message.
        If ReportName = "Department vs EmployementType Matrix" Then
            Generate_EmployementType_Matrix(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Company vs EmployementType Matrix" Then
            Generate_EmployementType_Matrix(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Employee Graph" Then
            Generate_Graph(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Department Graph" Then
            Generate_Graph(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Company Graph" Then
            Generate_Graph(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "WorkCode Wise Daily Report" Then
            Generate_WorkCode_Report(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "WorkCode Wise Summary Report" Then
            Generate_WorkCode_Report(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Daily Log Report Matrix" Then
            Generate_LogRecords_Report(FromDate, ToDate, FilterExpression, EmployeeList)

        ElseIf ReportName = "Attendance Summary Report" Then
            ' Attendance Summary, Last Day Status and Daily Sheet Designation take
            ' FilterExpression before the dates, while the other Generate_ methods take the dates
            ' first. Keep the argument order right when adding a branch.
            Generate_Daily_Attendence(FilterExpression, FromDate, ToDate, EmployeeList)

        ElseIf ReportName = "Last Day Status Report" Then
            Generate_LastDayStatusReport(FilterExpression, FromDate, ToDate, EmployeeList)

        ElseIf ReportName = "Work Code Report(Daily)" Then
            ' The title is passed in as ReportName. Inside Generate_WorkCode_Canteen_Report that
            ' parameter, not the page field, decides between the daily and consolidated layouts.
            Generate_WorkCode_Canteen_Report(FromDate, ToDate, FilterExpression, EmployeeList, ReportName)

        ElseIf ReportName = "Work Code Report(Consolidated)" Then
            Generate_WorkCode_Canteen_Report(FromDate, ToDate, FilterExpression, EmployeeList, ReportName)
        ElseIf ReportName = "Daily Exception Report" Then
            Generate_Daily_Exception_Attendence(FromDate, ToDate, FilterExpression, EmployeeList, ReportName)

        ElseIf ReportName = "Daily Sheet Designation" Then
            Generate_DailySheet_Designation_Report(FilterExpression, FromDate, ToDate, EmployeeList)

        End If
    End Sub
#End Region

#Region "Generate Last_Day_Status_Report"
    ''' <summary>
    ''' Produces one IN row and one OUT row per employee per day that has attendance, and renders
    ''' them with DailyAttendanDayStatusReport.rdlc and the ShowLogo parameter.
    ''' </summary>
    Public Sub Generate_LastDayStatusReport(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        ' The report parameter takes the text "Y" or "N" rather than a Boolean.
        Dim ShowLogo As String = "N"

        If chk_ShowCompanyLogo.Checked Then
            ShowLogo = "Y"
        End If

        Dim count As Integer = 0

        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj


        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' LoadReportData shows its own errors but returns no status, so an empty dataset is the
        ' only failure signal here.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub
        End If

        ' Employees are processed in list order, so rows in LogRecords are grouped by employee and
        ' then by date.
        While (count < objEmployeeList.Count)
            Calculate_Last_DayStatus(ObjSourceDataset, TargetDataset, FromDate, ToDate, CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), False)
            count = count + 1
        End While

        ' Adds one header row with the page title, the date range and the current user to
        ' ReportDetails, which is bound as the second data source.
        GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)

        Dim rs1 As New ReportDataSource
        rs1.Name = "AttendanceDetails_LogRecords"
        rs1.Value = TargetDataset.Tables("LogRecords")

        Dim rs2 As New ReportDataSource
        rs2.Name = "AttendanceDetails_ReportDetails"
        rs2.Value = TargetDataset.Tables("ReportDetails")
        Dim ParamList As New List(Of ReportParameter)


        ' A fresh viewer, not in the page's control tree, is used only to render the report to
        ' bytes.
        ReportViewer1 = New ReportViewer


        ' External images are allowed in the report. Company logos themselves travel as base64
        ' text in CompanyLogo.
        ReportViewer1.LocalReport.EnableExternalImages = True

        ' Data source names must equal the dataset names declared in the .rdlc file.
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(rs1)
        ReportViewer1.LocalReport.DataSources.Add(rs2)
        ' The parameter name must match a ShowLogo parameter declared in the .rdlc, or
        ' SetParameters fails.
        Dim P1 As New ReportParameter("ShowLogo", ShowLogo)

        ParamList.Add(P1)
        ' The report path is set before SetParameters, because parameters are checked against the
        ' loaded report definition.
        ReportViewer1.LocalReport.ReportPath = "Reports/DailyAttendanDayStatusReport.rdlc"

        ReportViewer1.LocalReport.SetParameters(ParamList)

        ' An empty table shows a message instead of downloading an empty file.
        If TargetDataset.Tables("LogRecords").Rows.Count > 0 Then
            ' GeneratePDFReport ends the response, so nothing runs after it on success.
            GeneratePDFReport()
        Else
            DisplayMessageBox("No Record Exists.")
        End If
    End Sub
#End Region

#Region "Calculate Last_Day_Status"
    ''' <summary>
    ''' Adds two rows per employee per day that has attendance: one IN and one OUT. Days without
    ''' attendance add nothing.
    ''' </summary>
    Public Sub Calculate_Last_DayStatus(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, Optional ByVal IsShortWorkedReport As Boolean = False)


        Dim count As Integer = 0
        Dim objDateFormat As New eTimeTrackLiteLibrary.Utilities.DateFormat
        ' The start date comes in as the handler's delimited string, and the next step truncates
        ' it to midnight.
        Dim currentDate As Date = CDate(Fromdate)
        ' Time is dropped so the loop steps in whole days. ToDate is truncated the same way at
        ' 765.
        currentDate = CDate(currentDate.ToString("yyyy-MM-dd"))

        ' The numeric EmployeeId goes unquoted into the filter, which narrows the source to this
        ' employee before the day loop runs.
        Dim dvEmployeeAttendance As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)

        If dvEmployeeAttendance.Count > 0 Then
            ' For 5 to 7 March the loop visits three days. A day with no attendance row adds
            ' nothing.
            While currentDate <= CDate(CDate(ToDate).ToString("yyyy-MM-dd"))
                ' ToTable copies the employee's rows before filtering by day. Only the first row
                ' of a day is used.
                Dim dvAttendance As New DataView(dvEmployeeAttendance.ToTable, "AttendanceDate=#" & currentDate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)

                If dvAttendance.Count > 0 Then
                    Dim Row As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    Row("EmployeeCode") = dvAttendance(0)("EmployeeCode")
                    Row("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    Row("EmployeeName") = dvAttendance(0)("EmployeeName")
                    Row("Department") = dvAttendance(0)("DepartmentSName")
                    Row("Company") = dvAttendance(0)("CompanySName")

                    ' The Date column holds text such as "05-03-2024", not a DateTime.
                    Row("Date") = currentDate.ToString("dd-MM-yyyy")

                    Row("CompanyLogo") = ""
                    ' A DBNull logo leaves CompanyLogo empty. Otherwise the bytes go in as base64
                    ' text for the report image.
                    If Not IsDBNull(dvAttendance(0)("Logo")) Then
                        Dim byteC() As Byte = Nothing
                        byteC = CType(dvAttendance(0)("Logo"), Byte())
                        If byteC Is Nothing Then
                            Row("CompanyLogo") = ""
                        Else
                            Row("CompanyLogo") = Convert.ToBase64String(CType(dvAttendance(0)("Logo"), Byte()))
                        End If

                    End If
                    ' 1900-01-01 00:00 is treated as no punch: only the date is shown and
                    ' DeviceName is left unset.
                    If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        ' With no in punch, Logdate carries only the day and DeviceName stays
                        ' unset. With a punch it carries, for example, "05-03-2024 09:02".
                        Row("Logdate") = currentDate.ToString("dd-MM-yyyy")

                    Else

                        Row("Logdate") = CDate(dvAttendance(0)("InTime")).ToString("dd-MM-yyyy HH:mm")

                        Row("DeviceName") = dvAttendance(0)("InDeviceId")
                    End If
                    Row("Direction") = "IN"
                    TargetDataset.Tables("LogRecords").Rows.Add(Row)

                    ' The OUT row repeats the employee columns from the same first row of the day.
                    ' CompanyLogo is set only on the IN row.
                    Dim Row1 As DataRow = TargetDataset.Tables("LogRecords").NewRow
                    Row1("EmployeeCode") = dvAttendance(0)("EmployeeCode")
                    Row1("EmployeeCodeInDevice") = ObjEmployee.DeviceCode
                    Row1("EmployeeName") = dvAttendance(0)("EmployeeName")
                    Row1("Department") = dvAttendance(0)("DepartmentSName")
                    Row1("Company") = dvAttendance(0)("CompanySName")
                    Row1("Date") = currentDate.ToString("dd-MM-yyyy")

                    If CDate(dvAttendance(0)("OutTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        Row1("Logdate") = currentDate.ToString("dd-MM-yyyy")
                    Else
                        Row1("Logdate") = CDate(dvAttendance(0)("OutTime")).ToString("dd-MM-yyyy HH:mm")
                        Row1("DeviceName") = dvAttendance(0)("OutDeviceId")
                    End If

                    Row1("Direction") = "OUT"

                    TargetDataset.Tables("LogRecords").Rows.Add(Row1)
                End If
                ' The loop advances by exactly one calendar day, and the loop condition stops it
                ' after the truncated To date.
                currentDate = DateAdd(DateInterval.Day, 1, currentDate)
            End While
        End If
    End Sub
#End Region

#Region "Attendance Summary Report"
    ''' <summary>
    ''' Builds one AttendanceLog row per employee per day from stored attendance and renders
    ''' AttendanceSummaryReport.rdlc. Unlike the log reports, it reads calculated attendance rather
    ''' than raw punches.
    ''' </summary>
    Public Sub Generate_Daily_Attendence(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)

        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee


        ' LoadReportData appends the AttendanceDate range to the filter and fills the page-level
        ' ObjSourceDataset through its ByRef parameter.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub
        End If

        While (count < objEmployeeList.Count)
            ' Each call appends that employee's days to AttendanceLog in TargetDataset, so all
            ' employees share one table.
            Calculate_Daily_Attendance(ObjSourceDataset, TargetDataset, FromDate, ToDate, CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee))
            count = count + 1
        End While
        ' The report header shows "Daily Attendance Report", not the page title.
        GetReportDetails(TargetDataset, FromDate, ToDate, "Daily Attendance Report")

        Dim rs1 As New ReportDataSource
        rs1.Name = "AttendanceDetails_AttendanceLog"
        rs1.Value = TargetDataset.Tables("AttendanceLog")

        Dim rs2 As New ReportDataSource
        rs2.Name = "AttendanceDetails_ReportDetails"
        rs2.Value = TargetDataset.Tables("ReportDetails")


        ReportViewer1 = New ReportViewer


        ReportViewer1.LocalReport.EnableExternalImages = True

        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(rs1)
        ReportViewer1.LocalReport.DataSources.Add(rs2)

        ' No report parameters are set for this report, so its .rdlc must not require ShowLogo.
        ReportViewer1.LocalReport.ReportPath = "Reports/AttendanceSummaryReport.rdlc"

        If TargetDataset.Tables("AttendanceLog").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No Record Exists.")
        End If
    End Sub
#End Region

#Region "Generate DailySheet Designation Report"

    ''' <summary>
    ''' Recalculates attendance, reloads it, then writes one row per designation per company per day
    ''' with present and total counts, and renders DailySheetDesignation.rdlc.
    ''' </summary>
    Public Sub Generate_DailySheet_Designation_Report(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' Deletes the stored attendance for this filter and range, then calculates it again
        ' employee by employee. This writes to the database.
        calculateAttendance(FromDate, ToDate, FilterExpression)
        ' The data is loaded only after the recalculation, so the report reads the rows that were
        ' just written.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub
        End If

        ' When called from the click handler this list already has at least one employee, because
        ' the handler exits first on an empty list.
        If objEmployeeList.Count <= 0 Then
            DisplayMessageBox("No Record Found")
            Exit Sub
        Else

            ' Groups employees by company and designation with a Count column, which serves as the
            ' fallback head count.
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeesDesignationGroupwise(CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, _
                                                                                             CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, FilterExpression, dtDistinctResult, objError)

            ' A grouping error stops the report here without calling DisplayMessageBox.
            If objError.Message <> "" Then
                Exit Sub
            End If
        End If



        ' Any exception ends the loop, shows its message and stops the report.
        Try
            For count = 0 To dtDistinctResult.Rows.Count - 1
                ' Count is kept as text and converted only if the DOR-based head count in the
                ' helper fails.
                Dim CompanyId As String = dtDistinctResult.Rows(count)("CompanyId").ToString()
                Dim strDesignation As String = dtDistinctResult.Rows(count)("Designation").ToString()
                Dim TotalEmployeeCount As String = dtDistinctResult.Rows(count)("Count").ToString()

                ' Rows with an empty designation are skipped.
                If strDesignation <> "" Then
                    CalculateDailySheetDesignationSummaryReport(strDesignation, TotalEmployeeCount, CInt(CompanyId), FromDate, ToDate, ObjSourceDataset, TargetDataset)
                End If
            Next
        Catch ex As Exception
            DisplayMessageBox(ex.Message)
            Exit Sub
        End Try

        ' The header always reads "Daily Sheet Designation". GetReportDetails also clears
        ' ReportType for this name.
        GetReportDetails(TargetDataset, FromDate, ToDate, "Daily Sheet Designation")

        Dim rs1 As New ReportDataSource
        rs1.Name = "AttendanceDetails_AttendanceLog"
        rs1.Value = TargetDataset.Tables("AttendanceLog")

        Dim rs2 As New ReportDataSource
        rs2.Name = "AttendanceDetails_ReportDetails"
        rs2.Value = TargetDataset.Tables("ReportDetails")


        ReportViewer1 = New ReportViewer


        ReportViewer1.LocalReport.EnableExternalImages = True

        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(rs1)
        ReportViewer1.LocalReport.DataSources.Add(rs2)

        ReportViewer1.LocalReport.ReportPath = "Reports/DailySheetDesignation.rdlc"

        If TargetDataset.Tables("AttendanceLog").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No Record Exists.")
        End If
    End Sub

    ''' <summary>
    ''' Adds one row per day for a designation in a company, giving the number present against the
    ''' number employed.
    ''' </summary>
    Private Sub CalculateDailySheetDesignationSummaryReport(ByVal DesignationName As String, ByVal TotalEmployeeCount As String, ByVal CompanyId As Integer, ByVal Fromdate As Date,
                                                            ByVal ToDate As Date, ByVal dsSource As DataSet, ByRef dsTarget As DataSet)

        ' The loop runs from the From date to the To date inclusive. For 5 March 00:00:00 to 7
        ' March 23:59:59 it writes rows for 5, 6 and 7 March.
        Dim currentDate As Date = Fromdate
        ' The view selects all days of one designation in one company. Each day below filters a
        ' copy of it by date.
        Dim dvCurrent As New DataView(dsSource.Tables(0), "Designation='" + DesignationName + "' and CompanyId= " + CompanyId.ToString(), "", DataViewRowState.CurrentRows)

        ' A designation with no attendance rows in the range adds no rows at all, even if
        ' employees hold it.
        If dvCurrent.Count > 0 Then

            While currentDate <= ToDate
                Dim TotalEmployee As Integer = 0

                Try
                    ' The head count for a day is the employees whose DOR is on or after that day.
                    ' If this filter throws, the group Count is used instead.
                    Dim dvEmployeeCount As New DataView(dtEmployeesList, "CompanyId= " + CompanyId.ToString() + " and Designation='" & DesignationName & "' and DOR >= #" + currentDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows)
                    ' Employees with DOR before the day drop out of the total. Four employees
                    ' whose DOR is in the future, plus one whose DOR is yesterday, give a total of
                    ' 4.
                    TotalEmployee = dvEmployeeCount.Count

                Catch ex As Exception
                    TotalEmployee = CInt(TotalEmployeeCount)
                End Try

                Dim CurrentDateRow As DataRow = dsTarget.Tables("AttendanceLog").NewRow
                ' Counts those fully present that day: Present > 0 and no absence, leave, holiday
                ' or weekly off. This count goes to Present.
                Dim dvAbsent As New DataView(dvCurrent.ToTable(), "Present>0 and Absent=0 and LeaveDuration=0 and Holiday=0 and WeeklyOff=0 and AttendanceDate=#" & currentDate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)

                ' Designation and company come from the first matching row for every day, since
                ' all rows in the view share them.
                CurrentDateRow("Designation") = dvCurrent(0)("Designation")
                CurrentDateRow("Company") = dvCurrent(0)("CompanySName")
                ' Both counts are stored as text. With 12 employees and 9 fully present, Present
                ' is "9" and Total is "12".
                CurrentDateRow("Present") = CStr(dvAbsent.Count)
                CurrentDateRow("Total") = CStr(TotalEmployee)
                CurrentDateRow("AttendanceDate") = currentDate.ToString("dd-MMM-yyyy")

                dsTarget.Tables("AttendanceLog").Rows.Add(CurrentDateRow)

                currentDate = DateAdd(DateInterval.Day, 1, currentDate)
            End While

        End If

    End Sub
#End Region

#Region "Calculate Attendance Records"
    ''' <summary>
    ''' Deletes the stored attendance for the filtered employees and the range, then recalculates
    ''' each employee in ascending id order. It runs only for the designation report.
    ''' </summary>
    Private Sub calculateAttendance(ByVal FromDate As Date, ByVal Todate As Date, ByVal FilterExpression As String)
        ' Delete earlier Attendance Calculated 
        Dim objEmployeeList As ArrayList

        objEmployeeList = New ArrayList

        ' Only ids are loaded here, sorted ascending by the " asc" argument, and each is cast with
        ' CInt in the loop below.
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeIdList(objEmployeeList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, FilterExpression, " asc")

        Dim i As Integer = 0
        Dim MachineLogsDataset As DataSet = Nothing

        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        ' The deletion runs first and for everyone at once. If it reports an error, no
        ' recalculation starts.
        eTimeTrackLiteLibrary.Manage.CalculateAttendenceManagement.DeleteAttendanceLogByFilter(CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, FilterExpression, FromDate, Todate, objError)

        If objError.Message <> "" Then
            DisplayMessageBox(objError.Message)
            Exit Sub
        End If

        ' The first employee whose calculation returns a message stops the loop, and later
        ' employees are not recalculated.
        While (i < objEmployeeList.Count)
            Dim message As String = ""

            ' Each employee is recalculated over the full range with the same filter. A non-empty
            ' return string is treated as an error message.
            message = eTimeTrackLiteLibrary.Manage.CalculateAttendenceManagement.CalculateEmployeeAttendance(CInt(objEmployeeList(i)), FromDate, Todate, MachineLogsDataset, FilterExpression, True, False)
            If message <> "" Then
                DisplayMessageBox(message)
                Exit Sub
            End If
            Dim CurrentProgress As Integer = CInt(i / objEmployeeList.Count * 100)
            i = i + 1
        End While
    End Sub
#End Region

#Region "Load Report Data"
    ''' <summary>
    ''' Adds date-only AttendanceDate bounds to the caller's filter and fills the caller's dataset
    ''' through the library. The page field is changed because callers pass ObjSourceDataset by
    ''' reference.
    ''' </summary>
    Private Sub LoadReportData(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef ObjSourceDataset As DataSet)
        ' Only the date part of each bound is used, so the range covers whole attendance days.
        FilterExpression = FilterExpression + " and AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & "#"
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.ReportManagement.LoadReportData(FilterExpression, objError, ObjSourceDataset)

        If objError.Message <> "" Then
            ' The error is only shown. Callers learn of the failure only if the dataset has no
            ' tables.
            DisplayMessageBox(objError.Message)
            Exit Sub
        End If
    End Sub
#End Region

#Region "Calculate Daily Attendance"
    ''' <summary>
    ''' Turns each stored attendance day of one employee into an AttendanceLog row. The minute
    ''' columns are formatted, punch gaps are derived, and partial-day shift times are swapped in
    ''' when they apply.
    ''' </summary>
    Public Sub Calculate_Daily_Attendance(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee)
        Dim count As Integer = 0
        Dim objDateFormat As New eTimeTrackLiteLibrary.Utilities.DateFormat
        Dim currentDate As Date = CDate(Fromdate)
        currentDate = CDate(currentDate.ToString("yyyy-MM-dd"))

        ' An empty source adds nothing for any employee.
        If SourceDataset.Tables(0).Rows.Count = 0 Then
            Exit Sub
        End If

        Dim dvEmployeeAttendance As DataView
        ' Filtering by employee first keeps the per-day filter below small. ToTable copies only
        ' this employee's rows.
        dvEmployeeAttendance = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, _
                      "", DataViewRowState.CurrentRows)

        If dvEmployeeAttendance.Count > 0 Then
            ' The To date is truncated to midnight, so a To value of 23:59:59 still includes its
            ' own day.
            While currentDate <= CDate(CDate(ToDate).ToString("yyyy-MM-dd"))
                Dim dvAttendance As DataView
                dvAttendance = New DataView(dvEmployeeAttendance.ToTable, "AttendanceDate=#" & currentDate.ToString("yyyy-MM-dd") & "#", _
              "", DataViewRowState.CurrentRows)

                If dvAttendance.Count > 0 Then
                    Dim Row As DataRow = TargetDataset.Tables("AttendanceLog").NewRow

                    Row("EmployeeCode") = dvAttendance(0)("EmployeeCode")
                    Row("EmployeeName") = dvAttendance(0)("EmployeeName")
                    Row("Department") = dvAttendance(0)("DepartmentSName")
                    Row("Designation") = dvAttendance(0)("Designation")
                    Row("Category") = dvAttendance(0)("CategorySName")
                    Row("EmployementType") = dvAttendance(0)("EmployementType")
                    Row("Company") = dvAttendance(0)("CompanySName")
                    ' The date is stored as text such as "05-Mar-2024".
                    Row("AttendanceDate") = CDate(dvAttendance(0)("AttendanceDate")).ToString("dd-MMM-yyyy")
                    Row("ShiftName") = dvAttendance(0)("ShiftSName")
                    Row("ShiftBeginTime") = dvAttendance(0)("BeginTime")
                    Row("ShiftEndTime") = dvAttendance(0)("EndTime")

                    Row("CompanyLogo") = ""
                    If Not IsDBNull(dvAttendance(0)("Logo")) Then
                        Dim byteC() As Byte = Nothing
                        byteC = CType(dvAttendance(0)("Logo"), Byte())
                        If byteC Is Nothing Then
                            Row("CompanyLogo") = ""
                        Else
                            Row("CompanyLogo") = Convert.ToBase64String(CType(dvAttendance(0)("Logo"), Byte()))
                        End If

                    End If
                    ' Grade and Team come from the employee object rather than the attendance row.
                    Row("Grade") = ObjEmployee.Grade
                    Row("Team") = ObjEmployee.Team
                    Row("Remarks") = dvAttendance(0)("Remarks")
                    ' With no in punch, InTime is blanked and InDevice stays unset. Otherwise
                    ' InTime holds only the hour and minute, such as "09:02".
                    If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        Row("InTime") = ""
                    Else
                        Row("InDevice") = dvAttendance(0)("InDeviceId")
                        Row("InTime") = CDate(dvAttendance(0)("InTime")).ToString("HH:mm")
                    End If
                    If CDate(dvAttendance(0)("OutTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                        Row("OutTime") = ""
                    Else
                        Row("OutDevice") = dvAttendance(0)("OutDeviceId")
                        Row("OutTime") = CDate(dvAttendance(0)("OutTime")).ToString("HH:mm")
                    End If


                    ' The stored minutes are converted to the library's display form. Duration1
                    ' below keeps the raw number.
                    Row("Duration") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Duration")))

                    ' Duration1 stays in raw minutes, unlike the formatted columns. Duration 480
                    ' plus Overtime 30 gives 510.
                    Row("Duration1") = CInt(dvAttendance(0)("Duration")) + CInt(dvAttendance(0)("Overtime"))

                    Row("LateBy") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("LateBy")))
                    Row("EarlyBy") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("EarlyBy")))
                    ' A missed out punch adds " (No OutPunch)" to the status and blanks OutTime,
                    ' even when one was set above.
                    If CType(dvAttendance(0)("MissedOutPunch"), Boolean) Then
                        Row("Status") = dvAttendance(0)("Status") & " (No OutPunch)"
                        Row("OutTime") = ""
                    Else
                        Row("Status") = dvAttendance(0)("Status")
                    End If
                    ' StatusCode is trimmed, so padding from a fixed-width column does not reach
                    ' the report.
                    Row("StatusCode") = dvAttendance(0)("StatusCode").ToString.Trim

                    Row("PunchRecords") = dvAttendance(0)("PunchRecords")
                    Row("Overtime") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Overtime")))
                    Row("Present") = dvAttendance(0)("Present")
                    Row("Absent") = dvAttendance(0)("Absent")
                    Row("Holiday") = dvAttendance(0)("Holiday")
                    Row("WeeklyOff") = dvAttendance(0)("WeeklyOff")
                    Row("LeaveDuration") = dvAttendance(0)("LeaveDuration")
                    ' If the column holds a Boolean, CInt(True) is -1 in VB, and Abs turns it into
                    ' 1, so IsonOD holds 0 or 1.
                    Row("IsonOD") = Math.Abs(CInt(dvAttendance(0)("IsonSpecialOff")))
                    Row("PunchRecords") = dvAttendance(0)("PunchRecords")
                    ' Total formats worked plus overtime minutes. For example, 480 and 30 become
                    ' 510 minutes in display form.
                    Row("Total") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Overtime")) + CInt(dvAttendance(0)("Duration")))

                    Dim OutDuration As Integer = 0
                    Dim InDuration As Integer = 0
                    ' OutDuration is the in-to-out span minus worked time and overtime; InDuration
                    ' is what remains of the span. For In 09:00, Out 18:00, Duration 480 and
                    ' Overtime 0: span 540, OutDuration 60, InDuration 480.
                    If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" AndAlso CDate(dvAttendance(0)("OutTime")).ToString("yyyy-MM-dd HH:mm") <> "1900-01-01 00:00" Then
                        ' Both gap figures are computed only when both punches are real. Otherwise
                        ' both stay 0 and are formatted as zero.
                        OutDuration = (Math.Abs(DateDiff(DateInterval.Minute, CDate(dvAttendance(0)("OutTime")), CDate(dvAttendance(0)("InTime"))))) - dvAttendance(0)("Duration") - dvAttendance(0)("Overtime")
                        InDuration = Math.Abs(DateDiff(DateInterval.Minute, CDate(dvAttendance(0)("OutTime")), CDate(dvAttendance(0)("InTime")))) - OutDuration
                    End If
                    Row("OutDuration") = objDateFormat.ConvertMinuteToProperFormat(OutDuration)
                    Row("InDuration") = objDateFormat.ConvertMinuteToProperFormat(InDuration)

                    'Partial day off

                    If IsDBNull(dvAttendance(0)("IsPartialDayApplicable")) Then
                        ' The write goes to the per-day copy made by ToTable, so the page's source
                        ' dataset keeps its null.
                        dvAttendance(0)("IsPartialDayApplicable") = False
                    End If

                    ' DayOfWeek counts Sunday as 0 through Saturday as 6, so PartialDay must use
                    ' the same numbering.
                    Dim dow As Integer = currentDate.DayOfWeek

                    If CType(dvAttendance(0)("IsPartialDayApplicable"), Boolean) Then
                        ' PartialDay 6 matches only Saturdays, since Saturday is 6 in DayOfWeek.
                        If dow = CInt(dvAttendance(0)("PartialDay")) Then

                            ' On the partial day, the shift times shown come from the partial-day
                            ' columns instead of BeginTime and EndTime.
                            Row("ShiftBeginTime") = dvAttendance(0)("PartialDayBeginTime")
                            Row("ShiftEndTime") = dvAttendance(0)("PartialDayEndTime")
                        End If
                    End If

                    Dim PartialDayBeginTime As Date
                    Dim PartialDayEndTime As Date
                    PartialDayBeginTime = CDate(Now().ToString("yyyy-MM-dd") + " " & Row("ShiftEndTime"))
                    PartialDayEndTime = CDate(Now().ToString("yyyy-MM-dd") + " " & Row("ShiftEndTime"))
                    If (PartialDayBeginTime > PartialDayEndTime) Then

                        PartialDayEndTime = DateAdd(DateInterval.Day, 1, PartialDayEndTime)
                    End If
                    ' The row is added once per attendance day, after all its columns are set.
                    TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                End If
                currentDate = DateAdd(DateInterval.Day, 1, currentDate)
            End While
        End If
    End Sub
#End Region

#Region "Generate LogRecords Report (Data Matrix)"
    ''' <summary>
    ''' Lists up to 16 punch times per employee per day, adds a day status from the database, and
    ''' renders DailyDayWiseLogReport.rdlc with ShowLogo.
    ''' </summary>
    Public Sub Generate_LogRecords_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList)
        Dim ShowLogo As String = "N"

        If chk_ShowCompanyLogo.Checked Then
            ShowLogo = "Y"
        End If

        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' This report reads raw device logs, so it is bounded by LogDate rather than
        ' AttendanceDate. The filter is extended by reference.
        DateWiseFilterExpression(FromDate, ToDate, FilterExpression)
        ' The loader fills the page-level dataset in ascending log order, given the " Asc"
        ' argument.
        eTimeTrackLiteLibrary.Manage.ReportManagement.GetEmployeeLogDetailsByDatasset(ObjSourceDataset, FilterExpression, objError, FromDate, ToDate, " Asc")


        While (count < objEmployeeList.Count)
            ' The delimited date strings are converted to Date for the helper, which truncates
            ' them to whole days.
            Calculate_DailyDayWise_LogReport(ObjSourceDataset, TargetDataset, CDate(FromDate), CDate(ToDate), CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee))
            count = count + 1
        End While
        GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)

        Dim rs1 As New ReportDataSource
        rs1.Name = "AttendanceDetails_LogRecords"
        rs1.Value = TargetDataset.Tables("LogRecords")

        Dim rs2 As New ReportDataSource
        rs2.Name = "AttendanceDetails_ReportDetails"
        rs2.Value = TargetDataset.Tables("ReportDetails")
        Dim ParamList As New List(Of ReportParameter)
        ReportViewer1 = New ReportViewer


        ReportViewer1.LocalReport.EnableExternalImages = True

        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(rs1)
        ReportViewer1.LocalReport.DataSources.Add(rs2)
        Dim P1 As New ReportParameter("ShowLogo", ShowLogo)

        ParamList.Add(P1)
        ReportViewer1.LocalReport.ReportPath = "Reports/DailyDayWiseLogReport.rdlc"


        ReportViewer1.LocalReport.SetParameters(ParamList)

        ' The message differs from the other reports' "No Record Exists." wording.
        If TargetDataset.Tables("LogRecords").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No AttendanceLog exists .")
        End If
    End Sub
#End Region

#Region "Calculate Daily Atendence"
    ''' <summary>
    ''' Writes one row per employee per day in the range, even when the day has no punches. Its Log1
    ''' to Log16 columns hold the day's punch times in ascending order.
    ''' </summary>
    Public Sub Calculate_DailyDayWise_LogReport(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee)
        Dim currentDate As Date

        Dim NewDatatable As DataTable
        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            NewDatatable = New DataTable()
            NewDatatable.Columns.Add("EmployeeCode")
            NewDatatable.Columns.Add("EmployeeName")
            NewDatatable.Columns.Add("Company")
            NewDatatable.Columns.Add("Department")
            NewDatatable.Columns.Add("EmployementType")
            NewDatatable.Columns.Add("Category")
            NewDatatable.Columns.Add("LogDate")
            NewDatatable.Columns.Add("Direction")
            NewDatatable.Columns.Add("DeviceName")
            NewDatatable.Columns.Add("Date", Type.GetType("System.DateTime"))

            NewDatatable.Columns.Add("CompanyLogo")

            TargetDataset.Tables.Add("LogRecords")
        End If

        Dim dvFullAttendance As DataView
        ' Only this employee's logs across the whole range. Each day then takes a fresh copy of
        ' them.
        dvFullAttendance = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, _
                                        "", DataViewRowState.CurrentRows)

        currentDate = CDate(Fromdate.ToString("yyyy-MM-dd"))
        While currentDate <= CDate(ToDate.ToString("yyyy-MM-dd"))
            Dim CurrentAttendenceDateRows As DataTable

            ' The employee's rows are copied again for each day, then narrowed to that day and
            ' sorted by time.
            CurrentAttendenceDateRows = dvFullAttendance.ToTable()
            Dim DaydvFullAttendance As DataView
            DaydvFullAttendance = New DataView(CurrentAttendenceDateRows, "logDate >=#" + currentDate.ToString("yyyy-MM-dd") + " 00:00# and logDate <= #" + currentDate.ToString("yyyy-MM-dd") + " 23:59:59#", _
                                     "logDate asc", DataViewRowState.CurrentRows)

            Dim i As Integer = 0


            Dim Row As DataRow = TargetDataset.Tables("LogRecords").NewRow
            ' Employee columns come from the employee object, so days without any punch still
            ' carry name and company.
            Row("EmployeeCode") = ObjEmployee.EmployeeCode
            Row("EmployeeName") = ObjEmployee.EmployeeName
            Row("Department") = ObjEmployee.DepartmentSName
            Row("Category") = ObjEmployee.CategorySName
            Row("EmployementType") = ObjEmployee.EmployementType
            Row("Company") = ObjEmployee.CompanySName


            Dim byteC() As Byte = Nothing
            Try
                byteC = CType(IIf(IsDBNull(SourceDataset.Tables(0).Rows(i)("Logo")), "", SourceDataset.Tables(0).Rows(i)("Logo")), Byte())
                Row("CompanyLogo") = Convert.ToBase64String(byteC)
            Catch ex As Exception
                byteC = Nothing
                Row("CompanyLogo") = ""
            End Try

            ' The employee's own CompanyLogo is what the row finally carries.
            Row("CompanyLogo") = ObjEmployee.CompanyLogo
            ' Date holds text such as "2024-03-05".
            Row("Date") = currentDate.ToString("yyyy-MM-dd")

            'Get the Day Status 
            Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

            ' One database call per employee per day: 100 employees over 31 days make 3,100 calls.
            Row("DayStatus") = eTimeTrackLiteLibrary.Manage.ReportManagement.GetDayStatusByEmployeeIdAndAttDate(ObjEmployee.EmployeeId, CDate(currentDate.ToString("yyyy-MM-dd")), objError)
            If DaydvFullAttendance.Count > 0 Then
                While DaydvFullAttendance.Count > i
                    ' At most 16 punches fill Log1 to Log16. Later punches in the day are dropped.
                    If i >= 16 Then
                        Exit While
                    End If

                    ' Punches at 08:58, 13:02 and 17:45 fill Log1 with "08:58", Log2 with "13:02"
                    ' and Log3 with "17:45". Log4 to Log16 stay empty.
                    Row("Log" + CStr(i + 1)) = CDate(DaydvFullAttendance(i)("LogDate")).ToString("HH:mm")
                    i = i + 1
                End While
            End If
            ' The row is added whether or not the day had punches.
            TargetDataset.Tables("LogRecords").Rows.Add(Row)
            currentDate = DateAdd(DateInterval.Day, 1, currentDate)
        End While
    End Sub
#End Region

#Region "Generate EmploymentTypeMatrix"
    ''' <summary>
    ''' Builds one row per present employee-day with company, department and employment type, then
    ''' renders the company or department matrix layout chosen from the page-level ReportName.
    ''' </summary>
    Public Sub Generate_EmployementType_Matrix(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList)
        Dim ShowLogo As String = "N"

        If chk_ShowCompanyLogo.Checked Then
            ShowLogo = "Y"
        End If

        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' When called from the click handler the list is never empty. The message names a
        ' department whichever matrix is running.
        If objEmployeeList.Count < 1 Then
            DisplayMessageBox("There is no Employee in this Department.")
            Exit Sub
        End If

        ' The bounds are date-only, as in LoadReportData, but the data comes from the separate
        ' matrix loader below.
        FilterExpression = FilterExpression + " and AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & "# and AttendanceDate <=#" & CDate(ToDate).ToString("yyyy-MM-dd") & "#"
        ' The matrix loader fills the page-level dataset. Its error is checked right after the
        ' call, unlike the log loaders.
        eTimeTrackLiteLibrary.Manage.ReportManagement.LoadReportDataForMatrix(FilterExpression, objError, ObjSourceDataset)

        If objError.Message <> "" Then
            DisplayMessageBox(objError.Message)
            Exit Sub
        End If

        ' Only the first table is read. With no rows, no report is built and a message is shown
        ' instead.
        If (ObjSourceDataset.Tables(0).Rows.Count > 0) Then

            'code for Employee Code vs Department
            Dim NewDatatable As New DataTable
            NewDatatable.TableName = "AttendanceDetails_AttendanceLog"
            NewDatatable.Columns.Add("EmployeeCode")
            NewDatatable.Columns.Add("Department")
            NewDatatable.Columns.Add("Company")
            NewDatatable.Columns.Add("EmployementType")
            NewDatatable.Columns.Add("CompanyLogo")
            TargetDataset.Tables.Add(NewDatatable)

            Dim j As Integer = 0
            Dim dv As DataView = New DataView(ObjSourceDataset.Tables(0))
            While (dv.Count <> j)

                ' Only days with Present > 0 count, giving one row per present employee-day.
                If CDbl(dv(j)("Present")) > 0 Then
                    Dim Row As DataRow = TargetDataset.Tables("AttendanceLog").NewRow

                    ' Each row is one employee on one present day, so the matrix counts
                    ' employee-days rather than distinct employees.
                    Row("EmployeeCode") = dv(j)("EmployeeCode")
                    Row("Company") = dv(j)("CompanySName")
                    Row("Department") = dv(j)("DepartmentSName")
                    Row("EmployementType") = dv(j)("EmployementType")
                    Row("CompanyLogo") = ""
                    If Not IsDBNull(dv(j)("Logo")) Then
                        Dim byteC() As Byte = Nothing
                        byteC = CType(dv(j)("Logo"), Byte())
                        If byteC Is Nothing Then
                            Row("CompanyLogo") = ""
                        Else
                            Row("CompanyLogo") = Convert.ToBase64String(CType(dv(j)("Logo"), Byte()))
                        End If
                    End If
                    TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                End If
                j = j + 1
            End While

            ' Every source row may have Present 0. Then nothing is added and no empty file is
            ' sent.
            If TargetDataset.Tables("AttendanceLog").Rows.Count = 0 Then
                DisplayMessageBox("No Employee is Present on that Date .")
                Exit Sub
            End If

            ' The header uses the page title, so the file name and the header name match.
            GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)

            Dim rs1 As New ReportDataSource
            rs1.Name = "AttendanceDetails_AttendanceLog"
            rs1.Value = TargetDataset.Tables("AttendanceLog")

            Dim rs2 As New ReportDataSource
            rs2.Name = "AttendanceDetails_ReportDetails"
            rs2.Value = TargetDataset.Tables("ReportDetails")


            ReportViewer1 = New ReportViewer


            ReportViewer1.LocalReport.EnableExternalImages = True

            ReportViewer1.LocalReport.DataSources.Clear()
            ReportViewer1.LocalReport.DataSources.Add(rs1)
            ReportViewer1.LocalReport.DataSources.Add(rs2)

            ' The path is chosen from the page-level ReportName. Any other name leaves the path
            ' unset.
            If ReportName = "Company vs EmployementType Matrix" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/CompanyEmployementType.rdlc"
            ElseIf ReportName = "Department vs EmployementType Matrix" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/DepartmentEmployementType.rdlc"
            End If

            ' For any name other than the two matrix titles the path would stay unset. The click
            ' handler reaches this method only for those two titles.
            GeneratePDFReport()
        Else
            DisplayMessageBox("No AttendanceLog exists .")
        End If
    End Sub
#End Region

#Region "Generate"
    ''' <summary>
    ''' Appends one header row to ReportDetails with the report name, the formatted range, the print
    ''' time and the current user. Every report binds it as AttendanceDetails_ReportDetails.
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)
        If TargetDataset.Tables("ReportDetails").Columns.Count = 0 Then
            Dim TempDataTable As New DataTable

            TempDataTable.Columns.Add("ReportName")
            TempDataTable.Columns.Add("FromDate")
            TempDataTable.Columns.Add("ToDate")
            TempDataTable.Columns.Add("PrintDate")
            TempDataTable.Columns.Add("UserName")
            TempDataTable.Columns.Add("UserRole")
            TempDataTable.TableName = "AttendanceDetails_ReportDetails"


            TargetDataset.Tables.Add("ReportDetails")
        End If

        Dim row As DataRow = TargetDataset.Tables("ReportDetails").NewRow
        ' MMM follows the current culture's month names.
        row("FromDate") = CDate(FromDate).ToString("MMM dd yyyy")
        row("ToDate") = CDate(ToDate).ToString("MMM dd yyyy")

        ' Only this report clears ReportType before the name is chosen.
        If ReportName = "Daily Sheet Designation" Then
            ReportType = ""
        End If

        ' ReportType is Nothing unless set, and VB treats Nothing = "" as True, so the plain
        ' report name is used.
        If ReportType = "" Then
            row("ReportName") = ReportName
        Else
            row("ReportName") = ReportName + " (" + ReportType + ")"
        End If

        ' PrintDate is the server's local time when the report is built, such as "Mar 07 2024
        ' 14:30".
        row("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")
        ' Login and RoleName are read from the session user without a null check, so LoginUser
        ' must still be in session.
        row("UserName") = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).Login
        row("UserRole") = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).RoleName
        TargetDataset.Tables("ReportDetails").Rows.Add(row)
    End Sub
#End Region

#Region "Generate Graph"
    ''' <summary>
    ''' Classifies each source attendance row as late-or-early, present, leave or absent, and
    ''' renders the employee, department or company graph chosen from the page-level ReportName.
    ''' </summary>
    Public Sub Generate_Graph(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList)
        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        ' The handler exits on an empty list first, so this guard matters only for other callers.
        If objEmployeeList.Count < 1 Then
            DisplayMessageBox("No Records exists.")
            Exit Sub
        End If
        ' The same date-only AttendanceDate bounds and matrix loader are used as in
        ' Generate_EmployementType_Matrix.
        FilterExpression = FilterExpression + " and AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & "# and AttendanceDate <=#" & CDate(ToDate).ToString("yyyy-MM-dd") & "#"
        eTimeTrackLiteLibrary.Manage.ReportManagement.LoadReportDataForMatrix(FilterExpression, objError, ObjSourceDataset)

        If objError.Message <> "" Then
            DisplayMessageBox(objError.Message)
            Exit Sub
        End If
        If (ObjSourceDataset.Tables(0).Rows.Count > 0) Then


            Dim NewDatatable As New DataTable
            NewDatatable.TableName = "AttendanceDetails_AttendanceLog"
            NewDatatable.Columns.Add("EmployeeCode")
            NewDatatable.Columns.Add("EmployeeName")
            NewDatatable.Columns.Add("Company")
            NewDatatable.Columns.Add("Department")
            NewDatatable.Columns.Add("Status")

            TargetDataset.Tables.Add(NewDatatable)

            Dim i As Integer = 0
            If ObjSourceDataset.Tables(0).Rows.Count > 0 Then
                Dim dv As DataView = New DataView(ObjSourceDataset.Tables(0))
                While (dv.Count <> i)
                    Dim Row As DataRow = TargetDataset.Tables("AttendanceLog").NewRow

                    ' A row is filled for every source row but is added only when a status applies
                    ' below.
                    Row("EmployeeCode") = dv(i)("EmployeeCode")
                    Row("EmployeeName") = dv(i)("EmployeeName")
                    Row("Department") = dv(i)("DepartmentSName")
                    Row("Company") = dv(i)("CompanySName")

                    ' The checks run in order, so each day gets one status. A day with Present > 0
                    ' and LateBy 10 counts as "LateBy/EarlyBy", not "Present". A day matching none
                    ' of the four checks adds no row.
                    If dv(i)("LateBy") <> 0 Or dv(i)("EarlyBy") <> 0 Then
                        Row("Status") = "LateBy/EarlyBy"
                        TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                    ElseIf CDbl(dv(i)("Present")) > 0 Then
                        Row("Status") = "Present"
                        TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                    ElseIf dv(i)("IsOnLeave") Then
                        Row("Status") = "Leave"
                        TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                    ElseIf CDbl(dv(i)("Absent")) > 0 Then
                        Row("Status") = "Absent"
                        TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                    End If
                    i = i + 1
                End While
            End If
            ' The page title goes into the header, and GeneratePDFReport uses it as the file name.
            GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)
            Dim rs1 As New ReportDataSource
            rs1.Name = "AttendanceDetails_AttendanceLog"
            rs1.Value = TargetDataset.Tables("AttendanceLog")

            Dim rs2 As New ReportDataSource
            rs2.Name = "AttendanceDetails_ReportDetails"
            rs2.Value = TargetDataset.Tables("ReportDetails")


            ReportViewer1 = New ReportViewer


            ReportViewer1.LocalReport.EnableExternalImages = True

            ReportViewer1.LocalReport.DataSources.Clear()
            ReportViewer1.LocalReport.DataSources.Add(rs1)
            ReportViewer1.LocalReport.DataSources.Add(rs2)
            ' The path is picked from the page field, which the click handler sets from the title
            ' before dispatching.
            If ReportName = "Company Graph" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/CompanyGraph.rdlc"
            ElseIf ReportName = "Department Graph" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/DepartmentGraph.rdlc"
            ElseIf ReportName = "Employee Graph" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/EmployeeGraph.rdlc"
            End If
            GeneratePDFReport()
        Else
            DisplayMessageBox("No AttendanceLog exists .")

        End If
    End Sub
#End Region

#Region "CalculateWorkCodewiseCanteenReport"
    ''' <summary>
    ''' Writes one row per day for one employee. For each canteen work code it records the name and
    ''' the number of logs that day.
    ''' </summary>
    Public Sub CalculateWorkCodewiseCanteenReport(ByVal objemployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal objWorkCodeListView As DataView, ByVal ObjSourceDataset As DataSet,
                                                  ByRef objTargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date)
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim CurrentDate As Date

        ' Both bounds are truncated to midnight, so every day from From to To gets a row,
        ' including days with no logs.
        CurrentDate = CDate(Fromdate.ToString("yyyy-MM-dd"))


        While (CurrentDate <= CDate(ToDate.ToString("yyyy-MM-dd")))

            Dim count As Integer = 0

            Dim TargetRow As DataRow = objTargetDataset.Tables("EmployeeAttendance").NewRow
            TargetRow("EmployeeId") = objemployee.EmployeeId
            TargetRow("EmployeeCode") = objemployee.EmployeeCode
            TargetRow("EmployeeName") = objemployee.EmployeeName
            TargetRow("Department") = objemployee.DepartmentSName
            TargetRow("Company") = objemployee.CompanySName
            ' The date goes in column 31d6. Work code N uses column "Nd1" for its name and "Nd2"
            ' for its log count. For three work codes that is 1d1–3d1 and 1d2–3d2, so the
            ' EmployeeAttendance table must have a pair for every canteen work code.
            TargetRow("31d6") = CurrentDate.ToString("yyyy-MM-dd")
            While (objWorkCodeListView.Count > count)
                ' The list view's columns are read by the names WorKCodeName and WorKCode, so the
                ' view returned by the library must expose them.
                Dim WorkCodeName As String = CStr(objWorkCodeListView(count)("WorKCodeName"))
                Dim WorkCode As String = CStr(objWorkCodeListView(count)("WorKCode"))

                ' Index 0 writes "1d1", index 1 writes "2d1", and so on, in the order of the
                ' work-code view.
                TargetRow(CStr(count + 1) + "d1") = WorkCodeName

                ' Counts an employee's logs for one work code between 00:00:00 and 23:59:59 of the
                ' day.
                Dim dvcurrentwiseRecords As New DataView(ObjSourceDataset.Tables(0), "EmployeeId=" + objemployee.EmployeeId.ToString() + " and WorkCode='" + WorkCode + "' and LogDate>=#" + CurrentDate.ToString("yyyy-MM-dd 00:00:00") + "# and LogDate<=#" + CurrentDate.ToString("yyyy-MM-dd 23:59:59") + "#", "", DataViewRowState.CurrentRows)

                If dvcurrentwiseRecords.Count > 0 Then
                    ' Two logs for the work code that day store 2. Codes with no logs store 0, so
                    ' no count column stays empty.
                    TargetRow(CStr(count + 1) + "d2") = dvcurrentwiseRecords.Count
                Else
                    TargetRow(CStr(count + 1) + "d2") = 0
                End If
                count = count + 1
            End While

            ' The row is added even when every count is 0, giving one row per employee per day.
            objTargetDataset.Tables("EmployeeAttendance").Rows.Add(TargetRow)
            CurrentDate = CDate(DateAdd(DateInterval.Day, 1, CurrentDate))
        End While
    End Sub
#End Region

#Region "CalculateWorkCodewiseCanteenConsolidatedReport"
    ''' <summary>
    ''' Writes one row per employee with, for each canteen work code, its name and the number of
    ''' logs over the whole range.
    ''' </summary>
    Public Sub CalculateWorkCodewiseCanteenConsolidatedReport(ByVal objemployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal objWorkCodeListView As DataView, ByVal ObjSourceDataset As DataSet,
                                                  ByRef objTargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date)
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim count As Integer = 0
        ' A single row is shared by all work codes and the whole range, unlike the daily variant.
        Dim TargetRow As DataRow = objTargetDataset.Tables("EmployeeAttendance").NewRow
        TargetRow("EmployeeId") = objemployee.EmployeeId
        TargetRow("EmployeeCode") = objemployee.EmployeeCode
        TargetRow("EmployeeName") = objemployee.EmployeeName
        TargetRow("Department") = objemployee.DepartmentSName
        TargetRow("Company") = objemployee.CompanySName
        Dim IsEntryTrue As Boolean = False
        While (objWorkCodeListView.Count > count)
            IsEntryTrue = True
            Dim WorkCodeName As String = CStr(objWorkCodeListView(count)("WorKCodeName"))
            Dim WorkCode As String = CStr(objWorkCodeListView(count)("WorKCode"))
            TargetRow(CStr(count + 1) + "d1") = WorkCodeName

            ' The bounds span the whole range, from the From day at 00:00:00 to the To day at
            ' 23:59:59.
            Dim dvcurrentwiseRecords As New DataView(ObjSourceDataset.Tables(0), "EmployeeId=" + objemployee.EmployeeId.ToString() + " and WorkCode='" + WorkCode + "' and LogDate>=#" + Fromdate.ToString("yyyy-MM-dd 00:00:00") + "# and LogDate<=#" + ToDate.ToString("yyyy-MM-dd 23:59:59") + "#", "", DataViewRowState.CurrentRows)

            If dvcurrentwiseRecords.Count > 0 Then
                TargetRow(CStr(count + 1) + "d2") = dvcurrentwiseRecords.Count
            Else
                TargetRow(CStr(count + 1) + "d2") = 0
            End If
            count = count + 1
        End While

        ' A row is added only if at least one work code exists. An empty work-code list yields no
        ' rows, and the caller then shows "No Log exists".
        If IsEntryTrue = True Then
            objTargetDataset.Tables("EmployeeAttendance").Rows.Add(TargetRow)
        End If
    End Sub
#End Region

#Region "Generate_WorkCode_Canteen_Report"
    ''' <summary>
    ''' Loads canteen work codes and the raw logs in the range, fills EmployeeAttendance with
    ''' per-day or whole-range counts, and renders the daily or consolidated work-code layout.
    ''' </summary>
    Public Sub Generate_WorkCode_Canteen_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList,
                                                ByVal ReportName As String)
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        Dim WorkCodeList As New ArrayList
        Dim TargetDataset As New AttendanceDetails
        Dim count As Integer = 0
        Dim i As Integer = 0
        Dim objWorkCodeListView As New DataView

        ' The work-code list is loaded before the logs. Its order decides which numbered column
        ' pair each code uses.
        eTimeTrackLiteLibrary.Manage.WorkCodeManagement.GetWorkCodeForCanteenList(objWorkCodeListView, objError)

        ' The filter gains LogDate bounds by reference before the log loader uses it.
        DateWiseFilterExpression(FromDate, ToDate, FilterExpression)
        eTimeTrackLiteLibrary.Manage.ReportManagement.GetEmployeeCanteenWorkCodeLogsInDatasset(ObjSourceDataset, FilterExpression, objError, FromDate, ToDate, " Asc")
        ' Commits the loaded rows so the views below see them as unchanged current rows.
        ObjSourceDataset.AcceptChanges()

        ' With no logs, no rows are built and the path stays unset. The check at the end then
        ' shows the message.
        If ObjSourceDataset.Tables(0).Rows.Count > 0 Then
            While (count < objEmployeeList.Count)

                ' Daily and consolidated are told apart by the word "Daily" in the title. Only
                ' "Work Code Report(Daily)" may contain it.
                If ReportName.Contains("Daily") Then
                    CalculateWorkCodewiseCanteenReport(CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), objWorkCodeListView, ObjSourceDataset, TargetDataset, CDate(FromDate), CDate(ToDate))
                Else
                    CalculateWorkCodewiseCanteenConsolidatedReport(CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), objWorkCodeListView, ObjSourceDataset, TargetDataset, CDate(FromDate), CDate(ToDate))
                End If
                count = count + 1
            End While


            ' The header uses the page title, which matches the ReportName argument passed here.
            GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)
            Dim rs1 As New ReportDataSource
            ' This report binds EmployeeAttendance instead of LogRecords or AttendanceLog, so its
            ' .rdlc dataset name must match.
            rs1.Name = "AttendanceDetails_EmployeeAttendance"
            rs1.Value = TargetDataset.Tables("EmployeeAttendance")

            Dim rs2 As New ReportDataSource
            rs2.Name = "AttendanceDetails_ReportDetails"
            rs2.Value = TargetDataset.Tables("ReportDetails")

            ReportViewer1 = New ReportViewer


            ReportViewer1.LocalReport.EnableExternalImages = True
            ReportViewer1.LocalReport.DataSources.Clear()

            ReportViewer1.LocalReport.DataSources.Add(rs1)
            ReportViewer1.LocalReport.DataSources.Add(rs2)

            ' The same "Daily" test as in the employee loop picks the layout, so rows and layout
            ' always agree.
            If ReportName.Contains("Daily") Then
                ReportViewer1.LocalReport.ReportPath = "Reports/WorkCodeDailyReport.rdlc"
            Else
                ReportViewer1.LocalReport.ReportPath = "Reports/WorkCodeConsolidatedReport.rdlc"
            End If

        End If

        ' This check is also reached when the source had no rows. The target table is then empty,
        ' so the message is shown and the report, whose path was never set, is not rendered.
        If TargetDataset.Tables("EmployeeAttendance").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No Log exists .")

        End If
    End Sub
#End Region

#Region "Generate Work Code Report"
    ''' <summary>
    ''' Loads raw logs in the range, fills missing work-code names, then builds per-day or per-range
    ''' first-to-last spans for each employee and work code, and renders one of the two work-code
    ''' layouts with ShowLogo.
    ''' </summary>
    Public Sub Generate_WorkCode_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList)
        Dim ShowLogo As String = "N"

        If chk_ShowCompanyLogo.Checked Then
            ShowLogo = "Y"
        End If

        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' LogDate bounds are appended by reference, so the distinct work-code lookup below uses
        ' the same filter.
        DateWiseFilterExpression(FromDate, ToDate, FilterExpression)
        eTimeTrackLiteLibrary.Manage.WorkCodeManagement.GetLogsforWorkCodeAttCalculation(ObjSourceDataset, FilterExpression, objError, FromDate, ToDate, " asc")
        If ObjSourceDataset.Tables(0).Rows.Count > 0 Then
            Dim objWorkCodeArray As New ArrayList

            ' The distinct codes found in the logs, not a master list, decide which work codes
            ' each employee is checked for.
            eTimeTrackLiteLibrary.Manage.WorkCodeManagement.GetDistinctWorkCodeFromDevicelogs(objWorkCodeArray, FilterExpression, objError, FromDate, ToDate)


            Dim i As Integer
            For i = 0 To ObjSourceDataset.Tables(0).Rows.Count - 1
                ' A missing work-code name falls back to the code itself, so labels are never
                ' blank.
                If IsDBNull(ObjSourceDataset.Tables(0).Rows(i)("WorkCodeName")) Then
                    ObjSourceDataset.Tables(0).Rows(i)("WorkCodeName") = ObjSourceDataset.Tables(0).Rows(i)("WorkCode")
                End If
            Next

            ' Commits the WorkCodeName fills so the table holds no pending changes when the
            ' per-employee views copy it.
            ObjSourceDataset.AcceptChanges()

            While (count < objEmployeeList.Count)
                ' The page field picks summary or daily. Any other title falls to the daily
                ' calculation.
                If ReportName = "WorkCode Wise Summary Report" Then
                    Calculate_Summary_WorkCode_report(ObjSourceDataset, TargetDataset, CDate(FromDate), CDate(ToDate), CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), objWorkCodeArray)
                Else
                    Calculate_Daily_WorkCode_report(ObjSourceDataset, TargetDataset, CDate(FromDate), CDate(ToDate), CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), objWorkCodeArray)
                End If
                count = count + 1
            End While
            GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)
            Dim rs1 As New ReportDataSource
            rs1.Name = "AttendanceDetails_LogRecords"
            rs1.Value = TargetDataset.Tables("LogRecords")

            Dim rs2 As New ReportDataSource
            rs2.Name = "AttendanceDetails_ReportDetails"
            rs2.Value = TargetDataset.Tables("ReportDetails")

            ReportViewer1 = New ReportViewer


            ReportViewer1.LocalReport.EnableExternalImages = True
            ReportViewer1.LocalReport.DataSources.Clear()

            ReportViewer1.LocalReport.DataSources.Add(rs1)
            ReportViewer1.LocalReport.DataSources.Add(rs2)
            ' The path and the parameter are set only for the two work-code titles. For any other
            ' name the path stays unset.
            If ReportName = "WorkCode Wise Daily Report" Then
                Dim ParamList As New List(Of ReportParameter)
                Dim P1 As New ReportParameter("ShowLogo", ShowLogo)

                ParamList.Add(P1)

                ReportViewer1.LocalReport.ReportPath = "Reports/WorkCodeWiseDailyReport.rdlc"
                ReportViewer1.LocalReport.SetParameters(ParamList)
            ElseIf ReportName = "WorkCode Wise Summary Report" Then
                Dim ParamList As New List(Of ReportParameter)
                Dim P1 As New ReportParameter("ShowLogo", ShowLogo)

                ParamList.Add(P1)

                ReportViewer1.LocalReport.ReportPath = "Reports/WorkCodeWiseSummaryReport.rdlc"
                ReportViewer1.LocalReport.SetParameters(ParamList)
            End If
        End If
        ' This check is also reached when no logs were loaded. LogRecords is then empty, so the
        ' message shows instead of rendering a report with no path.
        If TargetDataset.Tables("LogRecords").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No AttendanceLog exists .")

        End If
    End Sub
#End Region

#Region "Calculate WorkCode_Daily Report"
    ''' <summary>
    ''' For each work code the employee used, and for each day in the range with logs, writes one
    ''' row with the first punch, the last punch and the span between them.
    ''' </summary>
    Public Sub Calculate_Daily_WorkCode_report(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal WorkCodeList As ArrayList)
        Dim dvEmployeeLogs As DataView
        Dim objDateFormat As New eTimeTrackLiteLibrary.Utilities.DateFormat
        dvEmployeeLogs = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, _
                                      "", DataViewRowState.CurrentRows)
        ' An employee with no logs in the range adds no rows.
        If dvEmployeeLogs.Count > 0 Then

            Dim WorkCodeCount As Integer = 0
            While WorkCodeList.Count > WorkCodeCount
                ' List values go into the filter unquoted, so work codes are compared as numbers.
                Dim dvcurrentwiseRecords As New DataView(dvEmployeeLogs.ToTable(), "WorkCode=" & WorkCodeList(WorkCodeCount), _
                                              "", DataViewRowState.CurrentRows)

                If dvcurrentwiseRecords.Count > 0 Then
                    Dim currentDate As Date
                    currentDate = CDate(Fromdate.ToString("yyyy-MM-dd"))

                    ' Rows are grouped by work code first and by day second, since the day loop
                    ' sits inside the work-code loop.
                    While currentDate <= CDate(ToDate.ToString("yyyy-MM-dd"))
                        Dim CurrentAttendenceDateRows As DataTable
                        CurrentAttendenceDateRows = dvcurrentwiseRecords.ToTable()
                        Dim DaydvFullAttendance As DataView
                        DaydvFullAttendance = New DataView(CurrentAttendenceDateRows, "logDate >=#" + currentDate.ToString("yyyy-MM-dd") + " 00:00:00# and logDate <= #" + currentDate.ToString("yyyy-MM-dd") + " 23:59:59#", _
                                                 "logDate asc", DataViewRowState.CurrentRows)

                        Dim i As Integer = 0

                        Dim Row As DataRow
                        ' Days with no logs for this work code add no row.
                        If DaydvFullAttendance.Count > 0 Then
                            Row = TargetDataset.Tables("LogRecords").NewRow

                            ' The first punch of the day fills the row and FirstPunch. Every later
                            ' punch overwrites LastPunch and Duration, so Duration ends as last
                            ' minus first. Punches 09:00, 12:00 and 17:30 give 510 minutes; a
                            ' single punch leaves LastPunch and Duration empty.
                            While DaydvFullAttendance.Count > i
                                If i = 0 Then
                                    Row("EmployeeCode") = DaydvFullAttendance(i)("EmployeeCode")
                                    Row("EmployeeName") = DaydvFullAttendance(i)("EmployeeName")
                                    Row("Department") = DaydvFullAttendance(i)("DepartmentSName")
                                    Row("Company") = DaydvFullAttendance(i)("CompanySName")
                                    Row("WorkCode") = DaydvFullAttendance(i)("WorkCode")
                                    Row("WorkCodeName") = DaydvFullAttendance(i)("WorkCodeName")
                                    Row("FirstPunch") = CDate(DaydvFullAttendance(i)("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
                                    Row("Date") = currentDate.ToString("dd-MMM-yyyy")
                                    Row("CompanyLogo") = ObjEmployee.CompanyLogo
                                Else
                                    Row("LastPunch") = CDate(DaydvFullAttendance(i)("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
                                    ' DateDiff in minutes counts minute boundaries crossed, and
                                    ' the seconds are in the stored text, so 09:00:59 to 09:01:00
                                    ' counts as 1 minute.
                                    Row("Duration") = objDateFormat.ConvertMinuteToProperFormat(Math.Abs(DateDiff(DateInterval.Minute, CDate(Row("LastPunch")), CDate(Row("FirstPunch")))))
                                End If
                                i = i + 1
                            End While
                            ' The row is added once per day after all its punches are read.
                            TargetDataset.Tables("LogRecords").Rows.Add(Row)
                        End If
                        currentDate = DateAdd(DateInterval.Day, 1, currentDate)
                    End While
                End If
                WorkCodeCount = WorkCodeCount + 1
            End While

        End If
    End Sub
#End Region

#Region "Calculate WorkCode_Summary Report"
    ''' <summary>
    ''' For each work code the employee used, writes one row whose Duration is the sum over all days
    ''' of each day's first-to-last span.
    ''' </summary>
    Public Sub Calculate_Summary_WorkCode_report(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByVal WorkCodeList As ArrayList)
        Dim dvEmployeeLogs As DataView
        Dim objDateFormat As New eTimeTrackLiteLibrary.Utilities.DateFormat
        dvEmployeeLogs = New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, _
                                      "", DataViewRowState.CurrentRows)
        If dvEmployeeLogs.Count > 0 Then

            Dim WorkCodeCount As Integer = 0
            While WorkCodeList.Count > WorkCodeCount
                Dim dvcurrentwiseRecords As New DataView(dvEmployeeLogs.ToTable(), "WorkCode=" & WorkCodeList(WorkCodeCount), _
                                              "", DataViewRowState.CurrentRows)

                If dvcurrentwiseRecords.Count > 0 Then
                    Dim currentDate As Date
                    currentDate = CDate(Fromdate.ToString("yyyy-MM-dd"))

                    ' One row is created per employee and work code before the day loop, and the
                    ' loop updates it.
                    Dim Row As DataRow = TargetDataset.Tables("LogRecords").NewRow

                    Row("EmployeeCode") = dvcurrentwiseRecords(0)("EmployeeCode")
                    Row("EmployeeName") = dvcurrentwiseRecords(0)("EmployeeName")
                    Row("Department") = dvcurrentwiseRecords(0)("DepartmentSName")
                    Row("Company") = dvcurrentwiseRecords(0)("CompanySName")
                    Row("WorkCode") = dvcurrentwiseRecords(0)("WorkCode")
                    Row("WorkCodeName") = dvcurrentwiseRecords(0)("WorkCodeName")
                    Row("CompanyLogo") = ObjEmployee.CompanyLogo

                    Dim Count As Integer = 0

                    ' The row's minutes are the sum of each day's first-to-last span. One day of
                    ' 09:00–17:00 plus one single-punch day gives 480 + 0 = 480. FirstPunch and
                    ' LastPunch on the row end up holding the last day that had punches.
                    While currentDate <= CDate(ToDate.ToString("yyyy-MM-dd"))
                        Dim CurrentAttendenceDateRows As DataTable
                        CurrentAttendenceDateRows = dvcurrentwiseRecords.ToTable()
                        Dim DaydvFullAttendance As DataView
                        DaydvFullAttendance = New DataView(CurrentAttendenceDateRows, "logDate >=#" + currentDate.ToString("yyyy-MM-dd") + " 00:00:00# and logDate <= #" + currentDate.ToString("yyyy-MM-dd") + " 23:59:59#", _
                                                 "logDate asc", DataViewRowState.CurrentRows)

                        Dim i As Integer = 0

                        ' Reset for each day, so a day with only one punch adds 0 and never
                        ' carries over the previous day's span.
                        Dim Duration As Integer = 0
                        If DaydvFullAttendance.Count > 0 Then


                            While DaydvFullAttendance.Count > i
                                If i = 0 Then
                                    Row("FirstPunch") = CDate(DaydvFullAttendance(i)("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
                                Else
                                    Row("LastPunch") = CDate(DaydvFullAttendance(i)("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
                                    ' Duration is overwritten at each later punch, so it ends as
                                    ' the span from the first to the last punch of the day.
                                    Duration = Math.Abs(DateDiff(DateInterval.Minute, CDate(Row("LastPunch")), CDate(Row("FirstPunch"))))
                                End If
                                i = i + 1
                            End While

                            ' Count totals the minutes across days before they are formatted once
                            ' at the end.
                            Count = Count + Duration

                        End If

                        currentDate = DateAdd(DateInterval.Day, 1, currentDate)

                    End While

                    ' The formatted total goes into Duration. FirstPunch and LastPunch keep only
                    ' what the last day with punches wrote.
                    Row("Duration") = objDateFormat.ConvertMinuteToProperFormat(Count)
                    TargetDataset.Tables("LogRecords").Rows.Add(Row)
                End If

                WorkCodeCount = WorkCodeCount + 1
            End While
        End If
    End Sub
#End Region

#Region "GeneratePDFReport"
    ''' <summary>
    ''' Renders ReportViewer1, which the calling Generate_ method has just configured, in the chosen
    ''' format, and writes the bytes as an attachment. Response.End then stops all further page
    ''' processing.
    ''' </summary>
    Private Sub GeneratePDFReport()

        lblStatus.Text = ""
        Dim streams As String() = Nothing
        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim extension As String = ""

        Dim ReportFormat As String = ""

        ' Item 0 is used when selected, otherwise item 1. Item values are passed to Render as the
        ' format name.
        If rbtn_FileFormat.Items.Item(0).Selected = True Then
            ReportFormat = rbtn_FileFormat.Items.Item(0).Value
        Else
            ReportFormat = rbtn_FileFormat.Items.Item(1).Value
        End If

        Dim warningMsgs As Warning()
        ' Render also returns the MIME type and file extension used in the response below.
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render(ReportFormat, Nothing, mimeType, encoding, _
           extension, streams, warningMsgs)


        lblStatus.Text = ""
        ' Buffering and clearing drop any page output produced so far, so the response holds only
        ' the report bytes.
        Response.Buffer = True
        Response.Clear()
        Response.ContentType = mimeType
        ' The file name is the title plus the renderer's extension, for example "Daily Log Report
        ' Matrix.pdf".
        Response.AddHeader("content-disposition", "attachment; filename=" + ReportProtoType.Title + "." + extension)
        Response.BinaryWrite(bytes)
        Response.Flush()
        ' Response.End stops the request, so the page itself is not rendered after the file is
        ' sent.
        Response.[End]()

    End Sub
#End Region

#Region "Get Filter Expression"
    ''' <summary>
    ''' Every clause added here ends in "and", and the expression always closes with
    ''' "EmployeeId&gt;0", so it is never empty. Callers can always append " and ...". An exact code
    ''' E1 with companies 3 and 5 gives " EmployeeCode='E1' and  CompanyId In(3,5) and
    ''' EmployeeId&gt;0".
    ''' </summary>
    Private Function GetFilterExpression(ByRef FilterExpression As String) As Boolean
        ' The employee, designation, location, type and category filters apply only when this box
        ' is checked.
        If chk_FilterEmployee.Checked Then
            ' Exact mode compares whole values. The other mode wraps the text in % for a substring
            ' Like match.
            If chk_Exact.Checked Then
                If txt_EmployeeCode.Text <> "" Then
                    ' Single quotes are doubled so a quote in the typed text stays inside the
                    ' string literal.
                    FilterExpression += " EmployeeCode='" + txt_EmployeeCode.Text.Replace("'", "''") + "' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression += " EmployeeName='" + txt_EmployeeName.Text.Replace("'", "''") + "' and "
                End If
            Else
                If txt_EmployeeCode.Text <> "" Then
                    ' Without Exact, the match is by substring. "Man" matches every code or name
                    ' containing it.
                    FilterExpression += " EmployeeCode Like '%" + txt_EmployeeCode.Text.Replace("'", "''") + "%' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression += " EmployeeName Like '%" + txt_EmployeeName.Text.Replace("'", "''") + "%' and "
                End If
            End If
            ' "All" is the first item added by LoadDesignation. Any other selection adds a Like
            ' clause.
            If drp_EmployeeDesignation.SelectedValue <> "All" Then
                ' Like with % on both sides also matches longer values: "Manager" matches
                ' "Assistant Manager" as well.
                FilterExpression += " Designation Like '%" + drp_EmployeeDesignation.Text.Replace("'", "''") + "%' and "
            End If
            ' DropDownList.Text returns the selected value, and for these plain string items that
            ' equals the shown text.
            If drp_EmployeeLocation.SelectedValue <> "All" Then
                FilterExpression += " Location Like '%" + drp_EmployeeLocation.Text.Replace("'", "''") + "%' and "
            End If
            ' Employment types get the same substring Like match as designation and location.
            If drp_EmployeeType.SelectedValue <> "All" Then
                FilterExpression += " EmployementType Like '%" + drp_EmployeeType.Text.Replace("'", "''") + "%' and "
            End If
            Dim CategoryId As Integer
            ' Id 0 is the "All" entry added by LoadCategory. Only a value that parses as an
            ' integer reaches the filter.
            If drp_EmployeeCategory.SelectedValue <> "0" AndAlso Integer.TryParse(drp_EmployeeCategory.SelectedValue, CategoryId) Then
                FilterExpression += " CategoryId=" + CategoryId.ToString() + " and "
            End If
        End If
        If chk_FilterDepartment.Checked Then
            If Lst_FilterDepartment.Rows <> 0 Then
                Dim SelectedDepartment As String = ""
                For Each element As ListItem In Lst_FilterDepartment.Items
                    Dim DepartmentId As Integer
                    ' Ids are parsed as integers before use, so only numbers go into the In(...)
                    ' list.
                    If element.Selected AndAlso Integer.TryParse(element.Value, DepartmentId) Then
                        SelectedDepartment += DepartmentId.ToString() + ","
                    End If
                Next
                ' With select-all chosen, no department clause is added and every department
                ' passes. Otherwise at least one selected item is required.
                If rdo_SelectAllDepartment.Checked = False Then
                    If SelectedDepartment <> "" Then
                        ' Drops the trailing comma: "3,5," becomes "3,5".
                        SelectedDepartment = SelectedDepartment.Substring(0, SelectedDepartment.Length - 1)
                        ' Selecting departments 3 and 5 adds " DepartmentId In(3,5) and ".
                        FilterExpression += " DepartmentId In(" + SelectedDepartment + ") and "
                    Else
                        DisplayMessageBox("Please select Atleast One Department.")
                        Return False
                    End If
                End If
            End If
        End If

        If chk_FilterCompany.Checked Then
            If Lst_FilterCompany.Rows <> 0 Then
                Dim SelectedCompany As String = ""
                Dim EmployeeCountCurrentlyInCompany As Integer = 0

                For Each element As ListItem In Lst_FilterCompany.Items
                    Dim CompanyId As Integer
                    If element.Selected AndAlso Integer.TryParse(element.Value, CompanyId) Then
                        SelectedCompany += CompanyId.ToString() + ","
                    End If
                Next

                ' In select-all mode no company clause is added, and the selection loop's result
                ' is unused.
                If rdo_SelectAllCompany.Checked = False Then
                    If SelectedCompany <> "" Then
                        SelectedCompany = SelectedCompany.Substring(0, SelectedCompany.Length - 1)

                        ' This clause has no trailing space, but the closing clause begins with
                        ' one, so the words stay separated.
                        FilterExpression += " CompanyId In(" + SelectedCompany + ") and"
                    Else
                        DisplayMessageBox("Please select Atleast One Company.")
                        Return False
                    End If
                End If
            Else
                DisplayMessageBox("Please select Atleast One Company.")
                Return False
            End If
        Else
            ' Without the company filter, the user's own CompanyIdList bounds the report. It must
            ' hold comma-separated ids for the In(...) list to parse.
            FilterExpression += " CompanyId In(" + CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList + ") and "
        End If

        If ReportName = "Leave Entries Report" Or ReportName = "OutDoor Entries Report" Then
            FilterExpression += " EmployeeId>0"
        Else
            FilterExpression += " EmployeeId>0"
        End If
        Return True
    End Function
#End Region

#Region "DateWiseFilterExpression"
    ''' <summary>
    ''' This appends a leading " and", so the incoming expression must be non-empty.
    ''' GetFilterExpression ensures that.
    ''' </summary>
    Private Sub DateWiseFilterExpression(ByVal FromDate As String, ByVal ToDate As String, ByRef Datefilterexpression As String)
        ' For 5 to 7 March this appends " and LogDate >= #2024-03-05 00:00:00# and LogDate <=
        ' #2024-03-07 23:59:59# ".
        Datefilterexpression += " and LogDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " 00:00:00# and "
        Datefilterexpression += "LogDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " 23:59:59# "
    End Sub
#End Region

#Region "Load DrPs"
    ''' <summary>
    ''' The library fills the year, month and day lists. Page_Load then selects today in them.
    ''' </summary>
    Private Sub LoadDateInToDateDrp()
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
    End Sub

    Private Sub LoadDateInFromDateDrp()
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub

#End Region

#Region "Load Department"
    ''' <summary>
    ''' Binds the department list box to records exposing Id and Name. An empty list leaves the box
    ''' unbound and shows no message.
    ''' </summary>
    Private Sub LoadDepartment()
        Dim Departmentlist As New ArrayList
        ' This uses the page-level objError, so an earlier loader's error would still be set if it
        ' were not reset. The earlier loaders do not reset it.
        eTimeTrackLiteLibrary.Manage.DepartmentManagement.GetDepartmentNamesList(Departmentlist, objError)
        If objError.Message <> "" Then
            Exit Sub
        ElseIf Departmentlist.Count <= 0 Then
        Else
            Lst_FilterDepartment.DataSource = Departmentlist

            Lst_FilterDepartment.DataValueField = "Id"
            Lst_FilterDepartment.DataTextField = "Name"
            Lst_FilterDepartment.DataBind()
        End If
    End Sub
#End Region

#Region "Load Company"
    ''' <summary>
    ''' The companies offered are limited by the user's AccessInvisible flag and CompanyIdList. The
    ''' item values become the CompanyId In(...) ids.
    ''' </summary>
    Private Sub LoadCompany()
        Dim CompanyList As New ArrayList
        Dim tmpCompanyObj As New eTimeTrackLiteLibrary.Data.Common.RecordList
        eTimeTrackLiteLibrary.Manage.CompanyManagement.GetCompanyNamesList(CompanyList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, objError)
        If objError.Message <> "" Then
            Exit Sub
        ElseIf CompanyList.Count <= 0 Then
        Else
            Lst_FilterCompany.DataSource = CompanyList
            Lst_FilterCompany.DataValueField = "Id"
            Lst_FilterCompany.DataTextField = "Name"
            Lst_FilterCompany.DataBind()
        End If
    End Sub
#End Region

#Region "Load Designation"
    ''' <summary>
    ''' Fills the designation drop-down with "All" followed by the designations found on employees.
    ''' Nothing is added on error or when the list is empty.
    ''' </summary>
    Private Sub LoadDesignation()
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Dim DesignationList As ArrayList = New ArrayList()
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetDesignationFromEmployee(DesignationList, objError)

        If objError.Message = "" AndAlso DesignationList.Count > 0 Then
            drp_EmployeeDesignation.DataSource = DesignationList

            ' "All" is added first and is read as "no filter" by GetFilterExpression.
            drp_EmployeeDesignation.Items.Add("All")
            ' Items are added one by one as plain strings, so each value equals its text.
            For Each Designation As String In DesignationList
                drp_EmployeeDesignation.Items.Add(Designation)
            Next
        End If
    End Sub
#End Region

#Region "LoadLocation"
    ''' <summary>
    ''' Fills the location drop-down with "All" followed by the locations found on employees, after
    ''' resetting the page-level error object.
    ''' </summary>
    Private Sub LoadLocation()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim LocationList As New ArrayList

        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetLocationFromEmployee(LocationList, objError)

        If objError.Message <> "" Then
            Exit Sub
        ElseIf LocationList.Count <= 0 Then
        Else
            drp_EmployeeLocation.DataSource = LocationList

            drp_EmployeeLocation.Items.Add("All")
            For Each Location As String In LocationList
                drp_EmployeeLocation.Items.Add(Location)
            Next
        End If
    End Sub
#End Region

#Region "Load Category"
    ''' <summary>
    ''' Binds the category drop-down to records with Id and Name, starting with the "All" entry that
    ''' has Id 0, which GetFilterExpression reads as no filter.
    ''' </summary>
    Private Sub LoadCategory()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim CategoryList As New ArrayList
        Dim RecordList As New eTimeTrackLiteLibrary.Data.Common.RecordList
        ' "All" with Id 0 is added before the fetch so it stays the first entry. Count is
        ' therefore at least 1 below.
        RecordList.Id = 0
        RecordList.Name = "All"
        CategoryList.Add(RecordList)
        ' The fetched categories are appended after the "All" record in the same list.
        eTimeTrackLiteLibrary.Manage.CategoryManagement.GetCategoryNamesList(CategoryList, objError)
        If objError.Message <> "" Then
            Exit Sub
        ElseIf CategoryList.Count <= 0 Then
        Else
            drp_EmployeeCategory.DataSource = CategoryList
            drp_EmployeeCategory.DataValueField = "Id"
            drp_EmployeeCategory.DataTextField = "Name"
            drp_EmployeeCategory.DataBind()
        End If
    End Sub
#End Region

#Region "LoadEmployeeType"
    ''' <summary>
    ''' Fills the employment-type drop-down with "All" followed by the types found on employees.
    ''' Nothing is added on error or empty.
    ''' </summary>
    Private Sub LoadEmployeeType()
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim EmployeeTypeList As New ArrayList

        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeementTypeFromEmployee(EmployeeTypeList, objError)

        If objError.Message = "" AndAlso EmployeeTypeList.Count > 0 Then
            drp_EmployeeType.DataSource = EmployeeTypeList

            drp_EmployeeType.Items.Add("All")
            For Each EmployeeType As String In EmployeeTypeList
                drp_EmployeeType.Items.Add(EmployeeType)
            Next
        End If
    End Sub
#End Region

#Region "DisplayMessageBox"
    ''' <summary>
    ''' Writes the message into lblStatus as HTML, so the bold prefix renders on the page.
    ''' </summary>
    Public Sub DisplayMessageBox(ByVal message As String)
        ' A non-empty message is shown with a bold "Error:" prefix. An empty one clears the label.
        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" + message
            Exit Sub
        End If
        ' Only an empty message reaches here, so the label is cleared.
        lblStatus.Text = message.ToString()
    End Sub
#End Region

#Region "Generate_Exception_Attendance_Report"
    ''' <summary>
    ''' Builds one AttendanceLog row per present day from stored attendance combined with the raw
    ''' device logs of each employee, and renders DailyExceptionReport.rdlc.
    ''' </summary>
    Public Sub Generate_Daily_Exception_Attendence(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList, ByVal ReportName As String)
        Dim count As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim TargetDataset As New AttendanceDetails
        Dim objEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' The dataset is filled by reference. Only a missing table is treated as failure.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)

        If ObjSourceDataset.Tables.Count = 0 Then
            DisplayMessageBox("No Record Exists.")
            Exit Sub
        End If

        While (count < objEmployeeList.Count)
            ' Each call also loads that employee's raw logs, so the number of log queries grows
            ' with the employee count.
            Calculate_Daily_Exception_Attendance(ObjSourceDataset, TargetDataset, FromDate, ToDate, CType(objEmployeeList(count), eTimeTrackLiteLibrary.Data.Master.Employee), False)
            count = count + 1
        End While
        ' The header name is fixed. The passed ReportName is used only by the click handler's
        ' dispatch.
        GetReportDetails(TargetDataset, FromDate, ToDate, "Daily Exception Report")

        Dim rs1 As New ReportDataSource
        rs1.Name = "AttendanceDetails_AttendanceLog"
        rs1.Value = TargetDataset.Tables("AttendanceLog")

        Dim rs2 As New ReportDataSource
        rs2.Name = "AttendanceDetails_ReportDetails"
        rs2.Value = TargetDataset.Tables("ReportDetails")

        ReportViewer1 = New ReportViewer


        ReportViewer1.LocalReport.EnableExternalImages = True

        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(rs1)
        ReportViewer1.LocalReport.DataSources.Add(rs2)

        ' No report parameters are set, so this layout must not require ShowLogo.
        ReportViewer1.LocalReport.ReportPath = "Reports/DailyExceptionReport.rdlc"
        If TargetDataset.Tables("AttendanceLog").Rows.Count > 0 Then
            GeneratePDFReport()
        Else
            DisplayMessageBox("No Record Exists.")
        End If
    End Sub
#End Region

#Region "DateWiseFilterExpression1"
    ''' <summary>
    ''' Unlike DateWiseFilterExpression, this also accepts an empty expression and then omits the
    ''' leading "and".
    ''' </summary>
    Private Sub DateWiseFilterExpression1(ByVal FromDate As String, ByVal ToDate As String, ByRef FilterExpression As String)
        ' For a non-empty expression "X" this gives "X and LogDate >= #2024-03-05 00:00:00# and
        ' LogDate <= #2024-03-07 23:59:59# ".
        If FilterExpression <> "" Then
            FilterExpression += " and LogDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " 00:00:00# and "
        Else
            ' With an empty expression the result starts directly with the LogDate bounds.
            FilterExpression += "  LogDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " 00:00:00# and "
        End If
        FilterExpression += "LogDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " 23:59:59# "
    End Sub
#End Region

#Region "Calculate Daily Exception Attendance"
    ''' <summary>
    ''' For each present day of one employee, writes one AttendanceLog row. Its punch columns are
    ''' chosen by the number of raw logs that day, and the shortfall against the shift length goes
    ''' into OutDuration.
    ''' </summary>
    Public Sub Calculate_Daily_Exception_Attendance(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As String, ByVal ToDate As String, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, Optional ByVal IsShortWorkedReport As Boolean = False)
        Dim count As Integer = 0
        Dim objDateFormat As New eTimeTrackLiteLibrary.Utilities.DateFormat
        Dim currentDate As Date = CDate(Fromdate)
        currentDate = CDate(currentDate.ToString("yyyy-MM-dd"))

        ' An employee with no stored attendance in the range skips the log query entirely.
        Dim dvEmployeeAttendance As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)

        If dvEmployeeAttendance.Count > 0 Then

            Dim FlagDetails As Boolean = True
            Dim LogDatasset As New DataSet
            Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

            Dim FilterExpression As String = ""
            ' The expression starts empty, so the first bound carries no leading "and" and the
            ' UserId clause is appended after it.
            DateWiseFilterExpression1(Fromdate, ToDate, FilterExpression)
            ' Raw device logs are matched to the employee by UserId equal to the DeviceCode.
            FilterExpression = FilterExpression & " and UserId='" & ObjEmployee.DeviceCode & "' "

            ' One log query per employee covers the whole range. Each day below filters it by
            ' LogDate.
            eTimeTrackLiteLibrary.Manage.ReportManagement.GetEmployeeLogDetailsByDatasset(LogDatasset, FilterExpression, objError, Fromdate, ToDate, " Asc")

            ' If no log table came back, Sort throws and FlagDetails turns False. The punch
            ' columns then stay unset.
            Try
                LogDatasset.Tables(0).DefaultView.Sort = "LogDate Asc"
            Catch ex As Exception
                FlagDetails = False
            End Try

            While currentDate <= CDate(CDate(ToDate).ToString("yyyy-MM-dd"))
                ' Only days with Present > 0 produce an exception row.
                Dim dvAttendance As New DataView(dvEmployeeAttendance.ToTable, "AttendanceDate=#" & currentDate.ToString("yyyy-MM-dd") & "# and Present >0 ", "", DataViewRowState.CurrentRows)
                Dim dvCurrentDayLogs As New DataView

                ' The per-day log view is built only when the log table exists. Otherwise it stays
                ' an empty view.
                If FlagDetails = True Then
                    dvCurrentDayLogs = New DataView(LogDatasset.Tables(0), "LogDate>=#" & currentDate.ToString("yyyy-MM-dd 00:00:00") & _
                                                    "# and LogDate<=#" & currentDate.ToString("yyyy-MM-dd 23:59:59") & "#", "LogDate Asc", DataViewRowState.CurrentRows)
                End If
                If dvAttendance.Count > 0 Then
                    Dim Row As DataRow = TargetDataset.Tables("AttendanceLog").NewRow

                    Row("EmployeeCode") = dvAttendance(0)("EmployeeCode")
                    Row("Grade") = ObjEmployee.Grade
                    Row("EmployeeName") = dvAttendance(0)("EmployeeName")
                    Row("Department") = dvAttendance(0)("DepartmentSName")
                    Row("Designation") = dvAttendance(0)("Designation")

                    Row("Company") = dvAttendance(0)("CompanySName")
                    Row("AttendanceDate") = CDate(dvAttendance(0)("AttendanceDate")).ToString("dd-MMM-yyyy")
                    Row("ShiftName") = dvAttendance(0)("ShiftSName")
                    Row("ShiftBeginTime") = dvAttendance(0)("BeginTime")
                    Row("ShiftEndTime") = dvAttendance(0)("EndTime")
                    Row("OutDuration") = ""

                    If FlagDetails = True Then

                        If dvCurrentDayLogs.Count > 0 Then

                            ' With one or two punches, the in and out times come from the
                            ' calculated attendance row rather than from the raw logs. All "XXXX"
                            ' markers are set, which also keeps the shift-based OutDuration below
                            ' from being written.
                            If dvCurrentDayLogs.Count >= 1 And dvCurrentDayLogs.Count <= 2 Then

                                If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("InTime") = ""
                                Else

                                    Row("InTime") = CDate(dvAttendance(0)("InTime")).ToString("HH:mm")
                                End If
                                If CDate(dvAttendance(0)("OutTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("OutTime") = ""
                                Else
                                    Row("OutTime") = CDate(dvAttendance(0)("OutTime")).ToString("HH:mm")
                                End If
                                Row("InDevice") = ""
                                Row("OutDevice") = ""
                                Row("IsMissedOutPunch") = "XXXX"
                                Row("IsMissedOutPunch") = "XXXX"
                                Row("OutDuration") = "XXXX"
                            ElseIf dvCurrentDayLogs.Count = 3 Then
                                ''If the no of the punch is three
                                Dim dvOutDevice As DataView
                                dvOutDevice = New DataView(dvCurrentDayLogs.ToTable(), "LogDate>#" & CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm:ss") & "#", "LogDate Asc", DataViewRowState.CurrentRows)
                                If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("InTime") = ""
                                Else

                                    Row("InTime") = CDate(dvAttendance(0)("InTime")).ToString("HH:mm")
                                End If

                                If CDate(dvOutDevice(0)("LogDate")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("OutTime") = ""
                                Else
                                    Row("OutTime") = CDate(dvOutDevice(0)("LogDate")).ToString("HH:mm")
                                End If

                                If CDate(dvOutDevice(dvOutDevice.Count - 1)("LogDate")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("InDevice") = ""
                                Else
                                    Row("InDevice") = CDate(dvOutDevice(dvOutDevice.Count - 1)("LogDate")).ToString("HH:mm")
                                End If
                                Row("OutDevice") = ""
                                Row("IsMissedOutPunch") = "XXXX"

                            ElseIf dvCurrentDayLogs.Count >= 4 Then
                                Row("IsMissedOutPunch") = ""
                                Dim dvOutDevice As DataView
                                ''If the no of Punch is more than 3

                                dvOutDevice = New DataView(dvCurrentDayLogs.ToTable(), "LogDate>#" & CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm:ss") & "#", "LogDate Asc", DataViewRowState.CurrentRows)

                                If CDate(dvAttendance(0)("InTime")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("InTime") = ""
                                Else
                                    Row("InTime") = CDate(dvAttendance(0)("InTime")).ToString("HH:mm")
                                End If

                                If CDate(dvOutDevice(0)("LogDate")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("OutTime") = ""
                                Else
                                    Row("OutTime") = CDate(dvOutDevice(0)("LogDate")).ToString("HH:mm")
                                End If

                                If CDate(dvOutDevice(dvOutDevice.Count - 2)("LogDate")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("InDevice") = ""
                                Else
                                    Row("InDevice") = CDate(dvOutDevice(dvOutDevice.Count - 2)("LogDate")).ToString("HH:mm")
                                End If

                                If CDate(dvOutDevice(dvOutDevice.Count - 1)("LogDate")).ToString("yyyy-MM-dd HH:mm") = "1900-01-01 00:00" Then
                                    Row("OutDevice") = ""
                                Else
                                    Row("OutDevice") = CDate(dvOutDevice(dvOutDevice.Count - 1)("LogDate")).ToString("HH:mm")
                                End If

                            End If
                        Else
                            ' A present day with no raw logs gets blank punch columns and the
                            ' "XXXX" marker on IsMissedOutPunch.
                            Row("InTime") = ""
                            Row("OutTime") = ""
                            Row("InDevice") = ""
                            Row("OutDevice") = ""
                            Row("IsMissedOutPunch") = "XXXX"
                        End If

                    End If
                    ' These columns come from stored attendance whatever the punch count, so they
                    ' appear even when raw logs are missing.
                    Row("Duration") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Duration")))

                    ' Duration1 keeps raw minutes, for example 400 worked plus 20 overtime gives
                    ' 420.
                    Row("Duration1") = CInt(dvAttendance(0)("Duration")) + CInt(dvAttendance(0)("Overtime"))

                    Row("StatusCode") = dvAttendance(0)("StatusCode").ToString.Trim

                    Row("PunchRecords") = dvAttendance(0)("PunchRecords")
                    Row("Overtime") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Overtime")))
                    Row("Present") = dvAttendance(0)("Present")
                    Row("Absent") = dvAttendance(0)("Absent")
                    Row("Holiday") = dvAttendance(0)("Holiday")
                    Row("WeeklyOff") = dvAttendance(0)("WeeklyOff")
                    Row("LeaveDuration") = dvAttendance(0)("LeaveDuration")
                    ' If the column holds a Boolean, True converts to -1 and Abs gives 1, so
                    ' IsonOD holds 0 or 1.
                    Row("IsonOD") = Math.Abs(CInt(dvAttendance(0)("IsonSpecialOff")))
                    Row("PunchRecords") = dvAttendance(0)("PunchRecords")
                    Row("Total") = objDateFormat.ConvertMinuteToProperFormat(CInt(dvAttendance(0)("Overtime")) + CInt(dvAttendance(0)("Duration")))

                    ' The shift length runs from ShiftBeginTime to ShiftEndTime, pushed one day
                    ' forward when the end is earlier than the begin. For a 22:00–06:00 shift with
                    ' Break1Duration 30 and Break2Duration 0, that gives 480 − 30 = 450 minutes.
                    ' With Duration 400, OutDuration becomes 50 minutes unless the punch branch
                    ' already marked it "XXXX".
                    Dim ActualOutTime As Date = CDate(Now().ToString("yyyy-MM-dd") + " " & Row("ShiftBeginTime"))
                    Dim ActualInTime As Date = CDate(Now().ToString("yyyy-MM-dd") + " " & Row("ShiftEndTime"))
                    If ActualOutTime > ActualInTime Then
                        ActualInTime = DateAdd(DateInterval.Day, 1, ActualInTime)
                    End If
                    Dim OutDurationOut As Integer = Math.Abs(DateDiff(DateInterval.Minute, ActualOutTime, ActualInTime, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - CInt(dvAttendance(0)("Break1Duration")) - CInt(dvAttendance(0)("Break2Duration"))

                    ' Only a positive shortfall is written. If Duration reaches the shift length,
                    ' OutDuration keeps the value set earlier.
                    If OutDurationOut > CInt(dvAttendance(0)("Duration")) Then

                        If Row("OutDuration") <> "XXXX" Then
                            Row("OutDuration") = objDateFormat.ConvertMinuteToProperFormat(OutDurationOut - CInt(dvAttendance(0)("Duration")))
                        End If

                    End If

                    ' The row is added only for days that passed the Present filter.
                    TargetDataset.Tables("AttendanceLog").Rows.Add(Row)
                End If
                ' The loop moves one calendar day at a time up to the truncated To date.
                currentDate = DateAdd(DateInterval.Day, 1, currentDate)
            End While
        End If
    End Sub
#End Region

End Class
