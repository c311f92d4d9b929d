/*
 * Builds attendance register reports for the page from attendance logs. The entry method loads the
 * log rows for a date range into the page-level source dataset. It then turns each listed employee
 * into one row of a target attendance dataset that has one column per day, and adds the range's
 * dates and the report header details. Next it binds four tables to a new report viewer, picks an
 * RDLC layout from the report title and type, releases both datasets and either renders a PDF or
 * shows a message. The two per-employee builders share the same day walk and differ in how much
 * they record per day, while the public overlap-filter builder is not called from the entry
 * method.
 */
#region "System Defined NameSpaces"
using System;
using System.Web.UI.WebControls;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web;
using Microsoft.VisualBasic;
using System.Web.Mail;
using DrameTec.Window;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Utilities;
using eTimeTrackLiteLibrary.Data;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Data.Master;
using Microsoft.Reporting.WebForms;
#endregion "System Defined NameSpaces"

#region "Partial Class"
public partial class Reports_SummaryReport : System.Web.UI.Page
{
	
	#region "Report Function"

    /// <summary>
    /// Produces the register for the employees in objEmployeeList from FromDate to ToDate. FromDate
    /// and ToDate must parse with Convert.ToDateTime, and FilterExpression must already be a
    /// complete DataTable filter condition because LoadReportData appends " and ..." to it. Results
    /// reach the user only through DisplayMessageBox or GeneratePDFReport.
    /// </summary>
    private void Generate_Maharastra_Muster_Roll_Report(string FilterExpression, string FromDate, string ToDate, ArrayList objEmployeeList)
    {

        // Sent to the RDLC layouts as the ShowLogo parameter, "Y" or "N" from the company-logo
        // checkbox; only the Monthly Status branches pass it.
        string ShowLogo = "N";
        if (chk_ShowCompanyLogo.Checked == true)
        {
            ShowLogo = "Y";
        }

        Employee objEmployee = new Employee();        
        ArrayList objDepartmentList = new ArrayList();
        AttendanceDetails ObjTargetDataset = new AttendanceDetails();
        int i;
        ErrorObj objError = new ErrorObj();
        // The title decides both which per-employee builder runs and which RDLC file is loaded, so
        // it must exactly match one of the literal titles compared below, case included.
        string ReportTitle = ReportProtoType.Title;
        // Whole-day difference from FromDate to ToDate; the builders loop from 0 to Days
        // inclusive, so a range from the 1st to the 31st gives Days = 30 and 31 day columns named
        // "1" to "31". A ToDate before FromDate gives a negative value and no day columns.
        int Days = (int)DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);
     

