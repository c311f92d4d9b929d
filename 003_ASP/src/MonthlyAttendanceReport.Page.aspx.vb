' Lets a signed-in user choose a monthly attendance report, its date range and employee filters,
' then builds it. Page_Load runs the session, license and permission checks before filling the
' filter controls on first load. It also sets ReportProtoType.Title from the ReportName query
' string, and that title picks the date-input mode. btn_GenerateReport_Click reads the title to
' turn either the day/month/year dropdowns or the month/year pickers into a range. It then loads
' the filtered employees, calculates attendance and passes everything to
' Generate_Monthly_Status_Report.
Imports System.Data
Imports System.Collections.Generic

Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.DataAccess
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Manage

Partial Public Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Shared dictWeekList As New System.Collections.Generic.Dictionary(Of String, String)


#Region "Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session token must match the AuthToken cookie; a missing token on either side or a
        ' mismatch sends the user to logout, and Response.Redirect ends the response there.
        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If


        'Check wether User Has logined or Not.If not then redirect to login page.
        If Session("LoginUser") Is Nothing Then
            ' The script changes the parent window's location rather than this page's, so a page
            ' shown inside a frame takes the whole window back to the start page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
            Exit Sub
        End If

        ' The setup below runs only on the first request; on postbacks the controls keep the
        ' values the user chose.
        If IsPostBack = False Then
            NumberOfWeeksinMonth = 0
            trCustomCSV.Visible = False
            lblLateEarlyGraceValue.Visible = False
            txt_LateEarlyGraceValue.Visible = False
            lbl_LateEarlyDescription.Visible = False
            ' Licence and permission checks come before any list is filled, so a redirected user
            ' never triggers the data loads.
            CheckLicenseKeyLimit()
            CheckPermission()
            LoadDateInFromDateDrp()
            LoadDateInToDateDrp()
            LoadReportType(drp_ReportType)
            drp_ReportType.Text = "Basic Report"
            LoadCompany()
            LoadDepartment()
            LoadCategory()
            LoadEmployeeType()
            LoadDesignation()
            LoadLocation()
            LoadNoOfDigit()
            LoadMonthYearForReport()
            ' This must follow LoadDateInFromDateDrp and LoadDateInToDateDrp, because a value can
            ' be selected only once it is among the dropdown items.
            Drp_FromDateDD.SelectedValue = Now.Date.Day
            Drp_FromDateMM.SelectedValue = Now.Date.Month
            Drp_FromDateYYYY.SelectedValue = Now.Date.Year
            Drp_ToDateDD.SelectedValue = Now.Date.Day
            Drp_ToDateMM.SelectedValue = Now.Date.Month
            Drp_ToDateYYYY.SelectedValue = Now.Date.Year
            drp_NoofDigit.Text = "0"

            ' Change Window title For dodging query string ( Only for Monthly Detail Report and Monthly Form13 Reporty)
            ReportProtoType.Title = "Monthly Status Report"
            SetDateForMonthlyAttendanceReport()
            hiddenCustomReport.Value = ""
            ' ReportName switches the page into a special mode; the title set in each branch is
            ' what btn_GenerateReport_Click tests later.
            If Request.QueryString("ReportName") IsNot Nothing Then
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
                If Request.QueryString("ReportName").ToString = "LateEarly Muster Detail" Then
                    drp_ReportType.Text = "Late+Early Muster Detail"
                ElseIf Request.QueryString("ReportName").ToString = "Form13 Report" Then

                    drp_ReportType.Text = "Form13 Report"
                    ReportProtoType.Title = "Monthly Form 13 Status Report"
                    ' changing ui for Form13 report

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
                ElseIf Request.QueryString("ReportName").ToString = "Monthly CSV Export" Then
                    ' CSV export locks the report type so it cannot be changed, and it marks the
                    ' page as a custom export through the hidden field.
                    trReportFormatType.Disabled = True
                    ReportProtoType.Title = "Monthly CSV Export"
                    drp_ReportType.Text = "Custom CSV Export"
                    drp_ReportType.Enabled = False
                    hiddenCustomReport.Value = "CustomCSVExport"
                    ReportType = "Monthly CSV Export"
                    trCustomCSV.Visible = True
                Else
                    ' Any other ReportName selects the report-type item whose value matches the
                    ' query text.
                    drp_ReportType.Text = Request.QueryString("ReportName").ToString()
                End If

            End If

            ' Visibility tweaks depend on the final report type, so they run after the query
            ' string has been applied.
            If drp_ReportType.Text = "Monthly Sheet Designation" Then
                Label2.Visible = False
                chk_ShowCompanyLogo.Visible = False
            End If

            If drp_ReportType.Text = "CSV Export" Then
                chk_ShowCompanyLogo.Visible = False
            End If

            If drp_ReportType.Text = "Monthly Late Arrival Early Departure Report" Then
                lblLateEarlyGraceValue.Visible = True
                txt_LateEarlyGraceValue.Visible = True
                lbl_LateEarlyDescription.Visible = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Redirects to the violation page when the licence state or the counts exceed what the stored
    ''' MasterSettings allow.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()
        Dim EmployeeCount As Integer = 0
        Dim DeviceCount As Integer = 0
        Dim objError As New Data.Common.ErrorObj

        EmployeeManagement.getEmployeeAndDeviceCount(EmployeeCount, DeviceCount, objError)
        ' Neither valid nor trial: the expiry date is checked, and the trial limits of 5 devices
        ' and 200 employees still apply.
        If Not CType(Session("MasterSettings"), Admin.MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), Admin.MasterSettings).IsTrialLicense Then
            Dim ExpDate As DateTime = CDate(CType(Session("MasterSettings"), Admin.MasterSettings).ExpiryDate)
            ' Both sides are in yyyy-MM-dd form, so comparing them as strings gives the same order
            ' as comparing the dates.
            If ExpDate.ToString("yyyy-MM-dd") < DateAndTime.Now.ToString("yyyy-MM-dd") Or DeviceCount > 5 Or EmployeeCount > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Not CType(Session("MasterSettings"), Admin.MasterSettings).IsValidLicense And CType(Session("MasterSettings"), Admin.MasterSettings).IsTrialLicense Then
            If DeviceCount > 5 Or EmployeeCount > 200 Then 'for Trial
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            ' When the device count is 990 or more, neither count is compared against the licensed
            ' limits.
            If DeviceCount < 990 Then
                If DeviceCount > CType(Session("MasterSettings"), Admin.MasterSettings).LDevices Or EmployeeCount > CType(Session("MasterSettings"), Admin.MasterSettings).LEmployees Then
                    Response.Redirect("~/LicenseKeyViolation.aspx")
                End If
            End If
        End If
    End Sub

    Public Sub CheckPermission()
        ' Only users whose permission list contains GenerateReports stay on this page.
        If CType(Session("LoginUser"), Admin.User).PermissionNameList.Contains("GenerateReports") = False Then
            Response.Redirect("~/UserPermissions.aspx")
        End If
    End Sub
#End Region

    Protected Sub btn_GenerateReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_GenerateReport.Click
        Dim FromDateStr As String = ""
        Dim ToDateStr As String = ""
        Dim strFromDate As String = ""
        Dim strToDate As String = ""
        Dim strExpression As String = ""

        Dim alDetailReportRecords As New ArrayList

        ' Get date string for Monthly Detail Report
        If ReportProtoType.Title = "Monthly Status Report" Or ReportProtoType.Title = "Monthly CSV Export" Then
            ' The strings are built from raw dropdown values as year-month-day and validated
            ' before any CDate call.
            strFromDate = Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value
            strToDate = Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value
            ' Check From Date Is greater than To Date Or Not
            If Not CommonFunctions.ValidateTime(strFromDate) Then
                DisplayMessageBox("Invalid From Date.")
                Exit Sub
            End If
            If Not CommonFunctions.ValidateTime(strToDate) Then
                DisplayMessageBox("Invalid To Date.")
                Exit Sub
            End If

            If CDate(strFromDate) > CDate(strToDate) Then
                DisplayMessageBox("To Date  must be Greater than From Date.")
                Exit Sub
            End If

            ' DateDiff counts day boundaries, so day 1 to day 31 gives 30 and is allowed, while a
            ' 32-day span gives 31 and is rejected.
            If DateDiff(DateInterval.Day, CDate(strFromDate), CDate(strToDate)) > 30 Then
                DisplayMessageBox("This Report Can be generated only for a max of 31 days.")
                Exit Sub
            End If

            ' The range is widened to run from the start of the first day to the last second of
            ' the final day.
            FromDateStr = CDate(Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") & " 00:00:00"
            ToDateStr = CDate(Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value).ToString("yyyy-MM-dd") & " 23:59:59"
            ' An end date after today is cut back to today's date.
            If CDate(ToDateStr) > CDate(Now.ToString("yyyy-MM-dd")) Then
                ToDateStr = CDate(Now.ToString("yyyy-MM-dd"))
            End If
            ' The strings are wrapped in # delimiters before they go to calculateAttendance and
            ' the report generator.
            FromDateStr = "#" & FromDateStr & "#"
            ToDateStr = "#" & ToDateStr & "#"

            ReportType = drp_ReportType.Text


        ElseIf ReportProtoType.Title = "Monthly Form 13 Status Report" Then
            ' Form13 takes the first day of the chosen month; the end is one month later minus a
            ' day, so February of a leap year ends on the 29th.
            FromDateStr = CDate(drp_SelectYrear.SelectedValue & "-" & drp_SelectMonth.SelectedValue & "-1")
            ToDateStr = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(FromDateStr))).ToString("yyyy-MM-dd")
            ReportType = drp_ReportType.Text

        End If

        ' A fresh error object is used, and an empty Message after each call is treated as
        ' success.
        objError = New Data.Common.ErrorObj
        ' Get  Filter Expression(String) From Liked After Key Value Pair Selection of User 
        If GetFilterExpressionForEmployeeArrayList(strExpression) = True Then
            'Get all Employee List Of Selected Company , Selected Filter And Selected Employee List Into a Arraylist 
            EmployeeManagement.GetEmployeeDetailsInArraylist(CType(Session("LoginUser"), Admin.User).CompanyIdList, CType(Session("LoginUser"), Admin.User).AccessInvisible, strExpression, alDetailReportRecords, objError, Nothing)
            If objError.Message = "" Then
                If alDetailReportRecords.Count > 0 Then
                    ' Get Distinct Employee List Of Selected Company , Selected Filter And Selected Employee List into a DataTable 
                    If ReportType = "Monthly Sheet Designation" Then
                        ' Only the designation sheet needs the employees grouped by designation in
                        ' dtDistinctResult.
                        EmployeeManagement.GetEmployeesDesignationGroupwise(CType(Session("LoginUser"), Admin.User).CompanyIdList, CType(Session("LoginUser"), Admin.User).AccessInvisible, strExpression, dtDistinctResult, objError)
                    End If
                    If objError.Message = "" Then
                        ' Function that Calculate Attendeance For Selected Employee Range.
                        calculateAttendance(CDate(FromDateStr), CDate(ToDateStr), strExpression)

                    Else
                        DisplayMessageBox(objError.Message)
                        Exit Sub
                    End If
                Else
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
        ' Reached only when filtering, loading and calculation all succeeded, since every failing
        ' branch above exits first.
        Generate_Monthly_Status_Report(strExpression, FromDateStr, ToDateStr, alDetailReportRecords)

    End Sub

End Class
