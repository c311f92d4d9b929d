Imports System.Reflection.Assembly
Imports Microsoft.Reporting.WebForms

Public Class Reports_LogRecords
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MyHeader As header
    Protected WithEvents Drp_FromDateDD As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateMM As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_FromDateYYYY As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Drp_ToDateDD As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateMM As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Drp_ToDateYYYY As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Holds "Device Wise", "Employee Wise" or "Date Wise". Its selected value becomes ReportType,
    ''' which picks the RDLC layout and is shown in brackets in the report header.
    ''' </summary>
    Protected WithEvents drp_ReportType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_StartHour As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_StartMinuts As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EndHour As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EndMinuts As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Row of hour and minute pickers. It is shown only when the ReportName query value is "Device
    ''' Logs Count Report", where the report covers a time window on a single day.
    ''' </summary>
    Protected WithEvents trTimeDetails As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents chk_FilterEmployee As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents chk_Exact As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_EmployeeName As System.Web.UI.WebControls.TextBox
    Protected WithEvents drp_EmployeeCategory As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeDesignation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeLocation As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_EmployeeType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_FilterCompany As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_FilterDepartment As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_FilterDevice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Lst_FilterCompany As System.Web.UI.WebControls.ListBox
    Protected WithEvents Lst_FilterDepartment As System.Web.UI.WebControls.ListBox
    Protected WithEvents Lst_FilterDevice As System.Web.UI.WebControls.ListBox
    Protected WithEvents rdo_SelectAllCompany As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllCompany As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_SelectAllDepartment As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdo_DeselectAllDepartment As System.Web.UI.WebControls.RadioButton
    Protected WithEvents Lnk_SelectAllDevice As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllDevice As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddl_TempFrom As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddl_TempTo As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddl_Mask As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Row with the temperature range and mask filters. It is visible only for the Covid19 report,
    ''' whose generation reads ddl_TempFrom, ddl_TempTo and ddl_Mask.
    ''' </summary>
    Protected WithEvents tr_Covid As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The value of the selected item is passed straight to LocalReport.Render as the format name,
    ''' so each item's value must be a format that renderer accepts.
    ''' </summary>
    Protected WithEvents rbtn_FileFormat As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chk_ShowAttPhoto As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_ShowCompanyLogo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btn_GenerateReport As System.Web.UI.WebControls.Button
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its Title serves as the report name for the ordinary log report and as the download file
    ''' name in GeneratePDFReport.
    ''' </summary>
    Protected WithEvents ReportProtoType As DrameTec.Window.Window
    Protected WithEvents Lnk_SelectAllCompany As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllCompany As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_SelectAllDepartment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnk_DeSelectAllDepartment As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A fresh ReportViewer replaces this one each time a report is generated, so only the
    ''' LocalReport set up in the generate methods is ever rendered.
    ''' </summary>
    Protected WithEvents ReportViewer1 As Microsoft.Reporting.WebForms.ReportViewer
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared error holder written by the load helpers and the click handler. LoadLocation,
    ''' LoadCategory and the click handler replace it with a new object before use, so earlier
    ''' messages don't carry into them.
    ''' </summary>
    Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' <summary>
    ''' Set in btn_GenerateReport_Click from the query string or ReportProtoType.Title. Each request
    ''' gets a new page object, so this is empty until the click handler runs.
    ''' </summary>
    Dim ReportName As String
    ''' <summary>
    ''' Layout selector copied from drp_ReportType, or from the query value for the count report.
    ''' GetReportDetails appends it to the header name, and Generate_LogRecords_Report picks the
    ''' RDLC file from it.
    ''' </summary>
    Dim ReportType As String
    ''' <summary>
    ''' Filled by the library's log query in both generate methods, then flattened into an
    ''' AttendanceDetails dataset.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return CType(Me.Context.ApplicationInstance, System.Web.HttpApplication)
        End Get
    End Property

    Protected Sub Page_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataBinding

    End Sub

    ''' <summary>
    ''' The token check below runs on every request, including postbacks; the control setup runs
    ''' only on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session token must exist and match the AuthToken cookie exactly. A missing cookie, a
        ' missing session value or a mismatch all send the user to the logout page.
        If Not (Session("AuthToken") Is Nothing) AndAlso Not (Request.Cookies("AuthToken") Is Nothing) Then
            If Not (Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value)) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        ' With no logged-in user, the page writes a script that changes the parent window's
        ' location, so the whole frameset leaves rather than just this frame.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Everything below runs only on the first request; on postbacks the controls keep
            ' their items and selections through view state.
            If Not (IsPostBack) Then
                ' Response.Redirect ends the request by default, so a failed licence or permission
                ' check stops the rest of the setup before any list is queried.
                Call CheckLicenseKeyLimit()
                Call CheckPermission()
                Call LoadDateInFromDateDrp()
                Call LoadDateInToDateDrp()
                Call LoadDepartment()
                Call LoadCompany()
                Call LoadReportType()

                ' LoadReportType leaves "Date Wise" selected, so this line must come after it to
                ' make "Device Wise" the default.
                drp_ReportType.Text = "Device Wise"
                ' LoadDevice reads the ReportName query value itself and restricts the list to
                ' temperature devices for Covid19.
                Call LoadDevice()
                Call LoadCategory()
                Call LoadEmployeeType()
                Call LoadDesignation()
                Call LoadLocation()
                LoadTimings()

                ' Both ranges default to today. Day, month and year are assigned as plain
                ' integers, so on the 5th the day list must contain an item whose value is "5".
                Drp_FromDateDD.SelectedValue = Now.Date.Day
                Drp_FromDateMM.SelectedValue = Now.Date.Month
                Drp_FromDateYYYY.SelectedValue = Now.Date.Year
                Drp_ToDateDD.SelectedValue = Now.Date.Day
                Drp_ToDateMM.SelectedValue = Now.Date.Month
                Drp_ToDateYYYY.SelectedValue = Now.Date.Year

                ' Defaults hide the Covid row and the photo option; the branches below reveal them
                ' for the report that needs them.
                tr_Covid.Visible = False
                chk_ShowAttPhoto.Visible = False
                ' Request.QueryString returns Nothing for a missing key, so ToString throws. The
                ' Catch then treats the page as the plain log report and hides the time row and
                ' the logo option.
                Try
                    ' Any report other than the count and Covid19 variants filters by date range
                    ' only, so the time pickers stay hidden.
                    If (Request.QueryString("ReportName").ToString <> "Device Logs Count Report") And (Request.QueryString("ReportName").ToString <> "Covid19") Then
                        trTimeDetails.Visible = False
                    ElseIf Request.QueryString("ReportName").ToString = "Device Logs Count Report" Then
                        trTimeDetails.Visible = True
                        drp_ReportType.Visible = False
                        Label2.Visible = False
                        Drp_ToDateDD.Visible = False
                        Drp_ToDateMM.Visible = False
                        Drp_ToDateYYYY.Visible = False
                        chk_ShowCompanyLogo.Visible = False
                    ElseIf Request.QueryString("ReportName").ToString = "Covid19" Then
                        chk_ShowAttPhoto.Visible = True
                        tr_Covid.Visible = True
                        trTimeDetails.Visible = False
                        chk_ShowCompanyLogo.Visible = False
                        ReportProtoType.Height = "590"
                        ReportProtoType.Title = "Covid-19 In/Out Logs"
                    End If
                Catch ex As Exception
                    trTimeDetails.Visible = False
                    chk_ShowCompanyLogo.Visible = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Start defaults to 00:00 and end to the current hour and minute, so the count report covers
    ''' today up to now. The two-digit strings must match values that LoadTime put in the lists; at
    ''' 9:05, for example, the end pickers need items "09" and "05".
    ''' </summary>
    Sub LoadTimings()
        Call eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadTime(drp_StartHour, drp_StartMinuts)
        drp_StartHour.SelectedValue = "00"
        drp_StartMinuts.SelectedValue = "00"
        Call eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadTime(drp_EndHour, drp_EndMinuts)
        drp_EndHour.SelectedValue = Now.ToString("HH")
        drp_EndMinuts.SelectedValue = Now.ToString("mm")
    End Sub

    ''' <summary>
    ''' Sends the user to the licence violation page when the session's MasterSettings don't allow
    ''' the current counts. An invalid non-trial licence fails if it has expired, or on more than 5
    ''' devices or 200 employees. A trial fails on those same counts regardless of expiry. A valid
    ''' licence is compared with LDevices and LEmployees.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()
        Dim Employeecount As Integer = 0
        Dim Devicecount As Integer = 0

        Dim obError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
        ' Both counts start at 0 and are filled by reference.
        Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeAndDeviceCount(Employeecount, Devicecount, obError)
        If Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            ' Dates are compared as yyyy-MM-dd strings, whose text order equals calendar order, so
            ' only the day counts and an expiry of today still passes.
            If Format(CType(CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).ExpiryDate, Date), "yyyy-MM-dd") < Format(CType(Now(), Date), "yyyy-MM-dd") Or Devicecount > 5 Or Employeecount > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            If (Devicecount > 5 Or Employeecount > 200) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Devicecount < 990 AndAlso (Devicecount > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LDevices Or Employeecount > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LEmployees) Then
            Response.Redirect("~/LicenseKeyViolation.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Users whose PermissionNameList lacks "GenerateReports" are sent to the permissions page; the
    ''' list comes from the LoginUser object held in session.
    ''' </summary>
    Public Sub CheckPermission()
        Dim strPermission As String = "GenerateReports"
        If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains(strPermission) Then
            Response.Redirect("~/UserPermissions.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Fills the To date's year, month and day lists through the shared calendar helper; Page_Load
    ''' then selects today in them.
    ''' </summary>
    Private Sub LoadDateInToDateDrp()
        Call eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
    End Sub

    ''' <summary>
    ''' Same as LoadDateInToDateDrp for the From date lists, which the count report also uses for
    ''' its single day.
    ''' </summary>
    Private Sub LoadDateInFromDateDrp()
        Call eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
    End Sub

    ''' <summary>
    ''' Binds department names with Id as the value, which GetFilterExpression later joins into a
    ''' DepartmentId In(...) clause. On an error message or an empty list, the list box stays
    ''' unbound. It uses the page-level objError without resetting it.
    ''' </summary>
    Private Sub LoadDepartment()
        Dim objDepartmentList As New ArrayList

        Call eTimeTrackLiteLibrary.Manage.DepartmentManagement.GetDepartmentNamesList(objDepartmentList, objError)
        If objError.Message <> "" Then
        Else
            If objDepartmentList.Count > 0 Then
                Lst_FilterDepartment.DataSource = objDepartmentList
                Lst_FilterDepartment.DataValueField = "Id"
                Lst_FilterDepartment.DataTextField = "Name"
                Lst_FilterDepartment.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the device filter list. For Covid19 the library receives a where clause limiting
    ''' devices to the FaceTMP or ExternalTMP types. The click handler later uses every listed
    ''' device as the default Covid filter, so this list decides which devices a Covid report can
    ''' include.
    ''' </summary>
    Private Sub LoadDevice()
        Dim ObjDeviceList As New ArrayList
        Dim obError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objSearchParameters As eTimeTrackLiteLibrary.Data.Common.RecordList = New eTimeTrackLiteLibrary.Data.Common.RecordList
        Dim whereclause As String = ""
        ' A missing ReportName makes ToString throw, and the empty Catch keeps the unrestricted
        ' device list.
        Try
            If Request.QueryString("ReportName").ToString = "Covid19" Then
                whereclause = " where (FaceDeviceType='FaceTMP' or FaceDeviceType='ExternalTMP') "
            End If
        Catch ex As Exception
        End Try
        Call eTimeTrackLiteLibrary.Manage.ManualEntryManagement.GetDeviceList(ObjDeviceList, obError, whereclause)
        If obError.Message <> "" Then
        Else
            If ObjDeviceList.Count > 0 Then
                Lst_FilterDevice.DataSource = ObjDeviceList
                Lst_FilterDevice.DataValueField = "Id"
                Lst_FilterDevice.DataTextField = "Name"
                Lst_FilterDevice.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Company names are limited by the user's CompanyIdList and AccessInvisible flag. This runs
    ''' after LoadDepartment with the same un-reset objError, so a message left by that call also
    ''' skips binding here.
    ''' </summary>
    Private Sub LoadCompany()
        Dim objCompanyList As New ArrayList
        Dim objSearchParameters As eTimeTrackLiteLibrary.Data.Common.RecordList = New eTimeTrackLiteLibrary.Data.Common.RecordList

        Call eTimeTrackLiteLibrary.Manage.CompanyManagement.GetCompanyNamesList(objCompanyList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, objError)
        If objError.Message <> "" Then
        Else
            If objCompanyList.Count > 0 Then
                Lst_FilterCompany.DataSource = objCompanyList
                Lst_FilterCompany.DataValueField = "Id"
                Lst_FilterCompany.DataTextField = "Name"
                Lst_FilterCompany.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds "All" first and then one item per designation string. DataSource is set but DataBind is
    ''' never called, so the manually added items are what the list shows. "All" is the sentinel
    ''' GetFilterExpression uses to skip the designation clause; with an error or no designations,
    ''' the list stays empty.
    ''' </summary>
    Private Sub LoadDesignation()
        Dim obError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objList As New ArrayList
        Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetDesignationFromEmployee(objList, obError)
        If obError.Message = "" Then
            If objList.Count > 0 Then
                drp_EmployeeDesignation.DataSource = objList
                drp_EmployeeDesignation.Items.Add("All")
                For Each strDesignation As String In objList
                    drp_EmployeeDesignation.Items.Add(strDesignation)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as LoadDesignation, for locations. objError is replaced first, so messages from
    ''' earlier loaders don't block binding.
    ''' </summary>
    Private Sub LoadLocation()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objList As New ArrayList
        Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetLocationFromEmployee(objList, objError)
        If objError.Message <> "" Then
        Else
            If objList.Count > 0 Then
                drp_EmployeeLocation.DataSource = objList
                drp_EmployeeLocation.Items.Add("All")
                For Each strLocation As String In objList
                    drp_EmployeeLocation.Items.Add(strLocation)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts an "All" entry with Id 0 in the list before passing it to the library call.
    ''' GetFilterExpression treats the value "0" as no category filter and any other value as a
    ''' CategoryId clause.
    ''' </summary>
    Private Sub LoadCategory()
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objCategoryList As New ArrayList
        Dim objSearchParameters As eTimeTrackLiteLibrary.Data.Common.RecordList = New eTimeTrackLiteLibrary.Data.Common.RecordList

        objSearchParameters.Id = 0
        objSearchParameters.Name = "All"
        objCategoryList.Add(objSearchParameters)

        Call eTimeTrackLiteLibrary.Manage.CategoryManagement.GetCategoryNamesList(objCategoryList, objError)
        If objError.Message <> "" Then
        Else
            If objCategoryList.Count > 0 Then
                drp_EmployeeCategory.DataSource = objCategoryList
                drp_EmployeeCategory.DataValueField = "Id"
                drp_EmployeeCategory.DataTextField = "Name"
                drp_EmployeeCategory.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as LoadDesignation, for employment types; the "All" item leaves out the
    ''' EmployementType clause.
    ''' </summary>
    Private Sub LoadEmployeeType()
        Dim obError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objList As New ArrayList
        Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeementTypeFromEmployee(objList, obError)
        If obError.Message = "" Then
            If objList.Count > 0 Then
                drp_EmployeeType.DataSource = objList
                drp_EmployeeType.Items.Add("All")
                For Each strEmpType As String In objList
                    drp_EmployeeType.Items.Add(strEmpType)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each pass adds an item and selects it, so after the loop the last one, "Date Wise", is
    ''' selected and Page_Load overrides it. The DataSource assignment has no DataBind after it, so
    ''' the items come only from the loop.
    ''' </summary>
    Private Sub LoadReportType()
        Dim arrReportType() As String = {"Device Wise", "Employee Wise", "Date Wise"}
        For Each Report As String In arrReportType
            drp_ReportType.Items.Add(Report)
            drp_ReportType.Text = Report
            drp_ReportType.SelectedValue = Report
        Next
        drp_ReportType.DataSource = arrReportType
    End Sub

    ''' <summary>
    ''' Shows a message in lblStatus. Non-empty text gets a bold "Error:" prefix, which the label
    ''' emits as HTML; an empty string clears the label.
    ''' </summary>
    Sub DisplayMessageBox(ByVal message As String)

        If message <> "" Then
            lblStatus.Text = "<b>Error:</b>" & message
        Else
            lblStatus.Text = message.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Renders the configured LocalReport and sends it as a download named after
    ''' ReportProtoType.Title plus the renderer's extension. The report path, data sources and
    ''' parameters must be set on ReportViewer1 first. Response.End stops page processing, so code
    ''' after the caller's call does not run.
    ''' </summary>
    Private Sub GeneratePDFReport()
        lblStatus.Text = ""

        Dim streams As String()
        Dim mimeType As String
        Dim encoding As String
        Dim extension As String
        Dim strFormat As String
        ' If neither item is selected, the second item's format is used.
        If rbtn_FileFormat.Items(0).Selected = True Then
            strFormat = rbtn_FileFormat.Items(0).Value
        Else
            strFormat = rbtn_FileFormat.Items(1).Value
        End If

        Dim warnings As Warning()
        Dim renderedBytes As Byte()

        ' Passing Nothing as device info uses the renderer's defaults; mimeType and extension come
        ' back by reference and drive the response headers.
        renderedBytes = ReportViewer1.LocalReport.Render(strFormat, _
            Nothing, mimeType, encoding, extension, streams, warnings)

        lblStatus.Text = ""
        ' Buffering plus Clear discards any page output written so far, so the body holds only the
        ' report bytes.
        Response.Buffer = True
        Response.Clear()
        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & ReportProtoType.Title & "." & extension)
        Response.BinaryWrite(renderedBytes)
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' Same as GeneratePDFReport, except the file name comes from the ReportName query value; the
    ''' count report uses it, and its ReportName equals that query value.
    ''' </summary>
    Private Sub GeneratePDFReport1()
        lblStatus.Text = ""

        Dim streams As String()
        Dim mimeType As String
        Dim encoding As String
        Dim extension As String
        Dim strFormat As String
        If rbtn_FileFormat.Items(0).Selected = True Then
            strFormat = rbtn_FileFormat.Items(0).Value
        Else
            strFormat = rbtn_FileFormat.Items(1).Value
        End If

        Dim warnings As Warning()
        Dim renderedBytes As Byte()

        renderedBytes = ReportViewer1.LocalReport.Render(strFormat, _
            Nothing, mimeType, encoding, extension, streams, warnings)

        lblStatus.Text = ""
        Response.Buffer = True
        Response.Clear()
        Response.ContentType = mimeType
        Response.AddHeader("content-disposition", "attachment; filename=" & Request.QueryString("ReportName") & "." & extension)
        Response.BinaryWrite(renderedBytes)
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' Builds the ordinary or Covid19 log report and sends it. The incoming FilterExpression ends
    ''' with "EmployeeId&gt;0" from GetFilterExpression, so the date and Covid clauses are appended
    ''' with a leading " and ". The Random Check Report skips the query and the flattening, so
    ''' LogRecords holds whatever a new AttendanceDetails starts with.
    ''' </summary>
    Public Sub Generate_LogRecords_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objEmployeeList As ArrayList)

        ' The ShowLogo report parameter is "Y" or "N". Only the Random Check, Employee Wise and
        ' Date Wise layouts receive it.
        Dim strShowLogo As String = "N"
        If chk_ShowCompanyLogo.Checked Then
            strShowLogo = "Y"
        End If

        Dim i As Integer = 0
        ' This local objError shadows the page field, so errors from the log query stay inside
        ' this method.
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
        Dim ObjDataset As New AttendanceDetails
        Dim ObjEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        If ReportName = "Random Check Report" Then
        Else
            ' Appends the From/To whole-day window to FilterExpression by reference.
            Call DateWiseFilterExpression(FromDate, ToDate, FilterExpression)

            If ReportName = "Covid19" Then
                ' Temperature bounds are inclusive; choosing 37 to 40 adds " and BodyTemperature>=
                ' 37 and BodyTemperature <=40 ".
                FilterExpression = FilterExpression & " and BodyTemperature>= " & ddl_TempFrom.Text & " and BodyTemperature <=" & ddl_TempTo.Text & " "

                ' "ON" matches IsMaskOn -1 and "OFF" matches 0. Any other choice adds no mask
                ' clause, so both states are included.
                If ddl_Mask.Text = "ON" Then
                    FilterExpression = FilterExpression & " and IsMaskOn=-1 "
                ElseIf ddl_Mask.Text = "OFF" Then
                    FilterExpression = FilterExpression & " and IsMaskOn=0 "
                End If
            End If
            ' Fills the page-level ObjSourceDataset in ascending order; the flattening step reads
            ' its first table.
            Call eTimeTrackLiteLibrary.Manage.ReportManagement.GetEmployeeLogDetailsByDatasset(ObjSourceDataset, FilterExpression, objError, FromDate, ToDate, " Asc")

            ' The Covid flattening adds the temperature, mask and photo columns that the Covid
            ' layouts read.
            If ReportName = "Covid19" Then
                Call Calculate_Basic_LogReportNew_Covid(ObjSourceDataset, ObjDataset)
            Else
                Call Calculate_Basic_LogReportNew(ObjSourceDataset, ObjDataset)
            End If

        End If
        ' Adds the header row, using the window title as the name and, when ReportType is set,
        ' appending it in brackets, such as "name (Date Wise)".
        Call GetReportDetails(ObjDataset, FromDate, ToDate, ReportProtoType.Title)
        Dim reportdatasource_company As New Microsoft.Reporting.WebForms.ReportDataSource
        ' Data source names must equal the dataset names inside the RDLC files, or the report gets
        ' no data for them.
        reportdatasource_company.Name = "AttendanceDetails_LogRecords"
        reportdatasource_company.Value = ObjDataset.Tables("LogRecords")

        Dim reportdatasource_ReportDetails As New Microsoft.Reporting.WebForms.ReportDataSource
        reportdatasource_ReportDetails.Name = "AttendanceDetails_ReportDetails"
        reportdatasource_ReportDetails.Value = ObjDataset.Tables("ReportDetails")
        ' A new viewer per call means only these two data sources are attached.
        ReportViewer1 = New Microsoft.Reporting.WebForms.ReportViewer
        ReportViewer1.LocalReport.EnableExternalImages = True
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.DataSources.Add(reportdatasource_company)
        ReportViewer1.LocalReport.DataSources.Add(reportdatasource_ReportDetails)

        ' Random Check has one template. Covid19 picks a Device, Employee or Date Wise layout,
        ' with a _Photo variant when the photo box is checked, and other reports pick the plain
        ' LogRecords layout by ReportType. ShowLogo is set only on layouts that take it, because
        ' LocalReport.SetParameters rejects a parameter the report doesn't define.
        If ReportName = "Random Check Report" Then
            Dim reportparamemp As New List(Of ReportParameter)()
            Dim paramemp As ReportParameter = New ReportParameter("ShowLogo", strShowLogo)
            reportparamemp.Add(paramemp)

            ReportViewer1.LocalReport.ReportPath = "Reports/RandomCheckReport.rdlc"
            ReportViewer1.LocalReport.SetParameters(reportparamemp)
        ElseIf ReportName = "Covid19" Then
            If ReportType = "Device Wise" Then
                If chk_ShowAttPhoto.Checked Then
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_DeviceWise_Photo.rdlc"
                Else
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_DeviceWise.rdlc"
                End If
            ElseIf ReportType = "Employee Wise" Then
                Dim reportparamemp As New List(Of ReportParameter)()
                Dim paramemp As ReportParameter = New ReportParameter("ShowLogo", strShowLogo)
                reportparamemp.Add(paramemp)
                If chk_ShowAttPhoto.Checked Then
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_EmployeeWise_Photo.rdlc"
                Else
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_EmployeeWise.rdlc"
                End If
                ReportViewer1.LocalReport.SetParameters(reportparamemp)
            ElseIf ReportType = "Date Wise" Then
                Dim reportparamemp As New List(Of ReportParameter)()
                Dim paramemp As ReportParameter = New ReportParameter("ShowLogo", strShowLogo)
                reportparamemp.Add(paramemp)
                If chk_ShowAttPhoto.Checked Then
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_DateWise_Photo.rdlc"
                Else
                    ReportViewer1.LocalReport.ReportPath = "Reports/Covid_LogRecords_DateWise.rdlc"
                End If

                ReportViewer1.LocalReport.SetParameters(reportparamemp)
            End If
        Else
            If ReportType = "Device Wise" Then
                ReportViewer1.LocalReport.ReportPath = "Reports/LogRecords_DeviceWise.rdlc"
            ElseIf ReportType = "Employee Wise" Then
                Dim reportparamemp As New List(Of ReportParameter)()
                Dim paramemp As ReportParameter = New ReportParameter("ShowLogo", strShowLogo)
                reportparamemp.Add(paramemp)
                ReportViewer1.LocalReport.ReportPath = "Reports/LogRecords_EmployeeWise.rdlc"
                ReportViewer1.LocalReport.SetParameters(reportparamemp)
            ElseIf ReportType = "Date Wise" Then
                Dim reportparamemp As New List(Of ReportParameter)()
                Dim paramemp As ReportParameter = New ReportParameter("ShowLogo", strShowLogo)
                reportparamemp.Add(paramemp)
                ReportViewer1.LocalReport.ReportPath = "Reports/LogRecords_DateWise.rdlc"
                ReportViewer1.LocalReport.SetParameters(reportparamemp)
            End If
        End If
        ' Only a non-empty table is rendered, and GeneratePDFReport then ends the response;
        ' otherwise the user sees the message on the page.
        If ObjDataset.Tables("LogRecords").Rows.Count > 0 Then
            Call GeneratePDFReport()
        Else
            Call DisplayMessageBox("No LogRecords exists .")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Copies one employee's logs into LogRecords day by day. The source is filtered by the
    ''' employee's EmployeeId, and each day from Fromdate to ToDate gets its own view of logs
    ''' between 00:00 and 23:59:59, sorted by time. Each row gets LogDate as "dd-MMM-yyyy HH:mm" and
    ''' Date set to that day, so a three-day range with two logs on the middle day adds two rows
    ''' stamped with the middle day.
    ''' </summary>
    Public Sub Calculate_Basic_LogReport(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjEmployee As eTimeTrackLiteLibrary.Data.Master.Employee)

        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            Dim dtLogRecords As New DataTable
            dtLogRecords.Columns.Add("EmployeeCode")
            dtLogRecords.Columns.Add("EmployeeName")
            dtLogRecords.Columns.Add("Company")
            dtLogRecords.Columns.Add("Department")
            dtLogRecords.Columns.Add("EmployementType")
            dtLogRecords.Columns.Add("Category")
            dtLogRecords.Columns.Add("LogDate")
            dtLogRecords.Columns.Add("Direction")
            dtLogRecords.Columns.Add("DeviceName")
            dtLogRecords.Columns.Add("Date", System.Type.GetType("System.DateTime"))
            TargetDataset.Tables.Add("LogRecords")
        End If

        Dim objViews As New DataView(SourceDataset.Tables(0), "EmployeeId=" & ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows)
        ' Formatting drops the time, so the loop works on whole days and steps one day at a time
        ' until it passes ToDate's date.
        Dim objDay As Date = Format(Fromdate, "yyyy-MM-dd")
        If objViews.Count > 0 Then
            While objDay <= Format(ToDate, "yyyy-MM-dd")
                ' objViews.ToTable gives a fresh copy each day, so the per-day view filters a
                ' plain table.
                Dim objDeviceTimeLogTable As DataTable = objViews.ToTable
                Dim objDeviceTimeLogViews As New DataView(objDeviceTimeLogTable, "logDate >=#" & objDay.ToString("yyyy-MM-dd") & " 00:00# and logDate <= #" & objDay.ToString("yyyy-MM-dd") & " 23:59:59#", "logDate asc", DataViewRowState.CurrentRows)

                For i As Integer = 0 To objDeviceTimeLogViews.Count - 1
                    Dim objDataRow As DataRow
                    objDataRow = TargetDataset.Tables("LogRecords").NewRow
                    objDataRow("EmployeeCode") = objDeviceTimeLogViews.Item(i).Item("EmployeeCode")
                    objDataRow("EmployeeName") = objDeviceTimeLogViews.Item(i).Item("EmployeeName")
                    objDataRow("Department") = objDeviceTimeLogViews.Item(i).Item("DepartmentSName")
                    objDataRow("Category") = objDeviceTimeLogViews.Item(i).Item("CategorySName")
                    objDataRow("EmployementType") = objDeviceTimeLogViews.Item(i).Item("EmployementType")
                    objDataRow("Company") = objDeviceTimeLogViews.Item(i).Item("CompanySName")
                    objDataRow("LogDate") = CType(objDeviceTimeLogViews.Item(i).Item("LogDate"), Date).ToString("dd-MMM-yyyy HH:mm")
                    objDataRow("DeviceName") = objDeviceTimeLogViews.Item(i).Item("DeviceSName")
                    objDataRow("Direction") = objDeviceTimeLogViews.Item(i).Item("Direction")
                    objDataRow("Date") = CType(objDay, Date).ToString("yyyy-MM-dd")
                    TargetDataset.Tables("LogRecords").Rows.Add(objDataRow)
                Next
                objDay = DateAdd(DateInterval.Day, 1, objDay)
            End While
        End If

    End Sub

    ''' <summary>
    ''' Flattens every source row into LogRecords, then re-sorts by employee code and time. There is
    ''' no per-employee or per-day loop, because the source query already returns only the rows that
    ''' match the filter and date window.
    ''' </summary>
    Public Sub Calculate_Basic_LogReportNew(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails)

        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            Dim dtLogRecords As New DataTable
            dtLogRecords.Columns.Add("EmployeeCode")
            dtLogRecords.Columns.Add("EmployeeName")
            dtLogRecords.Columns.Add("Company")
            dtLogRecords.Columns.Add("Department")
            dtLogRecords.Columns.Add("EmployementType")
            dtLogRecords.Columns.Add("Category")
            dtLogRecords.Columns.Add("LogDate")
            dtLogRecords.Columns.Add("Direction")
            dtLogRecords.Columns.Add("DeviceName")
            dtLogRecords.Columns.Add("Date", System.Type.GetType("System.DateTime"))
            dtLogRecords.Columns.Add("CompanyLogo")
            TargetDataset.Tables.Add("LogRecords")
        End If

        ' LogDate is recreated as a DateTime column so the later sort is chronological; text in
        ' dd-MMM-yyyy form would order by day number before month and year.
        TargetDataset.Tables("LogRecords").Columns.Remove("LogDate")
        TargetDataset.Tables("LogRecords").Columns.Add("LogDate", GetType(System.DateTime))
        For i As Integer = 0 To SourceDataset.Tables(0).Rows.Count - 1
            Dim objDataRow As DataRow
            objDataRow = TargetDataset.Tables("LogRecords").NewRow
            objDataRow("EmployeeCode") = SourceDataset.Tables(0).Rows(i).Item("EmployeeCode")
            objDataRow("EmployeeName") = SourceDataset.Tables(0).Rows(i).Item("EmployeeName")
            objDataRow("Department") = SourceDataset.Tables(0).Rows(i).Item("DepartmentSName")
            objDataRow("Category") = SourceDataset.Tables(0).Rows(i).Item("CategorySName")
            objDataRow("EmployementType") = SourceDataset.Tables(0).Rows(i).Item("EmployementType")
            objDataRow("Company") = SourceDataset.Tables(0).Rows(i).Item("CompanySName")
            ' The value is formatted to whole seconds and then stored in the DateTime column, so
            ' fractional seconds are dropped.
            objDataRow("LogDate") = CDate(SourceDataset.Tables(0).Rows(i).Item("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
            objDataRow("DeviceName") = SourceDataset.Tables(0).Rows(i).Item("DeviceSName")
            objDataRow("Direction") = SourceDataset.Tables(0).Rows(i).Item("Direction")
            Dim buffer As Byte() = Nothing
            Try
                ' IIf evaluates both branches and returns Object. A null logo yields "", which
                ' can't become a Byte array, so the conversion throws and the Catch stores an
                ' empty string. A real logo is stored as Base64 text for the report to show.
                buffer = IIf(IsDBNull(SourceDataset.Tables(0).Rows(i).Item("Logo")), "", SourceDataset.Tables(0).Rows(i).Item("Logo"))

                objDataRow("CompanyLogo") = Convert.ToBase64String(buffer)
            Catch ex As Exception
                buffer = Nothing
                objDataRow("CompanyLogo") = ""
            End Try
            ' Date holds the log's calendar day at midnight, so layouts can group by day.
            objDataRow("Date") = CDate(SourceDataset.Tables(0).Rows(i).Item("logdate")).ToString("yyyy-MM-dd")
            TargetDataset.Tables("LogRecords").Rows.Add(objDataRow)
        Next

        ' Sorting goes through DefaultView: the unsorted table is removed and a sorted copy from
        ' ToTable is added. ToTable copies the source table's name, so the added table is still
        ' called LogRecords. Removing first avoids a duplicate table name in the DataSet.
        Dim objNewDefaultView As DataView = TargetDataset.Tables("LogRecords").DefaultView
        objNewDefaultView.Sort = "EmployeeCode,LogDate Asc"
        TargetDataset.Tables.Remove("LogRecords")
        objNewDefaultView.ToTable.TableName = "LogRecords"
        TargetDataset.Tables.Add(objNewDefaultView.ToTable)
    End Sub

    ''' <summary>
    ''' Covid19 flattening, the same as Calculate_Basic_LogReportNew plus the body temperature in
    ''' Log15, the mask state in Log16 and the employee photo as Base64 in Log14, which are the
    ''' fields the Covid layouts read.
    ''' </summary>
    Public Sub Calculate_Basic_LogReportNew_Covid(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails)

        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            Dim dtLogRecords As New DataTable
            dtLogRecords.Columns.Add("EmployeeCode")
            dtLogRecords.Columns.Add("EmployeeName")
            dtLogRecords.Columns.Add("Company")
            dtLogRecords.Columns.Add("Department")
            dtLogRecords.Columns.Add("EmployementType")
            dtLogRecords.Columns.Add("Category")
            dtLogRecords.Columns.Add("LogDate")
            dtLogRecords.Columns.Add("Direction")
            dtLogRecords.Columns.Add("DeviceName")
            dtLogRecords.Columns.Add("Date", System.Type.GetType("System.DateTime"))
            dtLogRecords.Columns.Add("CompanyLogo")

            dtLogRecords.Columns.Add("Log15")
            dtLogRecords.Columns.Add("Log16")

            TargetDataset.Tables.Add("LogRecords")
        End If

        TargetDataset.Tables("LogRecords").Columns.Remove("LogDate")
        TargetDataset.Tables("LogRecords").Columns.Add("LogDate", GetType(System.DateTime))
        For i As Integer = 0 To SourceDataset.Tables(0).Rows.Count - 1
            Dim objDataRow As DataRow
            objDataRow = TargetDataset.Tables("LogRecords").NewRow
            objDataRow("EmployeeCode") = SourceDataset.Tables(0).Rows(i).Item("EmployeeCode")
            objDataRow("EmployeeName") = SourceDataset.Tables(0).Rows(i).Item("EmployeeName")
            objDataRow("Department") = SourceDataset.Tables(0).Rows(i).Item("DepartmentSName")
            objDataRow("Category") = SourceDataset.Tables(0).Rows(i).Item("CategorySName")
            objDataRow("EmployementType") = SourceDataset.Tables(0).Rows(i).Item("EmployementType")
            objDataRow("Company") = SourceDataset.Tables(0).Rows(i).Item("CompanySName")
            objDataRow("LogDate") = CDate(SourceDataset.Tables(0).Rows(i).Item("LogDate")).ToString("dd-MMM-yyyy HH:mm:ss")
            objDataRow("DeviceName") = SourceDataset.Tables(0).Rows(i).Item("DeviceSName")
            objDataRow("Direction") = SourceDataset.Tables(0).Rows(i).Item("Direction")

            objDataRow("Log15") = SourceDataset.Tables(0).Rows(i).Item("BodyTemperature")
            ' IsMaskOn is 0 for off and -1 for on, matching the filter built in
            ' Generate_LogRecords_Report; any non-zero value gives "True".
            If SourceDataset.Tables(0).Rows(i).Item("IsMaskOn") = 0 Then
                objDataRow("Log16") = "False"
            Else
                objDataRow("Log16") = "True"
            End If

            Dim buffer14 As Byte() = Nothing
            Try
                ' Uses the same null handling as the logo: a null image throws on conversion and
                ' Log14 gets an empty string, so the photo layouts show no picture.
                buffer14 = IIf(IsDBNull(SourceDataset.Tables(0).Rows(i).Item("EmployeeImage")), "", SourceDataset.Tables(0).Rows(i).Item("EmployeeImage"))
                objDataRow("Log14") = Convert.ToBase64String(buffer14)
            Catch ex As Exception
                buffer14 = Nothing
                objDataRow("Log14") = ""
            End Try

            Dim buffer As Byte() = Nothing
            Try
                buffer = IIf(IsDBNull(SourceDataset.Tables(0).Rows(i).Item("Logo")), "", SourceDataset.Tables(0).Rows(i).Item("Logo"))
                objDataRow("CompanyLogo") = Convert.ToBase64String(buffer)
            Catch ex As Exception
                buffer = Nothing
                objDataRow("CompanyLogo") = ""
            End Try
            objDataRow("Date") = CDate(SourceDataset.Tables(0).Rows(i).Item("logdate")).ToString("yyyy-MM-dd")
            TargetDataset.Tables("LogRecords").Rows.Add(objDataRow)
        Next

        Dim objNewDefaultView As DataView = TargetDataset.Tables("LogRecords").DefaultView
        objNewDefaultView.Sort = "EmployeeCode,LogDate Asc"
        TargetDataset.Tables.Remove("LogRecords")
        objNewDefaultView.ToTable.TableName = "LogRecords"
        TargetDataset.Tables.Add(objNewDefaultView.ToTable)
    End Sub

    ''' <summary>
    ''' Appends " and LogDate &gt;= #From 00:00# and LogDate &lt;= #To 23:59:59# ", so each end day
    ''' is covered in full. The leading " and " needs a preceding condition, and GetFilterExpression
    ''' always ends with "EmployeeId&gt;0". The From-after-To message does not stop the append; the
    ''' click handler already rejects that order.
    ''' </summary>
    Private Sub DateWiseFilterExpression(ByVal FromDate As String, ByVal ToDate As String, ByRef FilterExpression As String)
        If CDate(FromDate).ToString("yyyy-MM-dd") > CDate(ToDate).ToString("yyyy-MM-dd") Then
            DisplayMessageBox("FromDate should Be less than ToDate")
        End If
        FilterExpression = FilterExpression & " and LogDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " 00:00# and "
        FilterExpression = FilterExpression & "LogDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " 23:59:59# "
    End Sub

    ''' <summary>
    ''' Time-window variant for the count report that keeps the hour and minute of both ends. A
    ''' start of 08:00 and an end of 17:30 on one day give LogDate &gt;=#day 08:00# and LogDate
    ''' &lt;=#day 17:30#.
    ''' </summary>
    Private Sub DateWiseFilterExpression1(ByVal FromDate As String, ByVal ToDate As String, ByRef FilterExpression As String)
        If CDate(FromDate).ToString("yyyy-MM-dd") > CDate(ToDate).ToString("yyyy-MM-dd") Then
            DisplayMessageBox("FromDate should Be less than ToDate")
        End If
        FilterExpression = FilterExpression & " and LogDate >=#" & CDate(FromDate).ToString("yyyy-MM-dd HH:mm") & "# and "
        FilterExpression = FilterExpression & "LogDate <=#" & CDate(ToDate).ToString("yyyy-MM-dd HH:mm") & "# "
    End Sub

    ''' <summary>
    ''' Adds the single header row the layouts read. When ReportDetails has no columns, the six
    ''' column names are copied from a throwaway table. The ReportName parameter shadows the page
    ''' field, while ReportType is still the page field. Random Check gets no name, the count report
    ''' gets its name with times on both ends, and every other report gets "name (type)".
    ''' </summary>
    Private Sub GetReportDetails(ByRef TargetDataset As AttendanceDetails, ByVal FromDate As String, ByVal ToDate As String, ByVal ReportName As String)
        If TargetDataset.Tables("ReportDetails").Columns.Count = 0 Then
            Dim dtDaywiseAttCalculation As New DataTable
            dtDaywiseAttCalculation.Columns.Add("ReportName")
            dtDaywiseAttCalculation.Columns.Add("FromDate")
            dtDaywiseAttCalculation.Columns.Add("ToDate")
            dtDaywiseAttCalculation.Columns.Add("PrintDate")
            dtDaywiseAttCalculation.Columns.Add("UserName")
            dtDaywiseAttCalculation.Columns.Add("UserRole")
            dtDaywiseAttCalculation.TableName = "AttendanceDetails_ReportDetails"
            For Each col As DataColumn In dtDaywiseAttCalculation.Columns
                TargetDataset.Tables("ReportDetails").Columns.Add(col.ColumnName)
            Next
        End If
        Dim objDataRow As DataRow
        objDataRow = TargetDataset.Tables("ReportDetails").NewRow
        ' Dates default to "MMM dd yyyy"; the count branch below overwrites them with date and
        ' time.
        objDataRow("FromDate") = CDate(FromDate).ToString("MMM dd yyyy")
        objDataRow("ToDate") = CDate(ToDate).ToString("MMM dd yyyy")
        If ReportName = "Random Check Report" Then
        ElseIf ReportName = "Device Logs Count Report" Then
            objDataRow("ReportName") = ReportName
            objDataRow("FromDate") = CDate(FromDate).ToString("yyyy-MM-dd HH:mm")
            objDataRow("ToDate") = CDate(ToDate).ToString("yyyy-MM-dd HH:mm")
        Else
            If ReportType = "" Then
                objDataRow("ReportName") = ReportName
            Else
                objDataRow("ReportName") = ReportName & " (" & ReportType & ")"
            End If
        End If

        ' The print time and the session user's login and role identify who ran the report.
        objDataRow("PrintDate") = Now.ToString("MMM dd yyyy HH:mm")
        objDataRow("UserName") = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).Login
        objDataRow("UserRole") = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).RoleName
        TargetDataset.Tables("ReportDetails").Rows.Add(objDataRow)
    End Sub

    ''' <summary>
    ''' Resolves which report to build, validates the dates, builds the filter and calls the
    ''' matching generate method. ReportName and ReportType must be set first, because
    ''' GetReportDetails and both generate methods read them.
    ''' </summary>
    Protected Sub btn_GenerateReport_Click(sender As Object, e As EventArgs) Handles btn_GenerateReport.Click
        ' Covid19 uses the query value as its name, so later checks can match it, and the count
        ' report uses the query value for both fields. Any other value takes the window title, and
        ' a missing query value throws so the Catch also falls back to the title.
        Try
            If Request.QueryString("ReportName").ToString() = "Covid19" Then
                ReportName = Request.QueryString("ReportName").ToString
                ReportType = drp_ReportType.SelectedValue

            ElseIf Request.QueryString("ReportName").ToString <> "Device Logs Count Report" Then
                ReportName = ReportProtoType.Title
                ReportType = drp_ReportType.SelectedValue
            ElseIf Request.QueryString("ReportName").ToString = "Device Logs Count Report" Then
                ReportName = Request.QueryString("ReportName").ToString
                ReportType = Request.QueryString("ReportName").ToString
            End If
        Catch ex As Exception
            ReportName = ReportProtoType.Title
            ReportType = drp_ReportType.SelectedValue
        End Try

        Dim FilterExpression As String = ""
        Dim DeviceFilterExpression As String = ""
        Dim objEmployeeList As New ArrayList
        objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim FromDate As String
        Dim ToDate As String
        Dim TFrom As String
        Dim TTo As String
        Dim objDevice As DataView
        If ReportName <> "Device Logs Count Report" Then
            ' Text forms the displayed date, and Value forms the strings checked with ValidateTime
            ' before the CDate comparison.
            FromDate = (Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text)
            ToDate = (Drp_ToDateYYYY.SelectedItem.Text & "-" & Drp_ToDateMM.SelectedItem.Text & "-" & Drp_ToDateDD.SelectedItem.Text)
            TFrom = (Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value)
            TTo = (Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value)
            If Not eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(TFrom) Then
                Call DisplayMessageBox("Invalid From Date.")
                Exit Sub
            ElseIf Not eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(TTo) Then
                Call DisplayMessageBox("Invalid To Date.")
                Exit Sub
            ElseIf CDate(TFrom) > CDate(TTo) Then
                Call DisplayMessageBox("To Date  must be Greater than From Date.")
                Exit Sub
            Else
                ' From starts at 00:00:00 and To ends at 23:59:59, so both end days are included
                ' in full; the # signs delimit date literals inside filter expressions.
                FromDate = CDate(Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text).ToString("yyyy-MM-dd") & " 00:00:00"
                ToDate = CDate(Drp_ToDateYYYY.SelectedItem.Text & "-" & Drp_ToDateMM.SelectedItem.Text & "-" & Drp_ToDateDD.SelectedItem.Text).ToString("yyyy-MM-dd") & " 23:59:59"

                FromDate = "#" & FromDate & "#"
                ToDate = "#" & ToDate & "#"
            End If
        Else
            ' The count report covers a single day: both ends use the From date, and only the hour
            ' and minute pickers differ.
            FromDate = (Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text)
            ToDate = (Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text)
            TFrom = (Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value)
            TTo = (Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value)

            ' Joins the date, a space, the hour, a colon and the minute; start hour "08" and
            ' minute "05" give "yyyy-MM-dd 08:05".
            Dim arrDateTimes As String() = New String(4) {CDate(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value).ToString("yyyy-MM-dd"), " ", drp_StartHour.SelectedValue, ":", drp_StartMinuts.SelectedValue}
            FromDate = String.Join("", arrDateTimes)

            arrDateTimes = New String(4) {CDate(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value).ToString("yyyy-MM-dd"), " ", drp_EndHour.SelectedValue, ":", drp_EndMinuts.SelectedValue}
            ToDate = String.Join("", arrDateTimes)

            ' Here TFrom and TTo are built from the same From date.
            If Not eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(TFrom) Then
                Call DisplayMessageBox("Invalid From Date.")
                Exit Sub
            ElseIf Not eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateTime(TTo) Then
                Call DisplayMessageBox("Invalid To Date.")
                Exit Sub
            ElseIf CDate(TFrom) > CDate(TTo) Then
                Call DisplayMessageBox("To Date  must be Greater than From Date.")
                Exit Sub
            End If

            FromDate = "#" & FromDate & "#"
            ToDate = "#" & ToDate & "#"

        End If

        objDevice = New DataView
        ' GetFilterExpression shows its own message and returns False when the selection is
        ' unusable, and the handler then stops. Otherwise employees are fetched under the user's
        ' company access. For every report except the count report, an error or an empty result
        ' stops here with a message.
        If GetFilterExpression(FilterExpression) Then
            Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsInArraylist(CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, FilterExpression, objEmployeeList, objError, Nothing)
            If ReportName <> "Device Logs Count Report" Then
                If objError.Message = "" Then
                    If Not (objEmployeeList.Count > 0) Then
                        DisplayMessageBox("No Record Found")
                        Exit Sub
                    End If
                Else
                    DisplayMessageBox(objError.Message)
                    Exit Sub
                End If
            End If

            ' Selected device ids are joined by commas with the last comma cut, so devices 3 and 7
            ' give " DeviceId In(3,7) and ". The trailing " and " joins onto the employee filter.
            If chk_FilterDevice.Checked Then
                If Lst_FilterDevice.Rows <> 0 Then
                    Dim strDeviceIdList As String = ""
                    Dim i As Integer = 0
                    For Each Item As ListItem In Lst_FilterDevice.Items
                        If Item.Selected Then
                            strDeviceIdList = strDeviceIdList & Item.Value & ","
                        End If
                    Next
                    If strDeviceIdList <> "" Then
                        strDeviceIdList = strDeviceIdList.Substring(0, strDeviceIdList.Length - 1)
                        DeviceFilterExpression = DeviceFilterExpression & " DeviceId In(" & strDeviceIdList & ") and "
                    Else
                        Call DisplayMessageBox("Please select Atleast One Device.")
                        Exit Sub
                    End If
                Else
                    Call DisplayMessageBox("Please select Atleast One Device.")
                    Exit Sub
                End If
            Else
                ' Without an explicit device filter, Covid19 still restricts to every device
                ' LoadDevice listed, which are the temperature devices; other reports then include
                ' all devices.
                Dim CovidVal As Boolean = False
                Try
                    If Request.QueryString("ReportName").ToString() = "Covid19" Then
                        CovidVal = True
                    End If
                Catch ex As Exception
                End Try

                If CovidVal Then
                    If Lst_FilterDevice.Items.Count <> 0 Then
                        Dim strDeviceIdList As String = ""
                        Dim i As Integer = 0
                        For Each Item As ListItem In Lst_FilterDevice.Items
                            strDeviceIdList = strDeviceIdList & Item.Value & ","
                        Next
                        If strDeviceIdList <> "" Then
                            strDeviceIdList = strDeviceIdList.Substring(0, strDeviceIdList.Length - 1)
                            DeviceFilterExpression = DeviceFilterExpression & " DeviceId In(" & strDeviceIdList & ") and "
                        Else
                            Call DisplayMessageBox("Please select Atleast One Device.")
                            Exit Sub
                        End If
                    Else
                        Call DisplayMessageBox("No temperature device found.")
                        Exit Sub
                    End If
                End If
            End If

            ' The device clause comes first and the employee clause after, as in " DeviceId
            ' In(3,7) and  CompanyId In(1) and  EmployeeId>0".
            FilterExpression = DeviceFilterExpression & FilterExpression
            objDevice = New DataView
            ' Closing the device clause with " DeviceId>0" gives the device rows the count report
            ' loops over; with no device filter, that is every device.
            DeviceFilterExpression = DeviceFilterExpression & " DeviceId>0"
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceDetails(objDevice, objError, "", DeviceFilterExpression)
        Else
            Exit Sub
        End If

        ' Random Check and the ordinary reports share Generate_LogRecords_Report, which branches
        ' on ReportName itself.
        If ReportName = "Random Check Report" Then
            Call Generate_LogRecords_Report(FromDate, ToDate, FilterExpression, objEmployeeList)
        ElseIf ReportName = "Device Logs Count Report" Then
            Call Generate_LogCount_Report(FromDate, ToDate, FilterExpression, objDevice, ReportName)
        Else
            Call Generate_LogRecords_Report(FromDate, ToDate, FilterExpression, objEmployeeList)
        End If
    End Sub

    ''' <summary>
    ''' Builds the employee part of the filter from the form and returns it by reference. Each
    ''' clause ends in " and ", and the expression always closes with "EmployeeId&gt;0", so callers
    ''' can append more " and ..." clauses. It shows a message and returns False when a department
    ''' or company filter is on but no usable selection is made.
    ''' </summary>
    Private Function GetFilterExpression(ByRef FilterExpression As String) As Boolean
        FilterExpression = ""
        If chk_FilterEmployee.Checked Then
            ' Exact matches use =, and otherwise Like with % on both sides. Single quotes are
            ' doubled so a quote typed into a code or name stays inside the string literal.
            If chk_Exact.Checked Then
                If txt_EmployeeCode.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeCode='" & txt_EmployeeCode.Text.Replace("'", "''") & "' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName='" & txt_EmployeeName.Text.Replace("'", "''") & "' and "
                End If
            Else
                If txt_EmployeeCode.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeCode Like '%" & txt_EmployeeCode.Text.Replace("'", "''") & "%' and "
                End If
                If txt_EmployeeName.Text <> "" Then
                    FilterExpression = FilterExpression & " EmployeeName Like '%" & txt_EmployeeName.Text.Replace("'", "''") & "%' and "
                End If
            End If
            ' The "All" sentinel from the load helpers means no clause; any other value adds a
            ' Like match on the selected text.
            If Not drp_EmployeeDesignation.SelectedValue = "All" Then
                FilterExpression = FilterExpression & " Designation Like '%" & drp_EmployeeDesignation.Text.Replace("'", "''") & "%' and "
            End If
            If Not drp_EmployeeLocation.SelectedValue = "All" Then
                FilterExpression = FilterExpression & " Location Like '%" & drp_EmployeeLocation.Text.Replace("'", "''") & "%' and "
            End If
            If Not drp_EmployeeType.SelectedValue = "All" Then
                FilterExpression = FilterExpression & " EmployementType Like '%" & drp_EmployeeType.Text.Replace("'", "''") & "%' and "
            End If
            ' "0" is the Id of the "All" entry that LoadCategory seeds; any other Id becomes an
            ' exact CategoryId clause.
            If Not drp_EmployeeCategory.SelectedValue = "0" Then
                FilterExpression = FilterExpression & " CategoryId=" & drp_EmployeeCategory.SelectedValue & " and "
            End If
        End If
        If chk_FilterDepartment.Checked Then
            If Lst_FilterDepartment.Rows <> 0 Then
                Dim strDepartmentIdList As String = ""
                For Each Item As ListItem In Lst_FilterDepartment.Items
                    If Item.Selected Then
                        strDepartmentIdList = strDepartmentIdList & Item.Value & ","
                    End If
                Next
                ' With the Select All radio checked, no DepartmentId clause is added, so every
                ' department is included; otherwise at least one selected department is required.
                If Not rdo_SelectAllDepartment.Checked Then
                    If strDepartmentIdList <> "" Then
                        strDepartmentIdList = strDepartmentIdList.Substring(0, strDepartmentIdList.Length - 1)
                        FilterExpression = FilterExpression & " DepartmentId In(" & strDepartmentIdList & ") and "
                    Else
                        Call DisplayMessageBox("Please select Atleast One Department.")
                        Return False
                    End If
                End If
            End If
        End If
        If chk_FilterCompany.Checked Then
            If Lst_FilterCompany.Rows <> 0 Then
                Dim strCompanyIdList As String = ""
                Dim i As Integer = 0
                For Each Item As ListItem In Lst_FilterCompany.Items
                    If Item.Selected Then
                        strCompanyIdList = strCompanyIdList & Item.Value & ","
                    End If
                Next
                ' Companies follow the same rule as departments.
                If Not rdo_SelectAllCompany.Checked Then
                    If strCompanyIdList <> "" Then
                        strCompanyIdList = strCompanyIdList.Substring(0, strCompanyIdList.Length - 1)
                        FilterExpression = FilterExpression & " CompanyId In(" & strCompanyIdList & ") and "
                    Else
                        Call DisplayMessageBox("Please select Atleast One Company.")
                        Return False
                    End If
                End If
            Else
                Call DisplayMessageBox("Please select Atleast One Company.")
                Return False
            End If
        End If
        ' This closing clause absorbs the trailing " and " of whatever came before; with no
        ' filters at all, the expression is just " EmployeeId>0".
        FilterExpression = FilterExpression & " EmployeeId>0"
        Return True
    End Function

    ''' <summary>
    ''' Builds the device log count report. It applies the time window, fetches the logs once and
    ''' adds one row per device in objDeviceList through Calculate_LogCountReport. It then renders
    ''' DeviceLogsCount.rdlc, with the file named after the query value. FromDate and ToDate arrive
    ''' wrapped in #, and CDate is applied to them for both the filter text and the per-device call.
    ''' </summary>
    Public Sub Generate_LogCount_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal objDeviceList As DataView, ByVal ReportName As String)
        Dim i As Integer = 0
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
        Dim ObjDataset As New AttendanceDetails
        Dim ObjEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee

        ' drp_ReportType is hidden for this report but still holds its selected item; the count
        ' branch of GetReportDetails does not read ReportType.
        ReportType = drp_ReportType.SelectedItem.Text
        Call DateWiseFilterExpression1(FromDate, ToDate, FilterExpression)
        Call eTimeTrackLiteLibrary.Manage.ReportManagement.GetEmployeeLogDetailsByDatasset(ObjSourceDataset, FilterExpression, objError, FromDate, ToDate, " Asc")

        ' No tables means the query returned nothing at all; a table with no rows still continues
        ' and ends at the "No LogRecords" message.
        If ObjSourceDataset.Tables.Count = 0 Then
            Call DisplayMessageBox("No Record Exists.")
        Else
            ' objDeviceList.ToTable builds a new copy on each test and in each call; the index i
            ' walks its rows in order.
            While i < objDeviceList.ToTable.Rows.Count
                Call Calculate_LogCountReport(ObjSourceDataset, ObjDataset, CDate(FromDate), CDate(ToDate), objDeviceList, i)
                i = i + 1
            End While

            Call GetReportDetails(ObjDataset, FromDate, ToDate, ReportName)

            Dim reportdatasource_company As New Microsoft.Reporting.WebForms.ReportDataSource
            reportdatasource_company.Name = "AttendanceDetails_LogRecords"
            reportdatasource_company.Value = ObjDataset.Tables("LogRecords")

            Dim reportdatasource_ReportDetails As New Microsoft.Reporting.WebForms.ReportDataSource
            reportdatasource_ReportDetails.Name = "AttendanceDetails_ReportDetails"
            reportdatasource_ReportDetails.Value = ObjDataset.Tables("ReportDetails")
            ReportViewer1 = New Microsoft.Reporting.WebForms.ReportViewer
            ReportViewer1.LocalReport.EnableExternalImages = True
            ReportViewer1.LocalReport.DataSources.Clear()
            ReportViewer1.LocalReport.DataSources.Add(reportdatasource_company)
            ReportViewer1.LocalReport.DataSources.Add(reportdatasource_ReportDetails)
            ReportViewer1.LocalReport.ReportPath = "Reports/DeviceLogsCount.rdlc"
            If ObjDataset.Tables("LogRecords").Rows.Count > 0 Then
                Call GeneratePDFReport1()
            Else
                Call DisplayMessageBox("No LogRecords exists .")
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one summary row for the device at RowIndex. The source logs are filtered by that
    ''' DeviceId and sorted by time, and if any exist the row gets the device's full name, the log
    ''' count in Log1 and the first log's date. Devices without logs in the window add no row; a
    ''' device with 42 logs gives Log1 "42" and the date of its earliest log.
    ''' </summary>
    Public Sub Calculate_LogCountReport(ByVal SourceDataset As DataSet, ByRef TargetDataset As AttendanceDetails, ByVal Fromdate As Date, ByVal ToDate As Date, ByVal ObjDevice As DataView, ByVal RowIndex As Integer)
        If TargetDataset.Tables("LogRecords").Columns.Count = 0 Then
            Dim dtLogRecords As New DataTable
            dtLogRecords.Columns.Add("DeviceName")
            dtLogRecords.Columns.Add("LogDate")
            dtLogRecords.Columns.Add("Log1")

            TargetDataset.Tables.Add("LogRecords")
        End If

        Dim objViews As New DataView(SourceDataset.Tables(0), "DeviceId=" & ObjDevice.ToTable.Rows(RowIndex).Item("DeviceId"), "LogDate Asc", DataViewRowState.CurrentRows)
        Dim objDay As Date = Format(Fromdate, "yyyy-MM-dd")

        Dim objDataRow As DataRow
        Dim DataRowAdd As Boolean = False
        objDataRow = TargetDataset.Tables("LogRecords").NewRow
        If objViews.Count > 0 Then
            Dim i As Integer = 0
            Dim SLogCount As Integer = 0
            DataRowAdd = True
            objDataRow("DeviceName") = objViews.Item(i).Item("DeviceFName")
            objDataRow("Log1") = objViews.Count.ToString
            objDataRow("LogDate") = CType(objViews.Item(i).Item("LogDate"), Date).ToString("dd-MMM-yyyy")
        End If
        If DataRowAdd Then
            TargetDataset.Tables("LogRecords").Rows.Add(objDataRow)
        End If
    End Sub

    ''' <summary>
    ''' Hides the logo option for Device Wise, whose non-Covid layout is set up without the ShowLogo
    ''' parameter, and shows it for the other types.
    ''' </summary>
    Protected Sub drp_ReportType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles drp_ReportType.SelectedIndexChanged
        If drp_ReportType.SelectedValue = "Device Wise" Then
            chk_ShowCompanyLogo.Visible = False
        Else
            chk_ShowCompanyLogo.Visible = True
        End If
    End Sub
End Class
