/*
 * Builds a monthly attendance report for a list of employees over a date range and either exports
 * it as CSV or renders it through a local RDLC report. Generate_Monthly_Status_Report loads raw
 * attendance rows into the ObjSourceDataset field, then hands each employee to the calculator that
 * matches the ReportType field, all adding rows to one shared AttendanceDetails dataset passed by
 * reference. After the dates and header tables are filled, that dataset's four tables become
 * report data sources, and the page's report title and the report type choose the layout file and
 * its parameters. The working datasets are released before GeneratePDFReport produces the output,
 * and a message box is shown when there is nothing to report.
 */
#region Namespaces

using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Microsoft.Reporting.WebForms;
using Microsoft.VisualBasic;

using eTimeTrackLiteLibrary.Data.MasterSetup;

#endregion

public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page, IRequiresSessionState
{
    /// <summary>
    /// Expects FromDate and ToDate as strings that Convert.ToDateTime can parse, and
    /// objEmployeeList holding eTimeTrackLiteLibrary.Data.Master.Employee objects, since each item
    /// is cast to that type in the loop. FilterExpression is only passed on to LoadReportData. The
    /// method reads and writes several page-level members (ObjSourceDataset, ReportType,
    /// dtDistinctResult, NumberOfWeeksinMonth, ReportViewer1), so their values at call time decide
    /// which branches run.
    /// </summary>
    private void Generate_Monthly_Status_Report(string FilterExpression, string FromDate, string ToDate, ArrayList objEmployeeList)
    {
        // The flag is a string rather than a bool because it is passed to the layouts as the
        // "ShowLogo" report parameter value.
        string ShowCompanyLogo = "N";

        if (chk_ShowCompanyLogo.Checked == true)
        {
            ShowCompanyLogo = "Y";
        }


        eTimeTrackLiteLibrary.Data.Master.Employee ObjEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
        ArrayList objAttendanceLogList = new ArrayList();
        AttendanceDetails ObjSourceAttendanceDetails = new AttendanceDetails();
        int curCount = 0;
        eTimeTrackLiteLibrary.Data.Common.ErrorObj ObjErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

        // The title is read once here, and the later check on it decides whether any layout path
        // and parameters are set on the new viewer.
        string ReportTitle = ReportProtoType.Title;
        // DateDiff with DateInterval.Day counts day boundaries crossed, not days inclusive: from
        // the 1st to the 30th of a month gives 29, and equal dates give 0. Every per-employee
        // calculator receives this count together with FromDate as the start day.
        int intDateDiff = Convert.ToInt32(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1));


        // Checked before any data is loaded, so an empty list costs no database work and leaves
        // ObjSourceDataset untouched.
        if (objEmployeeList.Count < 1)
        {
            this.DisplayMessageBox(" No Employee Exists.");
            return;
        }

        // LoadReportData fills the ObjSourceDataset field by reference; every later step reads
        // only its first table.
        LoadReportData(FilterExpression, FromDate, ToDate, ref ObjSourceDataset);

        //Export CSV starts here
        if (ReportType == "CSV Export")
        {


            // Both export branches return before the row-count check below, so an export runs even
            // when the first table has no rows. The employee list is passed in two argument
            // positions.
            ExportToExcelMonthlySummaryDetails(ObjSourceDataset.Tables[0], objEmployeeList, FromDate, ToDate, objEmployeeList);
            return;
        }
        else if (ReportType == "Custom CSV Export")
        {
            // "Custom CSV Export" uses its own exporter but receives the same arguments as the
            // plain CSV export.
            ExportToExcelMonthlySummaryDetailsForSpine(ObjSourceDataset.Tables[0], objEmployeeList, FromDate, ToDate, objEmployeeList);
            return;
        }

        // Without log rows nothing is calculated or rendered, and the dataset cleanup further down
        // is skipped as well.
        if (ObjSourceDataset.Tables[0].Rows.Count > 0)
        {
            // The working dataset starts as the new, empty AttendanceDetails created above. It is
            // passed by ref to each calculator, so a calculator may add rows to it or replace it,
            // and the result carries over to the next employee.
            DataSet AttendanceDataset = ObjSourceAttendanceDetails;

            // The report type is compared as an exact, case-sensitive string. An employee produces
            // no rows when the type matches none of these branches, which holds for "Monthly Sheet
            // Designation": its rows come from the designation loop below instead.
            for (curCount = 0; curCount < objEmployeeList.Count; curCount++)
            {
                if (ReportType == "Basic Report")
                {
                    CalculateMonthlyStatusReport(((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount]), intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Basic Work Duration")
                {
                    CalculateBasicWorkingDuration((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Detailed Work Duration")
                {
                    CalculateDetailedWorkingDuration((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Detailed Work Duration(Four Punch)")
                {
                    CalculateDetailedWorkingDurationFourPunch((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Summary Report")
                {
                    CalculateMonthlySummary((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Periodwise Report")
                {
                    CalculatePeriodwiseReportSummary((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "OT Summary" || ReportType == "Monthly Hour Wise Summary")
                {
                    // Two report types share one calculator, and ReportType is passed along so it
                    // can tell them apart. Later they still get different layouts.
                    CalculateOTSummary((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset, ReportType);
                }
                else if (ReportType == "Custom Monthly Status Report")
                {
                    CalculateCustomMonthlyStatusReport((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Monthly Late Arrival Early Departure Report")
                {
                    CalculateMonthlyLateArrivalEarlyDepartureReport((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Late+Early Muster Detail")
                {
                    CalculateMonthlyLateEarlyMusterReport((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Monthly First In Report")
                {
                    CalculateMonthlyFirstInDetails((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                }
                else if (ReportType == "Form13 Report")
                {
                    // Only the Form 13 calculator also receives the end date; the others work from
                    // the start date plus intDateDiff.
                    CalculateMonthlyForm13StatusReport((eTimeTrackLiteLibrary.Data.Master.Employee)objEmployeeList[curCount], intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset, Convert.ToDateTime(ToDate));
                }

            }


            // Builds one summary per row of dtDistinctResult, which must already hold CompanyId,
            // Designation and Count columns. Count is passed on as text, not converted here.
            if (ReportType == "Monthly Sheet Designation")
            {
                // For Designation Summary
                try
                {

                    // If any row throws, the catch below ends the loop at that row. Rows already
                    // added stay in AttendanceDataset, and the method goes on to render them.
                    for (int D = 0; D <= dtDistinctResult.Rows.Count - 1; D++)
                    {
                        string CompanyId = dtDistinctResult.Rows[D]["CompanyId"].ToString();
                        string Designation = dtDistinctResult.Rows[D]["Designation"].ToString();
                        string Count = dtDistinctResult.Rows[D]["Count"].ToString();

                        // Rows whose designation is an empty string are skipped, so blank
                        // designations get no summary block.
                        if (Designation != "")
                        {
                            CalculateMonthlySheetDesignationSummary(CompanyId, Designation, Count, intDateDiff, Convert.ToDateTime(FromDate), ObjSourceDataset, ref AttendanceDataset);
                        }


                    }

                }
                catch (Exception)
                {


                }
                // For Designation Summary
            }

            // Fills the dates table for the full range after all employee rows exist. This runs
            // for every report type that reaches this point.
            getAttendanceDates(Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), ref AttendanceDataset);
            // The calculators work with the DataSet type, so the result is cast back to
            // AttendanceDetails before its named tables are read. This cast fails if a calculator
            // replaced the dataset with a plain DataSet.
            ObjSourceAttendanceDetails = (AttendanceDetails)AttendanceDataset;
            // Adds the header table ("ReportDetails") from the range and the page title. The
            // layouts read it through the second data source below.
            GetReportDetails(ref ObjSourceAttendanceDetails, FromDate, ToDate, ReportProtoType.Title);

            // Each data source name must equal the dataset name used inside the RDLC layouts, or
            // the report cannot bind that table.
            ReportDataSource ReportDataSource_AttendanceLog = new ReportDataSource();
            ReportDataSource_AttendanceLog.Name = "AttendanceDetails_AttendanceLog";
            ReportDataSource_AttendanceLog.Value = ObjSourceAttendanceDetails.Tables["AttendanceLog"];

            ReportDataSource ReportDataSource_ReportDetails = new ReportDataSource();
            ReportDataSource_ReportDetails.Name = "AttendanceDetails_ReportDetails";
            ReportDataSource_ReportDetails.Value = ObjSourceAttendanceDetails.Tables["ReportDetails"];

            ReportDataSource ReportDataSource_EmployeeAttendance = new ReportDataSource();
            ReportDataSource_EmployeeAttendance.Name = "AttendanceDetails_EmployeeAttendance";
            ReportDataSource_EmployeeAttendance.Value = ObjSourceAttendanceDetails.Tables["EmployeeAttendance"];

            ReportDataSource ReportDataSource_Dates = new ReportDataSource();
            ReportDataSource_Dates.Name = "AttendanceDetails_Dates";
            ReportDataSource_Dates.Value = ObjSourceAttendanceDetails.Tables["Dates"];

            // A new viewer is created on every call, so no data sources, path or parameters from
            // an earlier request carry over. EnableExternalImages lets the layouts show images
            // referenced by URL or path.
            ReportViewer1 = new ReportViewer();
            ReportViewer1.LocalReport.EnableExternalImages = true;
            ReportViewer1.LocalReport.DataSources.Clear();

            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource_AttendanceLog);
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource_ReportDetails);
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource_EmployeeAttendance);
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource_Dates);

            // A layout path is set only for these two titles. For any other title, or a report
            // type not listed below, the viewer reaches GeneratePDFReport with no ReportPath
            // assigned here.
            if (ReportTitle == "Monthly Status Report" || ReportTitle == "Monthly Form 13 Status Report")
            {

                if (ReportType == "Detailed Work Duration")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/WorkDurationReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Detailed Work Duration(Four Punch)")
                {

                
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/WorkDurationReportFourPunch.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Basic Report")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_BasicReport.rdlc";

                    // The grouping chosen in the page's dropdown is passed as RpGroupType, so the
                    // layout groups rows according to that selection.
                    string RpGroupType = drp_GroupOrder.SelectedValue;

                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject1 = new ReportParameter("RpGroupType", RpGroupType); objReportParameter.Add(objReportParameterObject1);
                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    // SetParameters comes after ReportPath is assigned because LocalReport checks
                    // parameter names against the layout that is loaded. Each layout must declare
                    // every parameter passed to it.
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Summary Report")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_SummraryReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Periodwise Report")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/PeriodWiseReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);
                }
                else if (ReportType == "Basic Work Duration")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/BasicWorkDurationReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);
                }

                else if (ReportType == "OT Summary")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyOTReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);
                }
                else if (ReportType == "Monthly Hour Wise Summary")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyOTSummaryHourwise.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Custom Monthly Status Report")
                {
                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.ReportPath = "Reports/CustomMonthlyStatusReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Monthly Late Arrival Early Departure Report")
                {

                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    // Both labels take the same text box value, so the late-arrival and
                    // early-departure captions always show the same grace value.
                    ReportParameter ObjReportParameter_LateArrivalLabel = new ReportParameter("LateArrivalLabel", txt_LateEarlyGraceValue.Value); objReportParameter.Add(ObjReportParameter_LateArrivalLabel);
                    ReportParameter ObjReportParameter_EarlyDepartureLabel = new ReportParameter("EarlyDepartureLabel", txt_LateEarlyGraceValue.Value); objReportParameter.Add(ObjReportParameter_EarlyDepartureLabel);


                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyLateArrivalEarlyDepartureReport.rdlc";
                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Late+Early Muster Detail")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyLateEarlyMusterReport.rdlc";

                    string RpGroupType = drp_GroupOrder.SelectedValue;

                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject1 = new ReportParameter("RpGroupType", RpGroupType); objReportParameter.Add(objReportParameterObject1);

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Monthly Sheet Designation")
                {

                    // No parameters are set for this layout, so it gets neither ShowLogo nor
                    // RpGroupType from this method.
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlySheetDesignation.rdlc";


                }
                else if (ReportType == "Monthly First In Report")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyFirstInReport.rdlc";

                    string RpGroupType = drp_GroupOrder.SelectedValue;

                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject1 = new ReportParameter("RpGroupType", RpGroupType); objReportParameter.Add(objReportParameterObject1);

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.SetParameters(objReportParameter);

                }
                else if (ReportType == "Form13 Report")
                {
                   
                    // A six-week month uses its own layout; any other value of
                    // NumberOfWeeksinMonth, including one never set, falls to the standard Form 13
                    // layout.
                    if (NumberOfWeeksinMonth == 6)
                    {
                        ReportViewer1.LocalReport.ReportPath = "Reports/Form13_Custom_week6.rdlc";
                    }
                    else
                    {
                        ReportViewer1.LocalReport.ReportPath = "Reports/Form13_Custom.rdlc";
                    }

                    string RpGroupType = drp_GroupOrder.SelectedValue;

                    List<ReportParameter> objReportParameter = new List<ReportParameter>();

                    ReportParameter objReportParameterObject1 = new ReportParameter("RpGroupType", RpGroupType); objReportParameter.Add(objReportParameterObject1);

                    ReportParameter objReportParameterObject = new ReportParameter("ShowLogo", ShowCompanyLogo); objReportParameter.Add(objReportParameterObject);

                    ReportViewer1.LocalReport.SetParameters(objReportParameter);
                }


            }
            // The distinct-designation table is released for every report type that reaches this
            // point, so later code must not expect dtDistinctResult to hold data.
            dtDistinctResult.Dispose(); dtDistinctResult = null;
            // Whether anything is rendered depends on employee rows, not on raw log rows: logs can
            // exist and still yield an empty report.
            if (ObjSourceAttendanceDetails.Tables["EmployeeAttendance"].Rows.Count > 0)
            {
                
                // The raw and working datasets are cleared, disposed and set to null before
                // rendering, so GeneratePDFReport works only from what was given to ReportViewer1.
                ObjSourceDataset.Tables.Clear(); ObjSourceDataset.Dispose(); ObjSourceDataset = null;
                ObjSourceAttendanceDetails.Tables.Clear(); ObjSourceAttendanceDetails.Dispose(); ObjSourceAttendanceDetails = null;
                GeneratePDFReport();
            }
            else
            {

                ObjSourceDataset.Tables.Clear(); ObjSourceDataset.Dispose(); ObjSourceDataset = null;
                ObjSourceAttendanceDetails.Tables.Clear(); ObjSourceAttendanceDetails.Dispose(); ObjSourceAttendanceDetails = null;
                // The same cleanup runs before this message, so both outcomes leave
                // ObjSourceDataset null for the next call.
                this.DisplayMessageBox("No Record Exists.");

            }
        }
        else
        {
            // This message also covers the case where loading returned an empty first table, and
            // no report viewer is created.
            this.DisplayMessageBox("No AttendanceLog exists .");

        }


    }


}