        // An empty employee list stops here, before any log data is loaded.
        if (objEmployeeList.Count < 1)
        {
            DisplayMessageBox(" No Employee Exists.");            
        }
        else
        {

            // Fills the page-level ObjSourceDataset by reference; its first table holds the log
            // rows that the builders filter by EmployeeId and AttendanceDate.
            LoadReportData(FilterExpression, FromDate, ToDate, ref ObjSourceDataset);
            
            // If the date-filtered log is empty for all employees, no employee rows are built at
            // all.
            if (ObjSourceDataset.Tables[0].Rows.Count > 0)
            {
                DataSet TargetDataset;

                for (i = 0; i < objEmployeeList.Count; i++)
                {
                    // The builders take a ref DataSet, so the typed AttendanceDetails is passed
                    // through a DataSet variable and cast back after each call; the same target
                    // dataset gathers one row per employee.
                    TargetDataset = ObjTargetDataset;
                    // Both Form J titles use the detailed builder, which adds in and out times and
                    // work plus overtime per day; every other title uses the basic builder, which
                    // records only status codes and totals.
                    if (ReportTitle == "Detailed Form J Report" | ReportTitle == "FORM J")
                    {
                        CalculateFormJdetails((Employee)objEmployeeList[i], Days, Convert.ToDateTime(FromDate), ObjSourceDataset, ref TargetDataset);
                    }
                    else
                    {
                        CalculateBasicMusterRoll((Employee)objEmployeeList[i], Days, Convert.ToDateTime(FromDate), ObjSourceDataset, ref TargetDataset);
                    }
                    ObjTargetDataset = (AttendanceDetails)TargetDataset;
                }

				TargetDataset = ObjTargetDataset;
				// Adds the range's dates once, after all employees, using the same ref-and-cast
				// pattern, before GetReportDetails fills the header table.
				getAttendanceDates(Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), ref TargetDataset);
                ObjTargetDataset = (AttendanceDetails)TargetDataset;

                GetReportDetails(ref ObjTargetDataset, FromDate, ToDate, ReportProtoType.Title);

                // The four data source names must match the dataset names declared in the RDLC
                // files, or the local report can't bind the tables.
                ReportDataSource ReportDatamodel1 = new ReportDataSource();
                ReportDatamodel1.Name = "AttendanceDetails_AttendanceLog";
                ReportDatamodel1.Value = ObjTargetDataset.Tables["AttendanceLog"];

                ReportDataSource ReportDatamodel2 = new ReportDataSource();
                ReportDatamodel2.Name = "AttendanceDetails_ReportDetails";
                ReportDatamodel2.Value = ObjTargetDataset.Tables["ReportDetails"];

                ReportDataSource ReportDatamodel3 = new ReportDataSource();
				ReportDatamodel3.Name = "AttendanceDetails_EmployeeAttendance";
                ReportDatamodel3.Value = ObjTargetDataset.Tables["EmployeeAttendance"];

                ReportDataSource ReportDatamodel4 = new ReportDataSource();
                ReportDatamodel4.Name = "AttendanceDetails_Dates";
                ReportDatamodel4.Value = ObjTargetDataset.Tables["Dates"];

                // A fresh viewer is created on every run, so data sources and parameters from an
                // earlier report don't carry over.
                ReportViewer1 = new ReportViewer();
                ReportViewer1.LocalReport.EnableExternalImages = true;
                ReportViewer1.LocalReport.DataSources.Clear();
                ReportViewer1.LocalReport.DataSources.Add(ReportDatamodel1);
                ReportViewer1.LocalReport.DataSources.Add(ReportDatamodel2);
                ReportViewer1.LocalReport.DataSources.Add(ReportDatamodel3);
                ReportViewer1.LocalReport.DataSources.Add(ReportDatamodel4);

                
                // For the Monthly Status title the page field ReportType picks the layout. Each
                // branch sets ReportPath before SetParameters, because parameters are checked
                // against the loaded report definition. Any other ReportType leaves the path unset
                // here.
                if (ReportTitle == "Monthly Status Report")
                {


                    if (ReportType == "Detailed Work Duration")
                    {
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode);
                        this.ReportViewer1.LocalReport.ReportPath = "Reports/WorkDurationReport.rdlc";
                        this.ReportViewer1.LocalReport.SetParameters(ReportParameters);

                    }
                    else if (ReportType == "Basic Report")
                    {
                        ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_BasicReport.rdlc";
                        string rptGroupType;
                        // The Basic Report layout always receives "Department Wise" as its
                        // grouping parameter.
                        rptGroupType = "Department Wise";
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("RpGroupType", rptGroupType);
                        ReportParameters.Add(parameterCompanycode);
                        ReportParameter parameterCompanycode1 = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode1);

                        ReportViewer1.LocalReport.SetParameters(ReportParameters);
                    }
                    else if (ReportType == "Summary Report")
                    {
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode);
                        ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyStatus_SummraryReport.rdlc";
                        ReportViewer1.LocalReport.SetParameters(ReportParameters);
                    }
                    else if (ReportType == "Periodwise Report")
                    {
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode);
                        ReportViewer1.LocalReport.ReportPath = "Reports/PeriodWiseReport.rdlc";
                        ReportViewer1.LocalReport.SetParameters(ReportParameters);
                    }
                    else if (ReportType == "Basic Work Duration")
                    {
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode);
                        this.ReportViewer1.LocalReport.ReportPath = "Reports/BasicWorkDurationReport.rdlc";
                        this.ReportViewer1.LocalReport.SetParameters(ReportParameters);
                    }
                    else if (ReportType == "OT Summary")
                    {
                        List<ReportParameter> ReportParameters = new List<ReportParameter>();
                        ReportParameter parameterCompanycode = new ReportParameter("ShowLogo", ShowLogo);
                        ReportParameters.Add(parameterCompanycode);
                        ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyOTReport.rdlc";
                        this.ReportViewer1.LocalReport.SetParameters(ReportParameters);
                    }
                } //'MONTHLY STATUS REORT

                // The muster roll and both Form J layouts get no report parameters, so the logo
                // checkbox has no effect on them.
                if (ReportTitle == "MUSTER ROLL CUM WAGES REGISTER")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/MusterRoll.rdlc";
                }

                if (ReportTitle == "FORM J")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/FormJ.rdlc";
                }

                if (ReportTitle == "Detailed Form J Report")
                {
                    ReportViewer1.LocalReport.ReportPath = "Reports/DetailedFormJ.rdlc";
                }
                
                // The employee row count is read before release. Both branches clear, dispose and
                // null the source and target datasets, so any later use of ObjSourceDataset must
                // reload it through LoadReportData. Only a non-empty employee table leads to
                // GeneratePDFReport.
                if (ObjTargetDataset.Tables["EmployeeAttendance"].Rows.Count > 0)
                {
                    ObjSourceDataset.Tables.Clear();
                    ObjSourceDataset.Dispose();
                    ObjSourceDataset = null;
                    ObjTargetDataset.Tables.Clear();
                    ObjTargetDataset.Dispose();
                    ObjTargetDataset = null;
                    GeneratePDFReport();
                }
                else
                {
                    ObjSourceDataset.Tables.Clear();
                    ObjSourceDataset.Dispose();
                    ObjSourceDataset = null;
                    ObjTargetDataset.Tables.Clear();
                    ObjTargetDataset.Dispose();
                    ObjTargetDataset = null;
                    DisplayMessageBox("No Record Exists.");
                }
            }
            else
            {
                // Reached when the date-filtered log query returned no rows.
                DisplayMessageBox("No AttendanceLog exists .");
            }
        }

    }
	

	/// <summary>
	/// Builds one EmployeeAttendance row for objEmployee covering Days + 1 days from Fromdate,
	/// where n is the 1-based day number. Each day writes the status code to column "n", the in
	/// time to "nd1", the out time to "nd2", and work duration plus overtime to "nd5". It also
	/// totals present days, leave and overtime worked on weekly-off days. The row is added to
	/// dsTarget only if the employee has at least one log row in the source.
	/// </summary>
	private void CalculateFormJdetails(Employee objEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow Targetrow;

        Targetrow = dsTarget.Tables["EmployeeAttendance"].NewRow();

        // Only the numbered status columns are created at runtime. Every other column written
        // here, the "d1", "d2" and "d5" day columns included, must already exist in the
        // EmployeeAttendance table, or the assignment throws.
        Targetrow["EmployeeId"] = objEmployee.EmployeeId;
        Targetrow["EmployeeCode"] = objEmployee.EmployeeCode;
        Targetrow["EmployeeName"] = objEmployee.EmployeeName;
        Targetrow["Department"] = objEmployee.DepartmentSName;
        Targetrow["Company"] = objEmployee.CompanySName + "," + objEmployee.CompanyAddress;
        Targetrow["Designation"] = objEmployee.Designation;


        // Any gender value other than "Female", empty included, is written as "M".
        if (objEmployee.Gender == "Female")
        {
            Targetrow["Sex"] = "F";
        }
        else
        {
            Targetrow["Sex"] = "M";
        }
        if (objEmployee.DOB.ToString("yyyy-MM-dd") != "1900-01-01")
        {
            // A 1900-01-01 date of birth is treated as unknown and leaves Age unset; otherwise Age
            // is the number of completed years up to today's date, so a birthday later this year
            // is not yet counted.
            Targetrow["Age"] = CompletedYears(objEmployee.DOB);
        }
        Targetrow["Designation"] = objEmployee.Designation;

	int iCounter = 0;

        // The Start Date Is Set To Tempdate As A Base From Where Days Are Counted And Date Is Altered.

	DateTime TempDate = Fromdate;
	double TotalPresent = 0.0;
        double TotalLeave = 0.0;
        int TotalWeekendOT = 0;
        // Collects the days of the month on which overtime fell on a weekly off, each followed by
        // a comma, e.g. "6,13,".
        string DaysOnWhichWeekEndWorked = "";


        var objDateTime = new eTimeTrackLiteLibrary.Utilities.DateFormat();

        bool DetailsPresent = false;
        // Narrows the source log to this employee once; the per-day views below filter a copy of
        // this view by date.
        DataView dv = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId.ToString(), "", DataViewRowState.CurrentRows);
        
        for (iCounter = 0; iCounter <= Days; iCounter++)
        {

            

            // ToTable copies the employee's rows into a new table on each pass, and the #
            // delimiters mark a date literal in DataView filter syntax. The equality match on
            // AttendanceDate needs the stored dates to carry no time part.
            DataView dv1 = new DataView(dv.ToTable(), "AttendanceDate=#" + TempDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

            //Check if the Column Already Exists In the Data Source. If It Does Not Exist, Then Add it. Used To Avoid Any Duplication of Columns.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(iCounter + 1).ToString()] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((iCounter + 1).ToString());
            }

            // A day is filled only when exactly one log row matches; no row, or more than one,
            // leaves its columns empty and adds nothing to the totals.
            if (dv1.Count == 1)
            {
                // Shift and break times come from the first matched day whose ShiftId is not 1, 3
                // or 4. After that DetailsPresent stays true, and later days don't overwrite them.
                if (DetailsPresent == false & Convert.ToInt32(dv1[0]["ShiftId"]) != 1 & Convert.ToInt32(dv1[0]["ShiftId"]) != 3 & Convert.ToInt32(dv1[0]["ShiftId"]) != 4)
                {
                    Targetrow["ShiftBeginTime"] = Convert.ToString(dv1[0]["BeginTime"]);
                    Targetrow["ShiftEndTime"] = Convert.ToString(dv1[0]["EndTime"]);
                    if (!(Convert.ToString(dv1[0]["Break1BeginTime"]) == null))
                    {
                        Targetrow["BreakBeginTime"] = Convert.ToString(dv1[0]["Break1BeginTime"]);
                    }
                    if (!(Convert.ToString(dv1[0]["Break1EndTime"]) == null))
                    {
                        Targetrow["BreakEndTime"] = Convert.ToString(dv1[0]["Break1EndTime"]);
                    }
                    // Break duration in minutes is computed only when both break times are
                    // non-blank; for example, 13:00 to 13:30 gives 30.
                    if (Convert.ToString(Targetrow["BreakBeginTime"]).Trim() != "" & Convert.ToString(Targetrow["BreakEndTime"]).Trim() != "")
                    {
                        Targetrow["BreakDuration"] = DateAndTime.DateDiff(DateInterval.Minute, Convert.ToDateTime(Targetrow["BreakBeginTime"]), Convert.ToDateTime(Targetrow["BreakEndTime"]), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);
                    }

                    
                    DetailsPresent = true;

                }
                // Present and LeaveDuration are summed as doubles, so fractional day values keep
                // their fractions in the totals.
                TotalPresent = TotalPresent + Convert.ToDouble(dv1[0]["Present"]);
                TotalLeave = TotalLeave + Convert.ToDouble(dv1[0]["LeaveDuration"]);
		        Targetrow[(iCounter + 1).ToString()] = Convert.ToString(dv1[0]["StatusCode"]);

                // A duration that formats as "00:00" is stored as an empty string, so the overtime
                // step below can tell it apart from a real duration.
                if (objDateTime.ConvertMinuteToProperFormat(Convert.ToInt32(dv1[0]["Duration"])) != "00:00")
                {
                    Targetrow[(iCounter + 1) + "d5"] = Convert.ToInt32(dv1[0]["Duration"]);
                }
                else
                {
                    Targetrow[(iCounter + 1) + "d5"] ="";
                }

                // A time of exactly "00:00" counts as no punch and leaves the column empty.
                if (Convert.ToDateTime(dv1[0]["InTime"]).ToString("HH:mm") != "00:00")
                {
                    Targetrow[(iCounter + 1) + "d1"] = Convert.ToDateTime(dv1[0]["InTime"]).ToString("HH:mm");
                }

                if (Convert.ToDateTime(dv1[0]["OutTime"]).ToString("HH:mm") != "00:00")
                {
                    // A missed out-punch blanks the out time even when OutTime has a value.
                    if (Convert.ToBoolean(dv1[0]["MissedOutPunch"]))
                    {
                        Targetrow[(iCounter + 1) + "d2"] = "";
                    }
                    else
                    {
                        Targetrow[(iCounter + 1) + "d2"] = Convert.ToDateTime(dv1[0]["OutTime"]).ToString("HH:mm");
                    }

                }

                // Overtime is added to the day's duration in minutes before formatting: Duration
                // 480 and OverTime 60 give 540, which is then passed to
                // ConvertMinuteToProperFormat. With no duration the overtime alone is used, and
                // with neither the column becomes "00:00".
                int ot = Convert.ToInt32(dv1[0]["OverTime"]);
		
                if (ot != 0)
                {
                    if (Convert.ToString(Targetrow[(iCounter + 1) + "d5"]) == "")
                    {
                        Targetrow[(iCounter + 1) + "d5"] = ot;
                    }
                    else
                    {
                        Targetrow[(iCounter + 1) + "d5"] = Convert.ToInt32(Targetrow[(iCounter + 1) + "d5"]) + ot;
                    }
                }
                if (Convert.ToString(Targetrow[(iCounter + 1) + "d5"]) != "")
                {
                    Targetrow[(iCounter + 1) + "d5"] = objDateTime.ConvertMinuteToProperFormat(Convert.ToInt32(Targetrow[(iCounter + 1) + "d5"]));
                }
                else
                {
                    Targetrow[(iCounter + 1) + "d5"] = "00:00";
                }

                // Overtime on a weekly-off day (WeeklyOff = 1) is also totalled on its own and the
                // day recorded; for example, 90 minutes on the 6th and 30 on the 13th give 120
                // minutes and "6,13,".
                if ((Convert.ToInt32(dv1[0]["WeeklyOff"]) == 1) & ot>0)
                {
                            TotalWeekendOT = TotalWeekendOT + ot;
                            DaysOnWhichWeekEndWorked = DaysOnWhichWeekEndWorked + TempDate.Day + ",";
                }
                

            }
	    dv1.Dispose();
            dv1 = null;
            // The date moves on every pass, matched or not, so column n always stands for Fromdate
            // plus n - 1 days.
            TempDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempDate);
        }

        Targetrow["LeaveTaken"] = TotalLeave;
        Targetrow["PresentDays"] = TotalPresent;
        // Weekend overtime minutes go through the same formatter as the daily "d5" columns.
        Targetrow["TotalWeekendHours"] = objDateTime.ConvertMinuteToProperFormat(TotalWeekendOT);
        Targetrow["DaysOnWhichWeekEndWorked"] = DaysOnWhichWeekEndWorked;
        // The day columns for the range have been added even when this employee's row is dropped.
        if (dv.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(Targetrow);
        }
	dv.Dispose();
        dv = null;
    }


    /// <summary>
    /// Builds the plain muster roll row for objEmployee. It uses the same day walk and column
    /// numbering as the Form J builder, but records only the status code for each day. The row
    /// keeps shift and break times, without a break duration, plus total present days and leave. It
    /// is added only when the employee has at least one log row.
    /// </summary>
    private void CalculateBasicMusterRoll(Employee objEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {

        DataRow Targetrow;

        Targetrow = dsTarget.Tables["EmployeeAttendance"].NewRow();

        Targetrow["EmployeeId"] = objEmployee.EmployeeId;
        Targetrow["EmployeeCode"] = objEmployee.EmployeeCode;
        Targetrow["EmployeeName"] = objEmployee.EmployeeName;
        Targetrow["Department"] = objEmployee.DepartmentSName;
        Targetrow["Company"] = objEmployee.CompanySName + "," + objEmployee.CompanyAddress;
        Targetrow["Designation"] = objEmployee.Designation;
        if (objEmployee.Gender == "Female")
        {
            Targetrow["Sex"] = "F";
        }
        else
        {
            Targetrow["Sex"] = "M";
        }
        if (objEmployee.DOB.ToString("yyyy-MM-dd") != "1900-01-01")
        {
            Targetrow["Age"] = CompletedYears(objEmployee.DOB);
        }

            Targetrow["Designation"] = objEmployee.Designation;
        
        int iCounter = 0;



        // The Start Date Is Set To Tempdate As A Base From Where Days Are Counted And Date Is Altered.

        DateTime TempDate = Fromdate;
        double TotalPresent = 0;
        double TotalLeave = 0;
        var objDateTime = new eTimeTrackLiteLibrary.Utilities.DateFormat();

        bool DetailsPresent = false;

        DataView dv = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId.ToString(), "", DataViewRowState.CurrentRows);

        for (iCounter = 0; iCounter <= Days; iCounter++)
        {

            DataView dv1 = new DataView(dv.ToTable(), "AttendanceDate=#" + TempDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

            //Check if the Column Already Exists In the Data Source. If It Does Not Exist, Then Add it. Used To Avoid Any Duplication of Columns.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(iCounter + 1).ToString()] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((iCounter + 1).ToString());
            }

            // Same single-match rule as the Form J builder: days with zero or several log rows
            // stay blank.
            if (dv1.Count == 1)
            {
                if (DetailsPresent == false & Convert.ToInt32(dv1[0]["ShiftId"]) != 1 & Convert.ToInt32(dv1[0]["ShiftId"]) != 3 & Convert.ToInt32(dv1[0]["ShiftId"]) != 4)
                {
                    Targetrow["ShiftBeginTime"] = Convert.ToString(dv1[0]["BeginTime"]);
                    Targetrow["ShiftEndTime"] = Convert.ToString(dv1[0]["EndTime"]);
                    if (!(Convert.ToString(dv1[0]["Break1BeginTime"]) == null))
                    {
                        Targetrow["BreakBeginTime"] = Convert.ToString(dv1[0]["Break1BeginTime"]);
                    }
                    if (!(Convert.ToString(dv1[0]["Break1EndTime"]) == null))
                    {
                        Targetrow["BreakEndTime"] = Convert.ToString(dv1[0]["Break1EndTime"]);
                    }
                    
                    DetailsPresent = true;

                }                
                // Status codes go into columns "1" to Days + 1, each created above the first time
                // any call reaches that day.
                Targetrow[(iCounter + 1).ToString()] = Convert.ToString(dv1[0]["StatusCode"]);
                TotalPresent = TotalPresent + Convert.ToDouble(dv1[0]["Present"]);
                TotalLeave = TotalLeave + Convert.ToDouble(dv1[0]["LeaveDuration"]);

            }
	    dv1.Dispose();
            dv1 = null;
            TempDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempDate);
        }

        Targetrow["LeaveTaken"] = TotalLeave;
        Targetrow["PresentDays"] = TotalPresent;
        if (dv.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(Targetrow);
        }
	dv.Dispose();
        dv = null;
        
    }

	
