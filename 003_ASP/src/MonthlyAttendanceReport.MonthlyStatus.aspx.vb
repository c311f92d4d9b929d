' Builds monthly attendance reports from a filter, a date range and a list of employees. The
' page-level ObjSourceDataset is loaded first; the two CSV types then go straight to an Excel
' export, and every other type runs one calculation per employee, chosen by ReportType. Each
' calculation writes into a single AttendanceDetails dataset. Its four tables are bound to a new
' ReportViewer, an RDLC layout and its parameters are picked from the report title and type, and a
' PDF is produced only when employee rows exist. The page members ReportType, dtDistinctResult,
' NumberOfWeeksinMonth and ReportViewer1 are shared with the called methods.
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Reporting.WebForms
Imports System.Data.SqlClient
Imports eTimeTrackLite.DataAccess
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.BaseClasses
Imports eTimeTrackLiteLibrary.Utilities
Imports ClosedXML.Excel

Partial Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Monthly Status report"
#Region "Monthly Status Report[Page Methods]"
   


#Region "Monthly Status Report[Not Page Methods]"


    ''' <summary>
    ''' FromDate and ToDate arrive as strings and are converted with CDate at each use. The result
    ''' is an export, a PDF or a message box; nothing is returned to the caller.
    ''' </summary>
    Private Sub Generate_Monthly_Status_Report(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByVal objEmployeeList As ArrayList)


        ' Kept as the text "Y" or "N" because it is passed as the ShowLogo report parameter to
        ' most of the layouts chosen below.
        Dim ShowLogo As String = "N"
        If chk_ShowCompanyLogo.Checked = True Then
            ShowLogo = "Y"
        End If

        Dim oEmp As Employee = New Employee()
        Dim EmployeeCodeList As ArrayList = New ArrayList()

        ' The same instance goes to every calculation call and then to getAttendanceDates and
        ' GetReportDetails, so the rows for all employees collect in one dataset.
        Dim objAttendanceDtls As AttendanceDetails = New AttendanceDetails()
        Dim count As Integer = 0
        Dim ErrorObject As New ErrorObj()

        Dim Reportname As String

        ' The title decides later whether any layout is assigned: only "Monthly Status Report" and
        ' "Monthly Form 13 Status Report" reach the branches that set a ReportPath.
        Reportname = ReportProtoType.Title

        ' DateDiff counts day boundaries, so the start day is not included: 1 June to 30 June
        ' gives 29, not 30. The calculations receive this value together with FromDate.
        Dim DateCount As Integer = DateDiff(DateInterval.Day, CDate(FromDate), CDate(ToDate))

        ' An empty employee list stops here, before any data is loaded.
        If objEmployeeList.Count < 1 Then

            DisplayMessageBox(" No Employee Exists.")
            Exit Sub
        End If

        ' Every later step reads Tables(0) of ObjSourceDataset, so this load must come before the
        ' exports and the calculations.
        LoadReportData(FilterExpression, FromDate, ToDate, ObjSourceDataset)
        ' Both export types return before the row count check, so they run even when Tables(0) has
        ' no rows. The employee list is passed in two argument positions.
        If ReportType = "CSV Export" Then

            ExportToExcelMonthlySummaryDetails(ObjSourceDataset.Tables(0), objEmployeeList, FromDate, ToDate, objEmployeeList)
            Exit Sub
        End If
        If ReportType = "Custom CSV Export" Then
            ExportToExcelMonthlySummaryDetailsForSpine(ObjSourceDataset.Tables(0), objEmployeeList, FromDate, ToDate, objEmployeeList)
            Exit Sub
        End If
        ' When the load gives no rows, no calculation runs and the "No AttendanceLog exists"
        ' message is shown instead.
        If ObjSourceDataset.Tables(0).Rows.Count > 0 Then
            ' Each pass hands one employee to exactly one calculation, chosen by ReportType. A
            ' type with no matching branch, such as "Monthly Sheet Designation", adds nothing per
            ' employee.
            While count < objEmployeeList.Count

                If ReportType = "Basic Report" Then
                    CalculateMonthlyStatusReport(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                ElseIf ReportType = "Basic Work Duration" Then
                    CalculateBasicWorkingDuration(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                ElseIf ReportType = "Detailed Work Duration" Then
                    CalculateDetailedWorkingDuration(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                ElseIf ReportType = "Detailed Work Duration(Four Punch)" Then
                    CalculateDetailedWorkingDurationFourPunch(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                ElseIf ReportType = "Summary Report" Then
                    CalculateMonthlySummary(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)

                ElseIf ReportType = "Periodwise Report" Then
                    CalculatePeriodwiseReportSummary(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)


                ElseIf ReportType = "OT Summary" Or ReportType = "Monthly Hour Wise Summary" Then
                    ' Both types share one calculation and pass ReportType so it can tell them
                    ' apart; each type still gets its own layout below.
                    CalculateOTSummary(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls, ReportType)

                ElseIf ReportType = "Custom Monthly Status Report" Then

                    CalculateCustomMonthlyStatusReport(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)

                ElseIf ReportType = "Monthly Late Arrival Early Departure Report" Then

                    CalculateMonthlyLateArrivalEarlyDepartureReport(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)

                ElseIf ReportType = "Late+Early Muster Detail" Then

                    CalculateMonthlyLateEarlyMusterReport(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)

                ElseIf ReportType = "Monthly First In Report" Then

                    CalculateMonthlyFirstInDetails(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                ElseIf ReportType = "Form13 Report" Then
                    ' This is the only calculation that also receives ToDate.
                    CalculateMonthlyForm13StatusReport(objEmployeeList(count), DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls, CDate(ToDate))
                End If

                count = count + 1
            End While
            ' This type works on the distinct company and designation rows in dtDistinctResult
            ' rather than on each employee. Rows with an empty designation are skipped, and the
            ' Count column is passed on as text.
            If ReportType = "Monthly Sheet Designation" Then


                ' An exception ends the loop without a message, and rendering goes on with
                ' whatever rows were added before it.
                Try


                    For i As Integer = 0 To dtDistinctResult.Rows.Count - 1

                        Dim CompanyId As String = dtDistinctResult.Rows(i).Item("CompanyId").ToString()
                        Dim Designation As String = dtDistinctResult.Rows(i).Item("Designation").ToString()
                        Dim Count1 As String = dtDistinctResult.Rows(i).Item("Count").ToString()
                        If Designation <> "" Then
                            CalculateMonthlySheetDesignationSummary(CompanyId, Designation, Count1, DateCount, CDate(FromDate), ObjSourceDataset, objAttendanceDtls)
                        End If

                    Next

                Catch ex As Exception

                End Try

            End If

            ' The Dates and ReportDetails tables are filled only once all calculations are done,
            ' and they cover the full range from FromDate to ToDate.
            getAttendanceDates(CDate(FromDate), CDate(ToDate), objAttendanceDtls)
            GetReportDetails(objAttendanceDtls, FromDate, ToDate, ReportProtoType.Title)


            ' All four tables are bound for every layout, whether or not that layout uses them.
            Dim source1 As New ReportDataSource()
            source1.Name = "AttendanceDetails_AttendanceLog" 'Name of the report dataset in our .RDLC file
            source1.Value = objAttendanceDtls.Tables("AttendanceLog")


            Dim source2 As New ReportDataSource()
            source2.Name = "AttendanceDetails_ReportDetails" 'Name of the report dataset in our .RDLC file
            source2.Value = objAttendanceDtls.Tables("ReportDetails")

            'Add employee details 

            Dim source3 As New ReportDataSource()
            source3.Name = "AttendanceDetails_EmployeeAttendance" 'Name of the report dataset in our .RDLC file
            source3.Value = objAttendanceDtls.Tables("EmployeeAttendance")

            Dim source4 As New ReportDataSource()
            source4.Name = "AttendanceDetails_Dates" 'Name of the report dataset in our .RDLC file
            source4.Value = objAttendanceDtls.Tables("Dates")


            ' A fresh viewer is created on each call, so no data source or parameter from an
            ' earlier request carries over. EnableExternalImages lets a layout show images it
            ' refers to by external path.
            ReportViewer1 = New ReportViewer()
            ReportViewer1.LocalReport.EnableExternalImages = True
            ReportViewer1.LocalReport.DataSources.Clear()
            ReportViewer1.LocalReport.DataSources.Add(source1)
            ReportViewer1.LocalReport.DataSources.Add(source2)
            ReportViewer1.LocalReport.DataSources.Add(source3)
            ReportViewer1.LocalReport.DataSources.Add(source4)

            If Reportname = "Monthly Status Report" Or Reportname = "Monthly Form 13 Status Report" Then
                ' In each branch the ReportPath is set before SetParameters, because LocalReport
                ' checks parameter names against the loaded report definition.
                If ReportType = "Detailed Work Duration" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/WorkDurationReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Detailed Work Duration(Four Punch)" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/WorkDurationReportFourPunch.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Basic Report" Then

                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_BasicReport.rdlc"

                    ' The group order picked in drp_GroupOrder becomes the RpGroupType parameter.
                    ' The same is done for Late+Early Muster, First In and Form13.
                    Dim Order = drp_GroupOrder.SelectedValue

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("RpGroupType", Order)
                    ReportParameters.Add(repParam)
                    Dim repParamShowlogo As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParamShowlogo)
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)

                ElseIf ReportType = "Summary Report" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_SummraryReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)

                ElseIf ReportType = "Periodwise Report" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/PeriodWiseReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)

                ElseIf ReportType = "Basic Work Duration" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/BasicWorkDurationReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)


                ElseIf ReportType = "OT Summary" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyOTReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)

                ElseIf ReportType = "Monthly Hour Wise Summary" Then
                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyOTSummaryHourwise.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Custom Monthly Status Report" Then

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ReportViewer1.LocalReport.ReportPath = "Reports/CustomMonthlyStatusReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Monthly Late Arrival Early Departure Report" Then

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParam)
                    ' Both labels get the same grace value from txt_LateEarlyGraceValue.
                    Dim repParamLAR As New ReportParameter("LateArrivalLabel", txt_LateEarlyGraceValue.Value)
                    ReportParameters.Add(repParamLAR)
                    Dim repParamDAR As New ReportParameter("EarlyDepartureLabel", txt_LateEarlyGraceValue.Value)
                    ReportParameters.Add(repParamDAR)
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyLateArrivalEarlyDepartureReport.rdlc"
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Late+Early Muster Detail" Then

                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyLateEarlyMusterReport.rdlc"

                    Dim Order = drp_GroupOrder.SelectedValue

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("RpGroupType", Order)
                    ReportParameters.Add(repParam)
                    Dim repParamShowlogo As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParamShowlogo)
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                ElseIf ReportType = "Monthly Sheet Designation" Then

                    ' No parameters are set for this layout, so ShowLogo is not passed to it.
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlySheetDesignation.rdlc"


                ElseIf ReportType = "Monthly First In Report" Then
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyFirstInReport.rdlc"

                    Dim Order = drp_GroupOrder.SelectedValue

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("RpGroupType", Order)
                    ReportParameters.Add(repParam)
                    Dim repParamShowlogo As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParamShowlogo)
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)

                ElseIf ReportType = "Form13 Report" Then
                    ' A value of 6 selects the six-week Form13 layout; any other value uses the
                    ' standard one.
                    If (NumberOfWeeksinMonth = 6) Then

                        ReportViewer1.LocalReport.ReportPath = "Reports/Form13_Custom_week6.rdlc"
                    Else
                        ReportViewer1.LocalReport.ReportPath = "Reports/Form13_Custom.rdlc"
                    End If

                    Dim Order = drp_GroupOrder.SelectedValue

                    Dim ReportParameters = New List(Of ReportParameter)()
                    Dim repParam As New ReportParameter("RpGroupType", Order)
                    ReportParameters.Add(repParam)
                    Dim repParamShowlogo As New ReportParameter("ShowLogo", ShowLogo)
                    ReportParameters.Add(repParamShowlogo)
                    ReportViewer1.LocalReport.SetParameters(ReportParameters)
                End If

            End If

            ' The source data can have rows while the calculations still give no employee rows;
            ' that case shows "No Record Exists." instead of a PDF.
            If objAttendanceDtls.Tables("EmployeeAttendance").Rows.Count > 0 Then
                GeneratePDFReport()
            Else
                DisplayMessageBox("No Record Exists.")
            End If
        Else
            ' Reached when the loaded Tables(0) is empty for a non-export report type.
            DisplayMessageBox("No AttendanceLog exists .")
        End If

    End Sub

#End Region

#End Region

#End Region


End Class
