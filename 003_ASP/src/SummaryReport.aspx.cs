/*
 * Builds attendance, leave, payroll, shift and employee reports for a report page. The click
 * handler picks a date range from the dropdowns and the session's MasterSettings, depending on the
 * report title. It then collects the matching employees through a filter expression and hands off
 * by title to a generator method. The yearly and leave generators load source rows into the shared
 * ObjSourceDataset field and fill an AttendanceDetails dataset for each employee. They then bind
 * its named tables to a fresh ReportViewer1 with a ShowLogo parameter, release both datasets and
 * call GeneratePDFReport. The handler must set ReportName, objError, the filter and the employee
 * list before any generator runs.
 */
using System;
using System.Data;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Data.Admin;
using Microsoft.VisualBasic;
using System.Collections;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.Reporting.WebForms;

public partial class Reports_SummaryReport : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    /// <summary>
    /// Each branch below keys on the report title, so a title that matches no branch leaves
    /// FromDate and ToDate null. Such titles reach the final dispatch with those nulls.
    /// </summary>
    protected void btn_GenerateReport_Click(object sender, EventArgs e)
    {
        string FromDate = null, ToDate = null;
        string FilterExpression = "";
        ArrayList objEmployeeList = new ArrayList();
        // ReportName is a page field, and the dispatch below compares both it and
        // ReportProtoType.Title, which hold the same value here.
        ReportName = ReportProtoType.Title;
        if (string.Compare(ReportName, "Yearly Summary Report") == 0 | string.Compare(ReportName, "Leave Summary Report") == 0)
        {
            // The range starts at the attendance-year start in the chosen year. For example, year
            // Y with start month 4 and start date 1 gives the 1st of April of Y.
            FromDate = Conversions.ToString(Conversions.ToDate(drp_YearlyFromYear.SelectedValue + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartMonth + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate));
            if (string.Compare(ReportName, "Leave Summary Report") == 0)
            {
                // Today's date is rebuilt from its year, month and day so that the comparison
                // ignores the time of day.
                DateTime YearWiseFromDate = Conversions.ToDate(Conversions.ToString(DateTime.Now.Year) + "-" + Conversions.ToString(DateTime.Now.Month) + "-" + Conversions.ToString(DateTime.Now.Day));
                // If today falls before the computed start, the chosen attendance year has not
                // begun yet. The leave report then steps back one year so it covers the year now
                // running.
                if (DateTime.Compare(YearWiseFromDate, Conversions.ToDate(FromDate)) < 0)
                {
                    FromDate = Conversions.ToString(Conversions.ToDate((Conversions.ToInteger(drp_YearlyFromYear.SelectedValue)-1) + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartMonth + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate));
                }
            }
            // The end is one year after the start minus one day, so the 1st of April of Y gives
            // the 31st of March of Y+1. The next line caps it at today so no future days are
            // counted.
            ToDate = Conversions.ToString(DateAndTime.DateAdd(DateInterval.Day, -1, DateAndTime.DateAdd(DateInterval.Year, 1, Conversions.ToDate(FromDate))));
            if (DateTime.Compare(Conversions.ToDate(ToDate), Conversions.ToDate(DateTime.Now.ToString("yyyy-MM-dd"))) > 0)
                ToDate = Conversions.ToString(Conversions.ToDate(DateTime.Now.ToString("yyyy-MM-dd")));
        }
        else if (string.Compare(ReportName, "Employee Details Report") == 0)
        {
            ReportType = drp_status.Text.ToString();
            // Single quotes are doubled so the status text stays inside its quoted literal. The
            // trailing "and " lets more clauses be appended, and the cleanup further down cuts
            // back to the last "and".
            FilterExpression = "EmployeesStatus='" + drp_status.Text.Replace("'", "''") + "' and ";
        }
        else if (string.Compare(ReportName, "MUSTER ROLL CUM WAGES REGISTER") == 0 | string.Compare(ReportName, "FORM J") == 0 | string.Compare(ReportName, "Detailed Form J Report") == 0)
        {


            // Monthly reports use AttendanceYearStartDate as the day of the chosen month. For
            // example, month 3 with start date 16 gives the 16th of month 3, and the next line
            // gives the 15th of month 4 as the end.
            FromDate = Conversions.ToDate(drp_SelectYrear.SelectedValue + "-" + drp_SelectMonth.SelectedValue + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate).ToString("yyyy-MM-dd");
            ToDate = DateAndTime.DateAdd(DateInterval.Day, -1, DateAndTime.DateAdd(DateInterval.Month, 1, Conversions.ToDate(FromDate))).ToString("yyyy-MM-dd");

            // Like the yearly range, the monthly end is capped at today.
            if (DateTime.Compare(Conversions.ToDate(ToDate), Conversions.ToDate(DateTime.Now.ToString("yyyy-MM-dd"))) > 0)
                ToDate = Conversions.ToString(Conversions.ToDate(DateTime.Now.ToString("yyyy-MM-dd")));
        }
        else if (string.Compare(ReportName, "Employees Shift Scheduler") == 0)
        {
            FromDate = Conversions.ToDate(drp_SelectYrear.SelectedValue + "-" + drp_SelectMonth.SelectedValue + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate).ToString("yyyy-MM-dd");
            // Unlike the other monthly reports, the shift scheduler keeps its full month with no
            // cap at today, so future days stay in range.
            ToDate = DateAndTime.DateAdd(DateInterval.Day, -1, DateAndTime.DateAdd(DateInterval.Month, 1, Conversions.ToDate(FromDate))).ToString("yyyy-MM-dd");
        }
        // An empty Message on this error object is the success signal that every later check
        // tests.
        objError = new ErrorObj();
        // If the filter builder returns false, the handler stops without showing a message.
        if (this.GetFilterExpressionForEmployeeArrayList(ref FilterExpression))
        {

            DataTable objEmployeeTable = null;
            // The employee lookup is limited by the logged-in user's company list and
            // invisible-access flag. It fills both the employee list and the table through ref.
            EmployeeManagement.GetEmployeeDetailsInArraylist(((User)Session["LoginUser"]).CompanyIdList, ((User)Session["LoginUser"]).AccessInvisible, FilterExpression, ref objEmployeeList, ref objError, ref objEmployeeTable);
            if (string.Compare(objError.Message, "") == 0)
            {
                // An empty employee list ends the request here, so no generator ever runs with
                // zero employees from this path.
                if (objEmployeeList.Count <= 0)
                {
                    this.DisplayMessageBox(@"No Record Found");
                    return;
                }

                if (string.Compare(objError.Message, "") == 0)
                {

                    // The text from the last "and" onward is cut off so the expression ends on a
                    // complete clause. For example, "EmployeesStatus='X' and " becomes
                    // "EmployeesStatus='X' ". An empty filter becomes " CompanyId>0 " so that
                    // generators can still append " and ..." clauses.
                    if (FilterExpression.Length > 0 & FilterExpression.Contains("and"))
                        FilterExpression = FilterExpression.Substring(0, FilterExpression.LastIndexOf("and"));
                    else
                        FilterExpression = " CompanyId>0 ";

                    // The yearly summary runs calculateAttendance over the range first, before its
                    // data is loaded for the report.
                    if (string.Compare(ReportProtoType.Title, "Yearly Summary Report") == 0)
                        this.calculateAttendance((Conversions.ToDate(FromDate)), (Conversions.ToDate(ToDate)), FilterExpression);
                }
                else
                {
                    return;
                }
            }
            else
            {
                this.DisplayMessageBox(objError.Message);
                return;
            }
        }
        else
        {
            return;
        }
        // All payroll titles go to Generate_Payslip_Report without dates. Any title not listed,
        // including "Employee Details Report", falls through to Generate_Employee_Detail_Report.
        if (string.Compare(ReportProtoType.Title, "Yearly Summary Report") == 0)
            this.Generate_Yearly_Status_Report(FilterExpression, FromDate, ToDate, objEmployeeList);

        else if (string.Compare(ReportProtoType.Title, "Leave Summary Report") == 0)
            this.Generate_Leave_Summary_Report(FilterExpression, FromDate, ToDate, objEmployeeList);

        else if (string.Compare(ReportProtoType.Title, "MUSTER ROLL CUM WAGES REGISTER") == 0 | string.Compare(ReportProtoType.Title, "FORM J") == 0 | string.Compare(ReportName, "Detailed Form J Report") == 0)
            this.Generate_Maharastra_Muster_Roll_Report(FilterExpression, FromDate, ToDate, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly PT Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly ESIC Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly TDS Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly PF Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly OT Details Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Monthly LOP Report") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Generate Pay Slip") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Bank Transfer Statement") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Generate Payslip With Attendance Details") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);
        else if (string.Compare(ReportName, "Form 2A") == 0)
            this.Generate_Payslip_Report(FilterExpression, objEmployeeList);

        else if (string.Compare(ReportName, "Employees Shift Scheduler") == 0)
            this.Generate_Employee_Shift_Scheduler(FilterExpression, FromDate, ToDate, objEmployeeList);
        else
            this.Generate_Employee_Detail_Report(FilterExpression, FromDate, ToDate, objEmployeeList);
    }

    /// <summary>
    /// Loads attendance rows for the range, adds one summary per employee to an AttendanceDetails
    /// dataset and renders it through YearlyAttendance_SummaryReport.rdlc.
    /// </summary>
    private void Generate_Yearly_Status_Report(string FilterExpression, string FromDate, string ToDate, ArrayList objEmployeeList)
    {
        Int32 i = 0;
        ErrorObj objError = new ErrorObj();
        // The report's ShowLogo parameter takes "Y" or "N" from the company-logo checkbox.
        string showCompanyLogo = "N";
        if (chk_ShowCompanyLogo.Checked == true)
            showCompanyLogo = "Y";

        Employee objEmployee = new Employee();
        AttendanceDetails Report = new AttendanceDetails();

        if (objEmployeeList.Count < 1)
        {
            this.DisplayMessageBox(" No Employee Exists.");
            return;
        }
        else
        {
            // This local ReportName hides the page field of the same name but holds the same
            // title.
            string ReportName = ReportProtoType.Title;
            // The dates are appended in yyyy-MM-dd form between # delimiters. This relies on
            // FilterExpression being a complete clause, which the handler's cleanup ensures.
            FilterExpression = FilterExpression + " and AttendanceDate >= #" + Conversions.ToDate(FromDate).ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + Conversions.ToDate(ToDate).ToString("yyyy-MM-dd") + "#";
            // The loaded rows land in the page-level ObjSourceDataset field through ref, and later
            // calls read them from there.
            ReportManagement.LoadReportDataForYearlySummary(FilterExpression, ref objError, ref this.ObjSourceDataset);
            if (string.Compare(objError.Message, "") != 0)
            {
                this.DisplayMessageBox(objError.Message);
                return;
            }

            // Only the first table's row count decides whether there is anything to report.
            if (ObjSourceDataset.Tables[0].Rows.Count > 0)
            {
                DataSet objReportDataset;
                for (i = 0; i <= objEmployeeList.Count - 1; i++)
                {
                    // A ref argument must match the parameter type exactly, so Report goes through
                    // a DataSet variable and is cast back after each call. The rows build up
                    // across all employees.
                    objReportDataset = Report;
                    CalculateYearlySummary((Employee)objEmployeeList[i], Conversions.ToDate(FromDate), Conversions.ToDate(ToDate), this.ObjSourceDataset, ref objReportDataset);
                    Report = (AttendanceDetails)objReportDataset;
                }
                objReportDataset = Report;
                // This adds the Dates table that covers every day from FromDate to ToDate.
                getAttendanceDates(Conversions.ToDate(FromDate), Conversions.ToDate(ToDate), ref objReportDataset);
                Report = (AttendanceDetails)objReportDataset;

                // This adds the ReportDetails table with the header data for the title and range.
                GetReportDetails(ref Report, FromDate, ToDate, ReportName);

                ReportDataSource myReportDataSource = new ReportDataSource();
                // Each data source name must match a dataset name defined in the rdlc file, or the
                // report cannot bind that table.
                myReportDataSource.Name = "AttendanceDetails_AttendanceLog";
                myReportDataSource.Value = Report.Tables["AttendanceLog"];

                ReportDataSource myReportDataSource1 = new ReportDataSource();
                myReportDataSource1.Name = "AttendanceDetails_ReportDetails";
                myReportDataSource1.Value = Report.Tables["ReportDetails"];

                ReportDataSource myReportDataSource2 = new ReportDataSource();
                myReportDataSource2.Name = "AttendanceDetails_EmployeeAttendance";
                myReportDataSource2.Value = Report.Tables["EmployeeAttendance"];

                ReportDataSource myReportDataSource3 = new ReportDataSource();
                myReportDataSource3.Name = "AttendanceDetails_Dates";
                myReportDataSource3.Value = Report.Tables["Dates"];

                // A new viewer replaces the page field on every run, so no data sources or
                // parameters carry over from an earlier report.
                ReportViewer1 = new ReportViewer();
                ReportViewer1.LocalReport.EnableExternalImages = true;
                ReportViewer1.LocalReport.DataSources.Clear();
                ReportViewer1.LocalReport.DataSources.Add(myReportDataSource);
                ReportViewer1.LocalReport.DataSources.Add(myReportDataSource1);
                ReportViewer1.LocalReport.DataSources.Add(myReportDataSource2);
                ReportViewer1.LocalReport.DataSources.Add(myReportDataSource3);
                List<ReportParameter> parameterList = new List<ReportParameter>();
                ReportParameter param = new ReportParameter("ShowLogo", showCompanyLogo);
                parameterList.Add(param);
                ReportViewer1.LocalReport.ReportPath = "Reports/YearlyAttendance_SummaryReport.rdlc";
                ReportViewer1.LocalReport.SetParameters(parameterList);

                // The ReportDataSource objects still refer to the DataTable objects after they are
                // removed from their datasets. That lets GeneratePDFReport render after both
                // datasets are released.
                ObjSourceDataset.Tables.Clear();
                ObjSourceDataset.Dispose();
                ObjSourceDataset = null;
                Report.Tables.Clear();
                Report.Dispose();
                Report = null;

                // GeneratePDFReport works from the ReportViewer1 field set up above.
                GeneratePDFReport();
            }
            else
            {
                // When no attendance rows exist, both datasets are still released before the
                // message, so the field is left null either way.
                ObjSourceDataset.Tables.Clear();
                ObjSourceDataset.Dispose();
                ObjSourceDataset = null;
                Report.Tables.Clear();
                Report.Dispose();
                Report = null;
                this.DisplayMessageBox("No AttendanceLog exists .");
                return;
            }
        }
    }

    /// <summary>
    /// Loads leave entries for the range, builds a leave summary per employee against the leave
    /// types and renders it through LeaveSummary.rdlc.
    /// </summary>
    public void Generate_Leave_Summary_Report(string FilterExpression, string FromDate, string ToDate, ArrayList objEmployeeList)
    {
        Int32 i = 0;
        string showCompanyLogo = "N";
        if (chk_ShowCompanyLogo.Checked == true)
            showCompanyLogo = "Y";

        Employee objEmployee = new Employee();
        ArrayList objResultList = new ArrayList();
        AttendanceDetails Report = new AttendanceDetails();
        ErrorObj objError = new ErrorObj();
        string ReportName = ReportProtoType.Title;
        int totaldays = (int)DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(FromDate), Conversions.ToDate(ToDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);

        if (objEmployeeList.Count < 1)
        {
            this.DisplayMessageBox(" No Employee Exists.");
            return;
        }
        else
        {
            // The helper adds the date bounds to the employee filter before the leave entries are
            // loaded.
            FilterExpression = DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, Conversions.ToDate(FromDate), Conversions.ToDate(ToDate));
            // Leave entries are stored in the shared ObjSourceDataset field, just as the yearly
            // report stores its attendance rows.
            ReportManagement.GetLeaveEntryDetailsWithFilterExperession(FilterExpression, ref objError, ref this.ObjSourceDataset);
            if (string.Compare(objError.Message, "") != 0)
            {
                this.DisplayMessageBox(objError.Message);
                return;
            }

            System.Data.DataView objApprovalLeaves = new System.Data.DataView();
            // The leave types are loaded once and shared by every employee's summary instead of
            // being fetched for each employee.
            eTimeTrackLiteLibrary.Manage.LeaveTypeManagement.GetLeaveTypeDetails(ref objApprovalLeaves, ref objError);
            for (i = 0; i <= objEmployeeList.Count - 1; i++)
            {
                // CalculateLeaveSummary takes the AttendanceDetails by ref directly, so no DataSet
                // round-trip or cast is needed here.
                this.CalculateLeaveSummary((Employee)objEmployeeList[i], objApprovalLeaves, this.ObjSourceDataset, ref Report, FromDate, ToDate);
            }

            // The ReportDetails header table is added after all employee rows, matching the order
            // used by the yearly report.
            GetReportDetails(ref Report, FromDate, ToDate, ReportName);

            ReportDataSource myReportDataSource = new ReportDataSource();
            // The names bind the LeaveSummary and ReportDetails tables to the matching datasets in
            // LeaveSummary.rdlc.
            myReportDataSource.Name = "AttendanceDetails_LeaveSummary";
            myReportDataSource.Value = Report.Tables["LeaveSummary"];

            ReportDataSource myReportDataSource2 = new ReportDataSource();
            myReportDataSource2.Name = "AttendanceDetails_ReportDetails";
            myReportDataSource2.Value = Report.Tables["ReportDetails"];

            ReportViewer1 = new ReportViewer();
            ReportViewer1.LocalReport.EnableExternalImages = true;
            ReportViewer1.LocalReport.DataSources.Clear();
            ReportViewer1.LocalReport.DataSources.Add(myReportDataSource);
            ReportViewer1.LocalReport.DataSources.Add(myReportDataSource2);
            List<ReportParameter> parameterList = new List<ReportParameter>();
            ReportParameter param = new ReportParameter("ShowLogo", showCompanyLogo);
            parameterList.Add(param);
            ReportViewer1.LocalReport.ReportPath = "Reports/LeaveSummary.rdlc";
            ReportViewer1.LocalReport.SetParameters(parameterList);

            // There is no row-count check before this point, so the report is rendered even when
            // no leave entries were found.
            ObjSourceDataset.Tables.Clear();
            ObjSourceDataset.Dispose();
            ObjSourceDataset = null;
            Report.Tables.Clear();
            Report.Dispose();
            Report = null;

            // Rendering happens only after the viewer is fully set up and the datasets are
            // released.
            GeneratePDFReport();
        }
    }

}