/// <summary>
/// Restricts FilterExpression to log rows whose AttendanceDate lies between FromDate and ToDate,
/// both ends inclusive, and loads them through ReportManagement. For example, "EmployeeId in (1,2)"
/// becomes that condition followed by "and AttendanceDate &gt;= #...# and AttendanceDate &lt;=
/// #...#". The dataset is filled by reference, so the caller's field receives the result.
/// </summary>
private void LoadReportData(string FilterExpression, string FromDate, string ToDate, ref DataSet ObjSourceDataset)
    {
        FilterExpression = FilterExpression + " and AttendanceDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#";
        ErrorObj objError = new ErrorObj();

        ReportManagement.LoadReportData(FilterExpression, ref objError, ref ObjSourceDataset);

        // An error message is shown to the user, but the method still returns normally, and the
        // caller goes on to check the row count.
        if (objError.Message != "")
        {
            DisplayMessageBox(objError.Message);
        }
    }
    /// <summary>
    /// Extends FilterExpression with a condition that matches records whose FromDate to ToDate
    /// period overlaps the given window, because the record starts inside it, ends inside it, or
    /// spans it. For a window from day 10 to day 20, a record from day 5 to day 12 matches through
    /// its end date. A record from day 1 to day 30 matches through the third clause.
    /// </summary>
    public string DatewiseFilterExpressionwithFromDateAndTodate(string FilterExpression, System.DateTime FromDate, System.DateTime ToDate)
    {

        string functionReturnValue = null;
        //- Check Condition If FromDate Is Greater Than ToDate
        if (FromDate.ToString("yyyy-MM-dd").CompareTo(ToDate.ToString("yyyy-MM-dd")) > 0)
        {
            //- Display Message
            DisplayMessageBox("FromDate should Be less than ToDate");
        }

        // Comparing yyyy-MM-dd strings orders dates the same way as the dates themselves, ignoring
        // time of day. The message for a reversed range doesn't stop the method; the expression is
        // still built and returned.
        FilterExpression = FilterExpression + " and ((FromDate >= #" + FromDate.ToString("yyyy-MM-dd") + "# and ";

        FilterExpression = FilterExpression + " FromDate <= #" + ToDate.ToString("yyyy-MM-dd") + "#) or ";

        FilterExpression = FilterExpression + " (ToDate >= #" + FromDate.ToString("yyyy-MM-dd") + "# and ";

        FilterExpression = FilterExpression + " ToDate <= #" + ToDate.ToString("yyyy-MM-dd") + "# ) or ";

        FilterExpression = FilterExpression + " (FromDate <= #" + FromDate.ToString("yyyy-MM-dd") + "# and ";

        // The outer parentheses keep the three OR clauses grouped, so they are ANDed as a whole
        // with the caller's condition.
        FilterExpression = FilterExpression + " ToDate >= #" + ToDate.ToString("yyyy-MM-dd") + "# ))";

        functionReturnValue = FilterExpression;

        return functionReturnValue;

    }
	#endregion "Report Function "

}
#endregion "Partial Class"
