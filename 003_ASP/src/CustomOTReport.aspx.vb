' Builds an overtime summary report for a chosen date range and employee filter, and sends it to
' the browser as a file download. On the first request Page_Load checks the session token, license
' limits and permission, fills the filter controls, loads the saved overtime settings and sets the
' dates to a payroll period. The generate click then saves the settings, checks the range, builds
' a filter expression, gets the employees and runs the attendance calculation.
' Generate_Monthly_Status_Report loads the attendance rows, totals them per employee into the
' AttendanceDetails tables and binds those tables to a local report. GeneratePDFReport renders
' that report and writes it to the response.
Imports eTimeTrackLiteLibrary

Public Class Reports_CustomOTReport
    Inherits System.Web.UI.Page

    Protected WithEvents Header1 As header
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents txt_NormalOTValue As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_HolidayOTValue As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_WeeklyOffOTValue As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_WorkDurationCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_NormalOTCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_HolidayCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_WeeklyOffCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents drp_GroupOrder As System.Web.UI.WebControls.DropDownList
    Protected WithEvents tdSelectMonth As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Drp_FromDateDD As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateMM As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateYYYY As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_SelectMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Td1 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdSelectYear As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Drp_ToDateDD As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateMM As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateYYYY As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_SelectYrear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Td2 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Td3 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Td4 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Tr1 As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents chk_FilterEmployee As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents chk_Exact As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeName As System.Web.UI.WebControls.TextBox
    Protected WithEvents drp_EmployeeCategory As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeDesignation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeLocation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_FilterCompany As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Lst_FilterCompany As System.Web.UI.WebControls.ListBox
    Protected WithEvents rdo_SelectAllCompany As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllCompany As System.Web.UI.WebControls.RadioButton
    Protected WithEvents chk_FilterDepartment As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Lst_FilterDepartment As System.Web.UI.WebControls.ListBox
    Protected WithEvents rdo_SelectAllDepartment As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllDepartment As System.Web.UI.WebControls.RadioButton
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents rbtn_FileFormat As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chk_RecalculateAttendance As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_ShowCompanyLogo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btn_GenerateReport As System.Web.UI.WebControls.Button
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its Title is the report name shown on the page, the text the generate click compares against
    ''' to take the date-range path, and the download file name.
    ''' </summary>
    Protected WithEvents ReportProtoType As DrameTec.Window.Window
    Protected WithEvents Lnk_SelectAllDepartment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllDepartment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_SelectAllCompany As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllCompany As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Generate_Monthly_Status_Report replaces this field with a new viewer that is never added to
    ''' the page; it is used only to render the report into bytes.
    ''' </summary>
    Protected WithEvents ReportViewer1 As Microsoft.Reporting.WebForms.ReportViewer
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared by the load methods and the settings update; some callers put a new instance here
    ''' before their call and others reuse the one already here.
    ''' </summary>
    Private objError As New Data.Common.ErrorObj
    ''' <summary>
    ''' Fields are not kept across postbacks, so this is empty during a click until
    ''' Generate_Monthly_Status_Report sets it; GetReportDetails, getAttendanceDates and
    ''' GeneratePDFReport read it afterwards.
    ''' </summary>
    Private ReportType As String
    ''' <summary>
    ''' Set by calculateAttendance when deleting or calculating attendance reports an error; the
    ''' click handler checks it and stops before building the report.
    ''' </summary>
    Private attendanceCalculationFailed As Boolean = False
    ''' <summary>
    ''' Filled by LoadReportData through its ByRef argument and then read per employee by
    ''' CalculateCustomOTDetails.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet
    Dim dtDistinctResult As New DataTable
    ''' <summary>
    ''' Shared, so one dictionary serves every request for the life of the application domain.
    ''' Dictionary.Add throws on a key that is already present, so LoadDictionaryValuesForReport can
    ''' fill it only once.
    ''' </summary>
    Private Shared dictWeekList As New System.Collections.Generic.Dictionary(Of String, String)

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The AuthToken in the session must equal the AuthToken cookie. A missing value or a
        ' mismatch sends the user to the logout page, and Response.Redirect ends the response
        ' there.
        If (Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing) Then
            If (Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value)) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' With no logged-in user, the script moves the parent window rather than this page alone,
        ' then the method returns before any control is filled.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
            Exit Sub
        End If
        ' Controls are filled only on the first request; on postback they keep their view-state
        ' values. The calendar drop-downs must have their items before their selected values are
        ' set below.
        If Not IsPostBack Then
            CheckLicenseKeyLimit()
            CheckPermission()
            LoadCutomOTSettings()
            'load attendance log from date in FromDateDrp
            LoadDateInFromDateDrp()
            'load attendance log To date in ToDateDrp
            LoadDateInToDateDrp()
            LoadCompany()
            LoadDepartment()
            LoadCategory()
            LoadEmployeeType()
            LoadDesignation()
            LoadLocation()
            'load month year for Report
            LoadMonthYearForReport()
            ' Today's date is selected first, and SetDateForMonthlyAttendanceReport then
            ' overwrites both ranges with the payroll period.
            Drp_FromDateDD.SelectedValue = Now.Date.Day
            Drp_FromDateMM.SelectedValue = Now.Date.Month
            Drp_FromDateYYYY.SelectedValue = Now.Date.Year
            Drp_ToDateDD.SelectedValue = Now.Date.Day
            Drp_ToDateMM.SelectedValue = Now.Date.Month
            Drp_ToDateYYYY.SelectedValue = Now.Date.Year
            ' btn_GenerateReport_Click compares the title with this exact text, so the two must
            ' change together.
            ReportProtoType.Title = "Custom OT Report"
            ReportType = "Custom OT Report"
            'Day wise Reports
            'Code to Set From Date As payroll start date and  Todate as the End date of current Month in monthly attendence Report
            SetDateForMonthlyAttendanceReport()
            ' Any ReportName in the query string shows the day, month and year drop-downs, hides
            ' the single month and year lists, and relabels the two header cells.
            If (Request.QueryString("ReportName") IsNot Nothing) Then
                ' Wise Reports
                Drp_FromDateDD.Visible = True
                Drp_FromDateMM.Visible = True
                Drp_FromDateYYYY.Visible = True
                Drp_ToDateDD.Visible = True
                Drp_ToDateMM.Visible = True
                Drp_ToDateYYYY.Visible = True
                drp_SelectYrear.Visible = False
                drp_SelectMonth.Visible = False
                tdSelectMonth.InnerText = "From Date"
                tdSelectYear.InnerText = "To Date"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Puts the saved multipliers and transaction codes into the text boxes, reading only the first
    ''' row of the first table returned.
    ''' </summary>
    Private Sub LoadCutomOTSettings()
        Dim objDs As New DataSet
        objError = New Data.Common.ErrorObj
        Manage.ReportManagement.GetCustomOTSettings(objError, objDs)

        'Load default value
        txt_NormalOTValue.Text = "1"
        txt_HolidayOTValue.Text = "1"

        'load values from db
        If objDs.Tables(0).Rows.Count > 0 Then
            ' A failing read, such as a missing column, is ignored. Boxes already assigned keep
            ' their database values, and the rest keep their earlier text.
            Try
                txt_NormalOTValue.Text = objDs.Tables(0).Rows(0)("NormalOTMultiplyBy").ToString()
                txt_HolidayOTValue.Text = objDs.Tables(0).Rows(0)("HolidayOTMultiplyBy").ToString()
                txt_WeeklyOffOTValue.Text = objDs.Tables(0).Rows(0)("WeekOffOTMultiplyBy").ToString()
                txt_WorkDurationCode.Text = objDs.Tables(0).Rows(0)("WorkDurationTransactionCode").ToString()
                txt_NormalOTCode.Text = objDs.Tables(0).Rows(0)("NormalOTTransactionCode").ToString()
                txt_HolidayCode.Text = objDs.Tables(0).Rows(0)("HolidayOTTransactionCode").ToString()
                txt_WeeklyOffCode.Text = objDs.Tables(0).Rows(0)("WeeklyOffOTTransactionCode").ToString()
            Catch ex As Exception
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Redirects to the license violation page when usage goes beyond what the license state in the
    ''' session MasterSettings allows. That session value must be set, because every branch reads
    ''' it.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()
        Dim EmployeeCount As Integer = 0
        Dim DeviceCount As Integer = 0
        Dim objErrorObj As New Data.Common.ErrorObj
        ' Both counts start at 0 and are filled through ByRef arguments; the error object is not
        ' inspected here.
        Manage.EmployeeManagement.getEmployeeAndDeviceCount(EmployeeCount, DeviceCount, objErrorObj)
        ' With a license that is neither valid nor trial, the limit is 5 devices and 200
        ' employees, and an expiry date before today also redirects. Fixed-width yyyy-MM-dd
        ' strings sort in date order, so the string comparison works as a date comparison.
        If ((Not DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsValidLicense) And (Not DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsTrialLicense)) Then
            Dim dtExpiryDate As DateTime = DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).ExpiryDate
            If (dtExpiryDate.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd")) Or (DeviceCount > 5) Or (EmployeeCount > 200) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf ((Not DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsValidLicense) And DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsTrialLicense) Then
            ' A trial license has the same device and employee caps but no expiry test.
            If (DeviceCount > 5) Or (EmployeeCount > 200) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            ' A valid license uses the licensed counts. The device test applies only while the
            ' count is below 990, so 990 or more devices never triggers it; the employee test has
            ' no such bound.
            If ((DeviceCount < 990 AndAlso DeviceCount > DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).LDevices) Or (EmployeeCount > DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).LEmployees)) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        End If
    End Sub
    Public Sub CheckPermission()
        ' Only users whose permission list holds GenerateReports may use this page; everyone else
        ' goes to the permissions page.
        If Not (DirectCast(Session("LoginUser"), Data.Admin.User).PermissionNameList.Contains("GenerateReports")) Then
            Response.Redirect("~/UserPermissions.aspx")
        End If
    End Sub
    Protected Sub btn_GenerateReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_GenerateReport.Click

        ' Each multiplier stays at 1 when its text cannot be converted. For example, an empty box
        ' gives 1, while "1.5" gives 1.5 when parsed in the current culture.
        Dim dblNormalOT As Double = 1
        Dim dblWeeklyOffOT As Double = 1
        Dim dblHolidayOT As Double = 1
        Try
            dblNormalOT = CType(txt_NormalOTValue.Text, Double)
        Catch ex As Exception

        End Try
        Try
            dblHolidayOT = CType(txt_HolidayOTValue.Text, Double)
        Catch ex As Exception

        End Try
        Try
            dblWeeklyOffOT = CType(txt_WeeklyOffOTValue.Text, Double)
        Catch ex As Exception
        End Try

        'Update custom OT Settings
        Manage.ReportManagement.UpdateCustomOTSettings(txt_WorkDurationCode.Text.Trim(), txt_NormalOTCode.Text.Trim(), txt_HolidayCode.Text.Trim(), txt_WeeklyOffCode.Text.Trim(), CStr(dblNormalOT), CStr(dblHolidayOT), CStr(dblWeeklyOffOT), objError)
        If objError.Message <> "" Then Me.DisplayMessageBox(objError.Message) : Exit Sub

        Dim FromDate As String = ""
        Dim ToDate As String = ""
        Dim objFromDate As String = ""
        Dim objToDate As String = ""
        Dim objEmployeeList As New ArrayList
        Dim FilterExpression As String = ""
        'Generat Day Wise Reports
        If (ReportProtoType.Title = "Custom OT Report") Then
            ' The drop-down values are joined as year-month-day, with no zero padding guaranteed.
            objFromDate = Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value
            objToDate = Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value
            'validate date
            If Not Utilities.CommonFunctions.ValidateTime(objFromDate) Then Me.DisplayMessageBox("Invalid From Date.") : Exit Sub
            If Not Utilities.CommonFunctions.ValidateTime(objToDate) Then Me.DisplayMessageBox("Invalid To Date.") : Exit Sub
            'Generation error if FromDate is > Todate
            If DateTime.Compare(objFromDate, objToDate) > 0 Then Me.DisplayMessageBox("To Date  must be Greater than From Date.") : Exit Sub
            'set datediff=31
            If DateDiff(DateInterval.Day, CType(objFromDate, DateTime), CType(objToDate, DateTime)) > 30 Then Me.DisplayMessageBox("This Report Can be generated only for a max of 31 days.") : Exit Sub
            ' FromDate covers the start of its day and ToDate the end of its day.
            FromDate = CType((Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value), DateTime).ToString("yyyy-MM-dd") + " 00:00:00"
            ToDate = CType((Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value), DateTime).ToString("yyyy-MM-dd") + " 23:59:59"

            ' Any end after today's midnight, including today at 23:59:59, is replaced by today at
            ' midnight. Because the DateTime is stored into a String, it becomes text in the
            ' current culture's format.
            If CType(ToDate, DateTime) > CType(Now.ToString("yyyy-MM-dd"), DateTime) Then
                ToDate = CType(Now.ToString("yyyy-MM-dd"), DateTime)
            End If
            ' The # delimiters are the date-literal form used in DataView filter expressions.
            ' Later code still converts these strings back with CType.
            FromDate = "#" + FromDate + "#"
            ToDate = "#" + ToDate + "#"
        End If

        'set filter expression for employees list
        objError = New Data.Common.ErrorObj
        ' Returns False after showing its own message when a selection is invalid, so no further
        ' message is needed here.
        If Not GetFilterExpressionForEmployeeArrayList(FilterExpression) Then Exit Sub

        'Populate Employees List
        Call Manage.EmployeeManagement.GetEmployeeDetailsInArraylist(DirectCast(Session("LoginUser"), Data.Admin.User).CompanyIdList, DirectCast(Session("LoginUser"), Data.Admin.User).AccessInvisible, FilterExpression, objEmployeeList, objError, Nothing)
        If objError.Message <> "" Then
            Me.DisplayMessageBox(objError.Message)
            Exit Sub
        Else
            If objEmployeeList.Count <= 0 Then Me.DisplayMessageBox("No Record Found") : Exit Sub
        End If

        'Calculate Attendance of selected  Date
        calculateAttendance(CType(FromDate, DateTime), CType(ToDate, DateTime), FilterExpression)
        If attendanceCalculationFailed Then Exit Sub
        Generate_Monthly_Status_Report(FilterExpression, FromDate, ToDate, objEmployeeList)
    End Sub

    ''' <summary>
    ''' Fills the AttendanceDetails tables for the report, binds them to a new viewer with the
    ''' overtime parameters, and renders the file when at least one employee has totals.
    ''' </summary>
    Private Sub Generate_Monthly_Status_Report(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)
        ReportType = "Custom OT Report"
        Dim ShowLogo As String = "N"
        If chk_ShowCompanyLogo.Checked Then ShowLogo = "Y"
        Dim objEmployee As New Data.Master.Employee
        Dim AttendanceLogList As New ArrayList
        Dim TargetDataset As New AttendanceDetails
        Dim i As Integer = 0
        Dim objError As New Data.Common.ErrorObj
        Dim strReportName As String = ReportProtoType.Title
        ' The day difference between the two bounds; CalculateCustomOTDetails loops from 0 to this
        ' value inclusive, which covers every day of the range. Clamping ToDate to midnight does
        ' not change the count.
        Dim intTotalDate As Integer = DateDiff(DateInterval.Day, CType(FromDate, DateTime), CType(ToDate, DateTime))
        If (objEmployeeList.Count < 1) Then Me.DisplayMessageBox(" No Employee Exists.") : Exit Sub
        ' The Exit Sub inside LoadReportData on an error only leaves that method, so control comes
        ' back here either way and Tables(0) is read next.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        If (ObjSourceDataset.Tables(0).Rows.Count > 0) Then
            ' Each employee adds at most one row to the EmployeeAttendance table, and only when
            ' some total is above zero.
            While (i < objEmployeeList.Count)
                If (ReportType = "Custom OT Report") Then
                    CalculateCustomOTDetails(CType(objEmployeeList(i), Data.Master.Employee), intTotalDate, CType(FromDate, DateTime), ObjSourceDataset, TargetDataset, ReportType)
                End If
                i = i + 1
            End While
            getAttendanceDates(CType(FromDate, DateTime), CType(ToDate, DateTime), TargetDataset)
            GetReportDetails(TargetDataset, FromDate, ToDate, ReportProtoType.Title)
            Dim ReportDatasource As New Microsoft.Reporting.WebForms.ReportDataSource
            ' Each data source name must match a dataset name defined in
            ' MonthlyCustomOTReport.rdlc, or the local report cannot find its data.
            ReportDatasource.Name = "AttendanceDetails_AttendanceLog"
            ReportDatasource.Value = TargetDataset.Tables("AttendanceLog")
            Dim ReportDatasource1 As New Microsoft.Reporting.WebForms.ReportDataSource
            ReportDatasource1.Name = "AttendanceDetails_ReportDetails"
            ReportDatasource1.Value = TargetDataset.Tables("ReportDetails")
            Dim ReportDatasource2 As New Microsoft.Reporting.WebForms.ReportDataSource
            ReportDatasource2.Name = "AttendanceDetails_EmployeeAttendance"
            ReportDatasource2.Value = TargetDataset.Tables("EmployeeAttendance")
            Dim ReportDatasource3 As New Microsoft.Reporting.WebForms.ReportDataSource
            ReportDatasource3.Name = "AttendanceDetails_Dates"
            ReportDatasource3.Value = TargetDataset.Tables("Dates")
            ReportViewer1 = New Microsoft.Reporting.WebForms.ReportViewer
            ReportViewer1.LocalReport.EnableExternalImages = True
            ' Clearing first guarantees exactly these four sources.
            ReportViewer1.LocalReport.DataSources.Clear()
            ReportViewer1.LocalReport.DataSources.Add(ReportDatasource)
            ReportViewer1.LocalReport.DataSources.Add(ReportDatasource1)
            ReportViewer1.LocalReport.DataSources.Add(ReportDatasource2)
            ReportViewer1.LocalReport.DataSources.Add(ReportDatasource3)
            If (ReportType = "Custom OT Report") Then
                ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyCustomOTReport.rdlc" 'Actual Path
                Dim GroupOrderID As String = drp_GroupOrder.SelectedValue
                ' Parameter names must match those declared in the report definition. The OT
                ' values pass the raw text box text, while the totals were computed from the
                ' parsed numbers, so a value that failed to parse reaches the report unchanged.
                Dim ReportParameterList As New List(Of Microsoft.Reporting.WebForms.ReportParameter)
                Dim ParameterReportName As New Microsoft.Reporting.WebForms.ReportParameter("RpGroupType", GroupOrderID)
                ReportParameterList.Add(ParameterReportName)
                Dim ShowLogoParamter As New Microsoft.Reporting.WebForms.ReportParameter("ShowLogo", ShowLogo)
                ReportParameterList.Add(ShowLogoParamter)
                Dim NormalOTValue As New Microsoft.Reporting.WebForms.ReportParameter("NormalOTValue", txt_NormalOTValue.Text)
                ReportParameterList.Add(NormalOTValue)
                Dim HolidayOTValue As New Microsoft.Reporting.WebForms.ReportParameter("HolidayOTValue", txt_HolidayOTValue.Text)
                ReportParameterList.Add(HolidayOTValue)
                Dim WeeklyOffOTValue As New Microsoft.Reporting.WebForms.ReportParameter("WeeklyOffOTValue", txt_WeeklyOffOTValue.Text)
                ReportParameterList.Add(WeeklyOffOTValue)
                Dim WorkDurationCode As New Microsoft.Reporting.WebForms.ReportParameter("WorkDurationCode", txt_WorkDurationCode.Text.Trim())
                ReportParameterList.Add(WorkDurationCode)
                Dim NormalOTCode As New Microsoft.Reporting.WebForms.ReportParameter("NormalOTCode", txt_NormalOTCode.Text.Trim())
                ReportParameterList.Add(NormalOTCode)
                Dim HolidayOTCode As New Microsoft.Reporting.WebForms.ReportParameter("HolidayOTCode", txt_HolidayCode.Text.Trim())
                ReportParameterList.Add(HolidayOTCode)
                Dim WeeklyOffOTCode As New Microsoft.Reporting.WebForms.ReportParameter("WeeklyOffOTCode", txt_WeeklyOffCode.Text.Trim())
                ReportParameterList.Add(WeeklyOffOTCode)
                ReportViewer1.LocalReport.SetParameters(ReportParameterList)
            End If
            ' No file is sent unless at least one employee row was added; otherwise only the
            ' status message is shown.
            If TargetDataset.Tables("EmployeeAttendance").Rows.Count > 0 Then
                GeneratePDFReport()
            Else
                Me.DisplayMessageBox("No Record Exists.")
            End If

        Else
            Me.DisplayMessageBox("No AttendanceLog exists .")
        End If

    End Sub

    ''' <summary>
    ''' Adds up one employee's attendance rows day by day into work duration and three overtime
    ''' buckets, scales each bucket by its multiplier, and adds the formatted results as a row of
    ''' the EmployeeAttendance table.
    ''' </summary>
    Private Sub CalculateCustomOTDetails(ByVal objEmployee As Data.Master.Employee, ByVal Days As Integer, ByVal Fromdate As DateTime, ByVal dsSource As DataSet, ByRef dsTarget As DataSet, ByVal ReportType As String)
        ' The multipliers are parsed again for each employee in the same way as in the click
        ' handler, with 1 as the fallback.
        Dim dblNormalOT As Double = 1
        Dim dblWeeklyOffOT As Double = 1
        Dim dblHolidayOT As Double = 1
        Try
            dblNormalOT = CType(txt_NormalOTValue.Text, Double)
        Catch ex As Exception

        End Try
        Try
            dblHolidayOT = CType(txt_HolidayOTValue.Text, Double)
        Catch ex As Exception

        End Try
        Try
            dblWeeklyOffOT = CType(txt_WeeklyOffOTValue.Text, Double)
        Catch ex As Exception
        End Try

        ' The row is built now but added to the table only at the end, when the employee has a
        ' nonzero total.
        Dim trNewRowEmp As DataRow = dsTarget.Tables("EmployeeAttendance").NewRow
        trNewRowEmp("EmployeeId") = objEmployee.EmployeeId
        trNewRowEmp("EmployeeCode") = objEmployee.EmployeeCode
        trNewRowEmp("EmployeeName") = objEmployee.EmployeeName
        trNewRowEmp("Department") = objEmployee.DepartmentSName
        trNewRowEmp("Company") = objEmployee.CompanySName
        trNewRowEmp("CompanyLogo") = objEmployee.CompanyLogo
        Dim i As Integer = 0

        'Load days from from date to todate and calculate attendance
        Dim dteFromDate As DateTime = Fromdate
        Dim dblTotalNormalOT As Double = 0
        Dim dblTotalWeeklyOffOT As Double = 0
        Dim dblTotalHolidayOT As Double = 0
        Dim dblTotalWorkDuration As Double = 0
        Dim dblTotalPresentDays As Double = 0
        Dim toStringObj As New Utilities.DateFormat
        ' Rows for this employee only; each day then filters a copy of these rows made by ToTable.
        Dim dvResult As New DataView(dsSource.Tables(0), "EmployeeId=" & objEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        While (i <= Days)
            ' The filter matches AttendanceDate to the day alone, so it depends on the stored
            ' value having no time part.
            Dim dvMain As New DataView(dvResult.ToTable(), "AttendanceDate=#" & dteFromDate.ToString("yyyy-MM-dd") & "#", "", DataViewRowState.CurrentRows)
            ' A day with no row, or with more than one row, adds nothing to any total.
            If (dvMain.Count = 1) Then
                'work Duration
                Dim presentDays As Integer = dvMain(0).Item("Duration")
                If presentDays <> 0 Then
                    dblTotalWorkDuration = dblTotalWorkDuration + CType(presentDays, Double)
                End If

                'OT Code
                Dim intOTCount As Integer = CType(dvMain(0).Item("OverTime"), Integer)

                If intOTCount <> 0 Then
                    'Weekly OT
                    If (CType(dvMain(0).Item("Present"), Double) > 0 And CType(dvMain(0).Item("WeeklyOff"), Integer) > 0) Then
                        dblTotalWeeklyOffOT = dblTotalWeeklyOffOT + intOTCount
                        'Holiday OT
                    ElseIf (CType(dvMain(0).Item("Present"), Double) > 0 And CType(dvMain(0).Item("Holiday"), Integer) > 0) Then
                        dblTotalHolidayOT = dblTotalHolidayOT + intOTCount
                    Else
                        dblTotalNormalOT = dblTotalNormalOT + intOTCount
                    End If
                End If

            End If
            dteFromDate = DateAdd(DateInterval.Day, 1, dteFromDate)
            i = i + 1
        End While
        ' An employee whose four totals are all zero gets no row, which is why the report can end
        ' up empty.
        If dblTotalWeeklyOffOT > 0 Or dblTotalHolidayOT > 0 Or dblTotalWorkDuration > 0 Or dblTotalNormalOT > 0 Then
            ' The work-duration total goes into the PresentDays column.
            Dim strWorkDurationProperFormat As String = toStringObj.ConvertMinuteToProperFormat(CType(dblTotalWorkDuration, Integer))
            trNewRowEmp("PresentDays") = strWorkDurationProperFormat

            ' Normal overtime goes into PayDays. CType to Integer rounds half to even, so 125
            ' minutes times 1.5 gives 187.5, which becomes 188 minutes before formatting.
            Dim strTotalPayDays As String = toStringObj.ConvertMinuteToProperFormat(CType(dblTotalNormalOT * dblNormalOT, Integer))
            trNewRowEmp("PayDays") = strTotalPayDays

            ' Weekly-off overtime goes into DaysOnWhichWeekEndWorked, scaled by its own
            ' multiplier.
            Dim strTotalWeekonEndOT As String = toStringObj.ConvertMinuteToProperFormat(CType(dblTotalWeeklyOffOT * dblWeeklyOffOT, Integer))
            trNewRowEmp("DaysOnWhichWeekEndWorked") = strTotalWeekonEndOT

            ' Holiday overtime goes into HolidayPresent, scaled by its own multiplier.
            Dim strTotalHolidayOT As String = toStringObj.ConvertMinuteToProperFormat(CType(dblTotalHolidayOT * dblHolidayOT, Integer))
            trNewRowEmp("HolidayPresent") = strTotalHolidayOT

            If dvResult.Count > 0 Then dsTarget.Tables("EmployeeAttendance").Rows.Add(trNewRowEmp)
        End If

    End Sub

    ''' <summary>
    ''' Recalculates attendance for each employee that matches the filter over the range. On the
    ''' first error it sets attendanceCalculationFailed and shows the message.
    ''' </summary>
    Private Sub calculateAttendance(ByVal FromDate As DateTime, ByVal Todate As DateTime, ByVal FilterExpression As String)
        Dim EmployeeIdList As New ArrayList
        ' The employee ids come from the same company list and filter as the report's employee
        ' list, in ascending order.
        Call Manage.EmployeeManagement.GetEmployeeIdList(EmployeeIdList, DirectCast(Session("LoginUser"), Data.Admin.User).CompanyIdList, FilterExpression, " asc")
        Dim i As Integer = 0
        Dim ds As DataSet = Nothing
        Dim objError As New Data.Common.ErrorObj
        'Delete Attendance log for selected filter
        If chk_RecalculateAttendance.Checked Then
            Manage.CalculateAttendenceManagement.DeleteAttendanceLogByFilter(DirectCast(Session("LoginUser"), Data.Admin.User).CompanyIdList, FilterExpression, FromDate, Todate, objError)
            If (objError.Message <> "") Then attendanceCalculationFailed = True : Me.DisplayMessageBox(objError.Message) : Exit Sub
        End If

        While (i < EmployeeIdList.Count)
            'Calculate Attendance
            Dim objMessage As String = ""
            ' Stops at the first employee that returns a message. Employees processed before that
            ' one keep their calculated attendance.
            objMessage = Manage.CalculateAttendenceManagement.CalculateEmployeeAttendance(CType(EmployeeIdList(i), Integer), FromDate, Todate, ds, FilterExpression, chk_RecalculateAttendance.Checked, False)
            If (objMessage <> "") Then
                attendanceCalculationFailed = True
                Me.DisplayMessageBox(objMessage)
                Exit While
            End If
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Narrows the employee filter to attendance dates between the two days inclusive and loads the
    ''' matching rows into the ByRef dataset.
    ''' </summary>
    Private Sub LoadReportData(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef ObjSourceDataset As DataSet)
        ' Only the date parts are kept, so ToDate's 23:59:59 or midnight time makes no difference.
        ' The leading and joins safely because the filter from
        ' GetFilterExpressionForEmployeeArrayList always ends with EmployeeId>0.
        FilterExpression = FilterExpression & " and AttendanceDate >= #" & CType(FromDate, DateTime).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & CType(ToDate, DateTime).ToString("yyyy-MM-dd") & "#"
        Dim objError As New Data.Common.ErrorObj
        Manage.ReportManagement.LoadReportData(FilterExpression, objError, ObjSourceDataset)
        If (objError.Message <> "") Then
            Me.DisplayMessageBox(objError.Message)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Adds the single header row the report shows: title, range, print time, user name and month.
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)
        Dim trReportdetail As DataTable
        ' When the ReportDetails table has no columns, the columns are added by name, copied from
        ' a temporary table that is otherwise unused. The UserRole column is never given a value.
        If (TargetDataset.Tables("ReportDetails").Columns.Count = 0) Then
            trReportdetail = New DataTable()
            trReportdetail.Columns.Add("ReportName")
            trReportdetail.Columns.Add("FromDate")
            trReportdetail.Columns.Add("ToDate")
            trReportdetail.Columns.Add("PrintDate")
            trReportdetail.Columns.Add("UserName")
            trReportdetail.Columns.Add("UserRole")
            trReportdetail.Columns.Add("Month")
            trReportdetail.TableName = "AttendanceDetails_ReportDetails"
            For Each col As DataColumn In trReportdetail.Columns
                TargetDataset.Tables("ReportDetails").Columns.Add(col.ColumnName)
            Next
        End If
        Dim trNewRowReportDetail As DataRow = TargetDataset.Tables("ReportDetails").NewRow
        trNewRowReportDetail("FromDate") = CType(FromDate, DateTime).ToString("MMM dd yyyy")
        trNewRowReportDetail("ToDate") = CType(ToDate, DateTime).ToString("MMM dd yyyy")
        'Insert HourWise Summary Report insted of HourWiseSummary report
        Dim ReportDisplayName As String
        ' With ReportType set to Custom OT Report, the report name is the given title unchanged;
        ' the other branches serve other report types.
        If ReportType = "Monthly Hour Wise Summary" Then
            ReportDisplayName = "Hour Wise Summary"
        Else
            ReportDisplayName = ReportType
        End If
        'Insert Report Name
        If (ReportName <> "Random Check Report") Then
            If ReportType = "" Then
                trNewRowReportDetail("ReportName") = ReportName
            ElseIf (ReportType = "Monthly First In Report") Then
                trNewRowReportDetail("ReportName") = ReportType
            ElseIf (ReportType = "Custom OT Report") Then
                trNewRowReportDetail("ReportName") = ReportName
            Else
                trNewRowReportDetail("ReportName") = ReportName & " (" & ReportDisplayName & ")"
            End If
        End If
        trNewRowReportDetail("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")
        trNewRowReportDetail("UserName") = DirectCast(Session("LoginUser"), Data.Admin.User).Login
        ' The full month name of the start date.
        trNewRowReportDetail("Month") = CType(FromDate, DateTime).ToString("MMMM")
        TargetDataset.Tables("ReportDetails").Rows.Add(trNewRowReportDetail)
    End Sub

    Private Sub LoadMonthYearForReport()
        Utilities.CommonFunctions.LoadYearsDropDown(drp_SelectYrear)
        Utilities.CommonFunctions.LoadMonthsDropDown(drp_SelectMonth)
        drp_SelectMonth.SelectedValue = Now.Date.Month
    End Sub

    ''' <summary>
    ''' Each key pairs a weekday name with a week number from 1 to 5. The first 31 keys map in order
    ''' to "1" through "31", and the rest map to other text values.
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
        dictWeekList.Add("Wed5", "6d1")
        dictWeekList.Add("Thu5", "7d1")
        dictWeekList.Add("Fri5", "8d1")
        dictWeekList.Add("Sat5", "9d1")
        dictWeekList.Add("week1", "1d1")
        dictWeekList.Add("week2", "2d1")
        dictWeekList.Add("week3", "3d1")
        dictWeekList.Add("week4", "4d1")
        dictWeekList.Add("week5", "5d1")

    End Sub

    ''' <summary>
    ''' Formats a minute count as hours and minutes: 125 gives "2:05", 45 gives "00:45" and 7 gives
    ''' "00:07". From 60 minutes on, the hours are not padded, so 60 gives "1:00".
    ''' CalculateCustomOTDetails formats its totals through Utilities.DateFormat instead of this
    ''' function.
    ''' </summary>
    Public Function ConvertMinuteToProperFormat(ByVal minute As Integer) As String
        Dim strTotalMinute As String
        If minute >= 60 Then
            strTotalMinute = ((minute \ 60)) & ":" & Format(minute - (minute \ 60 * 60), "00")
        ElseIf (minute < 10) Then
            strTotalMinute = "00" & ":" & "0" & minute.ToString()
        Else : strTotalMinute = "00" & ":" & minute.ToString()
        End If
        Return strTotalMinute
    End Function
    ''' <summary>
    ''' Fills a single row with one column per day of the range, named "1", "2" and so on, holding
    ''' the day number and a weekday code.
    ''' </summary>
    Private Sub getAttendanceDates(ByVal fromdate As DateTime, ByVal Todate As DateTime, ByRef dsTarget As DataSet)
        'Add Datatable to DataSet
        Dim dt As New DataTable
        ' The values below go to the table named Dates, which must already exist in dsTarget; the
        ' table added here has a different name.
        dt.TableName = "AttendanceDetails_Dates"
        dsTarget.Tables.Add(dt)

        Dim intTotalDate As Integer = DateDiff(DateInterval.Day, fromdate, Todate)
        Dim i As Integer = 0
        Dim dtFromDate As DateTime = fromdate
        ' Inclusive loop. For a range starting on Sunday the 7th, column "1" gets "7 S" and column
        ' "2" gets "8 M".
        While (i <= intTotalDate)
            'Create Coulmn in DataTable
            If (dsTarget.Tables("Dates").Columns(CStr(i + 1)) Is Nothing) Then dsTarget.Tables("Dates").Columns.Add(CStr(i + 1))
            Dim trAttendanceDate As DataRow
            'Insert Attendance date in DataTable Row
            If (dsTarget.Tables("Dates").Rows.Count <> 0) Then
                trAttendanceDate = dsTarget.Tables("Dates").Rows(0)
                trAttendanceDate(CStr(i + 1)) = dtFromDate.Day & " " & GetDayOfTheWeek(CType(dtFromDate.DayOfWeek, Integer))
                'insert Attendance date in datewise Report
                If (ReportType = "Monthly First In Report") Then
                    trAttendanceDate(CStr(i + 1)) = dtFromDate.ToString("yyyy-MM-dd")
                End If
                trAttendanceDate.AcceptChanges()
            Else
                trAttendanceDate = dsTarget.Tables("Dates").NewRow
                trAttendanceDate(CStr(i + 1)) = dtFromDate.Day & " " & GetDayOfTheWeek(CType(dtFromDate.DayOfWeek, Integer))
                'insert Attendance date in datewise Report
                If (ReportType = "Monthly First In Report") Then
                    trAttendanceDate(CStr(i + 1)) = dtFromDate.ToString("yyyy-MM-dd")
                End If
                dsTarget.Tables("Dates").Rows.Add(trAttendanceDate)
            End If
            dtFromDate = DateAdd(DateInterval.Day, 1, dtFromDate)
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Maps DayOfWeek numbers, where Sunday is 0, to short codes. Thursday and Saturday take two
    ''' letters so they differ from Tuesday and Sunday.
    ''' </summary>
    Public Function GetDayOfTheWeek(ByVal Day As Integer) As String
        Select Case Day
            Case 0
                Return "S"  'Sunday"
            Case 1
                Return "M"  'Monday"
            Case 2
                Return "T"  'Tuesday"
            Case 3
                Return "W"  'Wednesday"
            Case 4
                Return "Th"  'Thursday "
            Case 5
                Return "F"  'Friday"
            Case 6
                Return "St"  'Saturday"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds a DataView-style filter from the selected options. Each clause ends in " and ", and
    ''' the final " EmployeeId&gt;0" closes the chain, so the result is never empty and never ends
    ''' in and. Returns False, after showing a message, when a required selection is missing or
    ''' invalid.
    ''' </summary>
    Private Function GetFilterExpressionForEmployeeArrayList(ByRef FilterExpression As String) As Boolean
        FilterExpression = ""
        If chk_FilterEmployee.Checked Then
            If chk_Exact.Checked Then
                ' Single quotes are doubled inside string literals. An exact code A'1 gives "
                ' EmployeeCode='A''1' and ".
                If (txt_EmployeeCode.Text <> "") Then FilterExpression += " EmployeeCode='" & txt_EmployeeCode.Text.Replace("'", "''") & "' and "
                If (txt_EmployeeName.Text <> "") Then FilterExpression += " EmployeeName='" & txt_EmployeeName.Text.Replace("'", "''") & "' and "
            Else
                If (txt_EmployeeCode.Text <> "") Then FilterExpression += " EmployeeCode Like '%" & txt_EmployeeCode.Text.Replace("'", "''") & "%' and "
                If (txt_EmployeeName.Text <> "") Then FilterExpression += " EmployeeName Like '%" & txt_EmployeeName.Text.Replace("'", "''") & "%' and "
            End If
            ' Text on a DropDownList returns its selected value. A list with no items has an empty
            ' selected value, which differs from All, so it adds a Like '%%' clause.
            If (drp_EmployeeDesignation.SelectedValue <> "All") Then FilterExpression += " Designation Like '%" & drp_EmployeeDesignation.Text.Replace("'", "''") & "%' and "
            If (drp_EmployeeLocation.SelectedValue <> "All") Then FilterExpression += " Location Like '%" & drp_EmployeeLocation.Text.Replace("'", "''") & "%' and "
            If (drp_EmployeeType.SelectedValue <> "All") Then FilterExpression += " EmployementType Like '%" & drp_EmployeeType.Text.Replace("'", "''") & "%' and "
            ' "0" is the id of the All entry that LoadCategory puts first.
            If (drp_EmployeeCategory.SelectedValue <> "0") Then
                Dim CategoryId As String = ""
                If Not TryGetIdValue(drp_EmployeeCategory.SelectedValue, CategoryId) Then Me.DisplayMessageBox("Please select a valid Category.") : Return False
                FilterExpression += " CategoryId=" & CategoryId & " and "
            End If

        End If
        If chk_FilterDepartment.Checked Then
            ' Rows on a ListBox is its visible height, not its item count.
            If Not (Lst_FilterDepartment.Rows = 0) Then

                Dim DeptIdList As String = ""
                For Each li As System.Web.UI.WebControls.ListItem In Lst_FilterDepartment.Items
                    If (li.Selected) Then
                        Dim DeptId As String = ""
                        ' Selected items whose value is not a whole number are left out without a
                        ' message.
                        If TryGetIdValue(li.Value, DeptId) Then DeptIdList += DeptId & ","
                    End If
                Next
                ' With the select-all option checked, no department clause is added, so every
                ' department passes.
                If Not rdo_SelectAllDepartment.Checked Then
                    If DeptIdList <> "" Then
                        ' The trailing comma is dropped, so "3,5," becomes "3,5".
                        DeptIdList = DeptIdList.Substring(0, DeptIdList.Length - 1)
                    Else
                        Me.DisplayMessageBox("Please select Atleast One Department.") : Return False
                    End If
                    FilterExpression += " DepartmentId In(" & DeptIdList & ") and "
                End If
            End If
        End If


        If chk_FilterCompany.Checked Then
            If Not (Lst_FilterCompany.Rows = 0) Then
                Dim CompIdList As String = ""
                Dim i As Integer = 0
                For Each li As System.Web.UI.WebControls.ListItem In Lst_FilterCompany.Items
                    If (li.Selected) Then
                        Dim CompId As String = ""
                        If TryGetIdValue(li.Value, CompId) Then CompIdList += CompId & ","
                    End If
                Next
                ' Same rules as the department block: select-all adds no clause, and otherwise at
                ' least one valid id is required.
                If Not rdo_SelectAllCompany.Checked Then
                    If CompIdList <> "" Then
                        CompIdList = CompIdList.Substring(0, CompIdList.Length - 1)
                    Else
                        Me.DisplayMessageBox("Please select Atleast One Company.") : Return False
                    End If
                    FilterExpression += " CompanyId In(" & CompIdList & ") and "
                End If
            Else
                ' Unlike the department filter, a company filter on a list with a visible height
                ' of zero is refused.
                Me.DisplayMessageBox("Please select Atleast One Company.") : Return False
            End If
        End If
        FilterExpression += " EmployeeId>0"
        Return True
    End Function

    ''' <summary>
    ''' Parses an id with the invariant culture and returns its canonical text, so only a sign and
    ''' digits reach the filter text. " 007" gives "7", while "3.0" and "" fail and leave idText
    ''' empty.
    ''' </summary>
    Private Shared Function TryGetIdValue(ByVal value As String, ByRef idText As String) As Boolean
        Dim id As Long
        If Long.TryParse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, id) Then
            idText = id.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return True
        End If
        idText = ""
        Return False
    End Function

    ''' <summary>
    ''' Appends a clause that keeps records whose FromDate-ToDate period overlaps the range: the
    ''' period starts in the range, ends in the range, or covers it all. The incoming filter must be
    ''' non-empty, since the clause starts with and.
    ''' </summary>
    Public Function DatewiseFilterExpressionwithFromDateAndTodate(ByVal FilterExpression As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime) As String
        ' A reversed range only shows a message; the clause is still built and returned.
        If (FromDate.ToString("yyyy-MM-dd") > ToDate.ToString("yyyy-MM-dd")) Then
            Me.DisplayMessageBox("FromDate should Be less than ToDate")
        End If
        'Added in filter expression to fetch data between given dates
        FilterExpression += " and ((FromDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression += " FromDate <= #" & ToDate.ToString("yyyy-MM-dd") & "#) or "
        FilterExpression += " (ToDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression += " ToDate <= #" & ToDate.ToString("yyyy-MM-dd") & "# ) or "
        FilterExpression += " (FromDate <= #" & FromDate.ToString("yyyy-MM-dd") & "# and "
        FilterExpression += " ToDate >= #" & ToDate.ToString("yyyy-MM-dd") & "# ))"
        Return FilterExpression
    End Function

    Public Sub SetDateForMonthlyAttendanceReport()
        Dim PayrollDate As String = DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).AttendanceYearStartDate
        Dim currentMonth As String = Now.Month
        Dim currentYear As String = Now.Year
        ' AttendanceYearStartDate is used as a day of the month, and the period runs to the day
        ' before that day in the next month. With 21 in March 2024, the range is 21 Mar to 20 Apr
        ' 2024. With 1, it is the whole month. The start is always in the current month, even when
        ' today falls before that day. A day past the end of the current month becomes its last day.
        Dim PayrollStartDate As String = currentYear & "-" & currentMonth & "-" & Math.Min(CInt(PayrollDate), DateTime.DaysInMonth(CInt(currentYear), CInt(currentMonth)))
        Dim PayrollEndDate As DateTime
        'add 1 month and set payroll start date
        PayrollEndDate = DateAdd(DateInterval.Month, 1, CType(PayrollStartDate, DateTime))
        'Get payroll end date
        PayrollEndDate = DateAdd(DateInterval.Day, -1, PayrollEndDate)
        'Set date for -from date and to date
        Dim fromDD As String = PayrollDate
        Dim fromMM As String = currentMonth
        Dim fromYYYY As String = currentYear
        Drp_FromDateDD.SelectedValue = fromDD
        Drp_FromDateMM.SelectedValue = fromMM
        Drp_FromDateYYYY.SelectedValue = fromYYYY

        Dim toDD As String = PayrollEndDate.Day
        Dim toMM As String = PayrollEndDate.Month
        Dim toYYYY As String = PayrollEndDate.Year
        ' The end date's parts are set as unpadded numbers, which must match the item values
        ' LoadCalender creates.
        Drp_ToDateDD.SelectedValue = toDD
        Drp_ToDateMM.SelectedValue = toMM
        Drp_ToDateYYYY.SelectedValue = toYYYY


    End Sub

    ''' <summary>
    ''' Computes a one-month period that starts on the configured start day in the selected year and
    ''' month. If conversion fails, both ByRef values are left unchanged.
    ''' </summary>
    Private Sub LoadMothlyStatusFromAndToDate(ByRef FromDate As DateTime, ByRef Todate As DateTime)
        Try
            FromDate = CType((Drp_FromDateYYYY.SelectedValue & "-" & Drp_FromDateMM.SelectedValue & "-" & DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).AttendanceYearStartDate), DateTime)
            'Calculate to date from years and month drp list
            Todate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, FromDate))
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A non-empty message is prefixed with bold Error: markup, which the label renders as HTML; an
    ''' empty message clears the label.
    ''' </summary>
    Public Sub DisplayMessageBox(ByVal message As String)
        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" & message
        Else
            lblStatus.Text = message.ToString
        End If
    End Sub
    Private Sub GeneratePDFReport()
        lblStatus.Text = ""
        'Variables
        Dim warnings() As Microsoft.Reporting.WebForms.Warning = Nothing
        Dim streamids() As String = Nothing
        Dim mimeType As String = ""
        Dim encoding As String = ""
        Dim extension As String = ""
        Dim format As String = ""

        ' The first item's value is used when it is selected, otherwise the second's, and that
        ' value is passed as the render format name to LocalReport.Render.
        If (rbtn_FileFormat.Items(0).Selected) Then
            format = rbtn_FileFormat.Items(0).Value
        Else
            format = rbtn_FileFormat.Items(1).Value
        End If


        'Setup the report viewer object and get the export byte array
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render(
        format, Nothing, mimeType, encoding, extension, streamids, warnings)

        'Send the rendered report to the client as a download
        lblStatus.Text = ""
        Response.Buffer = True
        ' Clear discards any page output already buffered, so the response holds only the file
        ' bytes. Response.End then stops the page, and nothing after it runs or renders.
        Response.Clear()
        Response.ContentType = mimeType
        ' On this page ReportType is Custom OT Report at this point, so the file takes the title
        ' as its name.
        If ReportType = "Monthly First In Report" Then
            Response.AddHeader(
        "content-disposition", "attachment; filename=" & ReportType & "." & extension)
        ElseIf ReportType = "Late+Early Muster Detail" Then
            Response.AddHeader(
        "content-disposition", "attachment; filename=" & ReportType & "." & extension)
        Else
            Response.AddHeader(
            "content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & extension)
        End If
        Response.BinaryWrite(bytes) ' create the file
        Response.Flush() ' send it to the client to download
        Response.End()

    End Sub
    Private Sub LoadDateInToDateDrp()
        Utilities.CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
    End Sub


    Private Sub LoadReportType(ByVal objDrp As DropDownList)
        Dim index As Integer = 0
        Dim ReportTypesNames() As String
        Dim ReportTypesValues() As String
        Try
            ' With no ReportName in the query string, ToString throws and the catch gives the base
            ' list. Only the Form13 Report name adds that entry, and names double as values.
            If Request.QueryString("ReportName").ToString <> "Form13 Report" Then
                ReportTypesNames = {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail"}
                ReportTypesValues = ReportTypesNames
            Else
                ReportTypesNames = {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail", "Form13 Report"}
                ReportTypesValues = ReportTypesNames
            End If

        Catch ex As Exception
            ReportTypesNames = {"Basic Report", "Summary Report", "Basic Work Duration", "Detailed Work Duration", "Periodwise Report", "OT Summary", "CSV Export", "Custom Monthly Status Report", "Monthly Late Arrival Early Departure Report", "Monthly Hour Wise Summary", "Monthly Sheet Designation", "Monthly First In Report", "Late+Early Muster Detail"}
            ReportTypesValues = ReportTypesNames
        End Try
        objDrp.DataSource = ReportTypesValues
        objDrp.DataBind()
    End Sub

    Private Sub LoadDepartment()
        Dim DepartmentList As New ArrayList
        ' Uses the page-level objError as it stands. On an error or an empty list the list box
        ' stays empty.
        Call Manage.DepartmentManagement.GetDepartmentNamesList(DepartmentList, objError)

        If objError.Message <> "" Then Exit Sub
        If DepartmentList.Count > 0 Then
            Lst_FilterDepartment.DataSource = DepartmentList
            Lst_FilterDepartment.DataValueField = "Id"
            Lst_FilterDepartment.DataTextField = "Name"
            Lst_FilterDepartment.DataBind()
        End If
    End Sub
    Private Sub LoadCompany()
        Dim CompanyNameList As New ArrayList
        Dim recordList As New Data.Common.RecordList
        ' Only companies in the user's company list and invisible-access setting are offered.
        Call Manage.CompanyManagement.GetCompanyNamesList(CompanyNameList, DirectCast(Session("LoginUser"), Data.Admin.User).AccessInvisible, DirectCast(Session("LoginUser"), Data.Admin.User).CompanyIdList, objError)

        If objError.Message <> "" Then Exit Sub
        If CompanyNameList.Count > 0 Then
            Lst_FilterCompany.DataSource = CompanyNameList
            Lst_FilterCompany.DataValueField = "Id"
            Lst_FilterCompany.DataTextField = "Name"
            Lst_FilterCompany.DataBind()
        End If
    End Sub


    Private Sub LoadDesignation()
        Dim objError As New Data.Common.ErrorObj
        Dim dsnList As New ArrayList
        Manage.EmployeeManagement.GetDesignationFromEmployee(dsnList, objError)
        If objError.Message = "" AndAlso dsnList.Count > 0 Then
            ' Setting DataSource without calling DataBind adds no items; the entries come from the
            ' manual adds. All goes first to match the filter's All check, and it is missing when
            ' the list is empty.
            drp_EmployeeDesignation.DataSource = dsnList
            drp_EmployeeDesignation.Items.Add("All")
            For Each designation As String In dsnList
                drp_EmployeeDesignation.Items.Add(designation)
            Next
        End If
    End Sub

    Private Sub LoadLocation()
        objError = New Data.Common.ErrorObj
        Dim locationList As New ArrayList
        Call Manage.EmployeeManagement.GetLocationFromEmployee(locationList, objError)
        If objError.Message <> "" Then Exit Sub
        If locationList.Count > 0 Then
            ' Same pattern as designations: All first, then each location, and no items when the
            ' lookup fails or returns nothing.
            drp_EmployeeLocation.DataSource = locationList
            drp_EmployeeLocation.Items.Add("All")
            For Each location As String In locationList
                drp_EmployeeLocation.Items.Add(location)
            Next
        End If
    End Sub

    Private Sub LoadCategory()

        objError = New Data.Common.ErrorObj
        Dim CategoryNameList As New ArrayList
        Dim recordList As New Data.Common.RecordList
        ' An All entry with id 0 goes first, which GetFilterExpressionForEmployeeArrayList treats
        ' as no category filter.
        recordList.Id = 0
        recordList.Name = "All"
        CategoryNameList.Add(recordList)
        Call Manage.CategoryManagement.GetCategoryNamesList(CategoryNameList, objError)

        If objError.Message <> "" Then
            Exit Sub
        End If
        If CategoryNameList.Count > 0 Then
            drp_EmployeeCategory.DataSource = CategoryNameList
            drp_EmployeeCategory.DataValueField = "Id"
            drp_EmployeeCategory.DataTextField = "Name"
            drp_EmployeeCategory.DataBind()
        End If
    End Sub

    Private Sub LoadEmployeeType()
        Dim objError As New Data.Common.ErrorObj
        Dim empTypeList As New ArrayList
        Manage.EmployeeManagement.GetEmployeementTypeFromEmployee(empTypeList, objError)
        If objError.Message = "" AndAlso empTypeList.Count > 0 Then
            ' Same pattern as designations: the All entry first, then each employment type as its
            ' own item.
            drp_EmployeeType.DataSource = empTypeList
            drp_EmployeeType.Items.Add("All")
            For Each typeName As String In empTypeList
                drp_EmployeeType.Items.Add(typeName)
            Next
        End If
    End Sub

    Private Sub LoadDateInFromDateDrp()
        Utilities.CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub


End Class
