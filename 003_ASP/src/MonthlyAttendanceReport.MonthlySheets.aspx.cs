/*
 * Turns daily attendance rows into monthly report rows and sets up the page's report inputs. Each
 * Calculate* builder reads per-day rows from the first table of a source DataSet and appends one
 * row to the target's "EmployeeAttendance" table, adding day-numbered columns ("1", "2", … and
 * suffixed forms such as "1d1") the first time they are needed. Because those columns persist on
 * the shared target table, every later row sees the full set of day columns. calculateAttendance
 * runs the library's attendance calculation for the filtered employees, LoadReportData fetches
 * rows for a date range, GetReportDetails adds the report header row, and LoadMonthYearForReport
 * fills the month and year pickers.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using Microsoft.VisualBasic;

public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page
{
    /// <summary>
    /// Builds one first-in/last-out row for an employee. The loop runs from 0 to Days inclusive, so
    /// Days+1 dates are covered starting at Fromdate. For example, Days=29 fills columns "1" to
    /// "30". Fromdate is a value parameter, so advancing it here leaves the caller's date
    /// unchanged.
    /// </summary>
    private void CalculateMonthlyFirstInDetails(Employee objEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow NewRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        NewRow["EmployeeId"] = objEmployee.EmployeeId;
        NewRow["EmployeeCode"] = objEmployee.EmployeeCode;
        NewRow["EmployeeName"] = objEmployee.EmployeeName;
        NewRow["Department"] = objEmployee.DepartmentSName;
        NewRow["Company"] = objEmployee.CompanySName;
        NewRow["CompanyLogo"] = objEmployee.CompanyLogo;
        int i;
        int TotalDays = 0;
        double Present = 0;
        double Absent = 0;
        double WeeklyOff = 0;
        double LeaveDuration = 0;
        double Holiday = 0;
        double SpecialOff = 0;
        double LateBy = 0;
        int tempTotalLateBy = 0;
        DateFormat objDateFormat = new DateFormat();
        // The EmployeeId is put into the filter without quotes, so the source column must be
        // numeric for the comparison to match.
        DataView PresentDataView = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", DataViewRowState.CurrentRows);

        for (i = 0; i <= Days; i++)
        {
            // The filter compares AttendanceDate with midnight of the current date, so a row only
            // matches when its AttendanceDate has no time part. ToTable copies the employee's rows
            // again on each iteration.
            DataView View1 = new DataView(PresentDataView.ToTable(), "AttendanceDate=#" + Fromdate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
            // Each column is added only if it is missing, so repeated calls for many employees
            // reuse one set of day columns. This method writes only the d1 and d2 columns.
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1))] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)));
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d1"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d1");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d2"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d2");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d3"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d3");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d4"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d4");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d5"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d5");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d6"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d6");
            }
            if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d7"] == null))
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d7");
            }
            // A day is used only when exactly one row matches it. No row, or duplicate rows for
            // the same date, leave that day blank and out of every total.
            if ((View1.Count == 1))
            {
                TotalDays = TotalDays + 1;
                Present = Present + System.Convert.ToDouble(View1[0]["Present"]);
                Absent = Absent + System.Convert.ToDouble(View1[0]["Absent"]);
                // WeeklyOff and Holiday go through ToInt32, which rounds fractional values, while
                // Present, Absent and LeaveDuration keep their fractions.
                WeeklyOff = WeeklyOff + System.Convert.ToInt32(View1[0]["WeeklyOff"]);
                LeaveDuration = LeaveDuration + System.Convert.ToDouble(View1[0]["LeaveDuration"]);
                Holiday = Holiday + System.Convert.ToInt32(View1[0]["Holiday"]);
                // An InTime that formats as "00:00" is treated as no punch and left blank, so a
                // real punch at exactly midnight also shows as blank.
                if ((string.CompareOrdinal(System.Convert.ToDateTime(View1[0]["InTime"]).ToString("HH:mm"), "00:00") != 0))
                {
                    NewRow[Convert.ToString((i + 1)) + "d1"] = Convert.ToDateTime(View1[0]["InTime"]).ToString("HH:mm");
                }
                if ((string.CompareOrdinal(System.Convert.ToDateTime(View1[0]["OutTime"]).ToString("HH:mm"), "00:00") != 0))
                {
                    // When the row is flagged as a missed out punch, an empty string is written in
                    // place of the stored OutTime.
                    if (Convert.ToBoolean(View1[0]["MissedOutPunch"]))
                    {
                        NewRow[Convert.ToString((i + 1)) + "d2"] = "";
                    }
                    else
                    {
                        NewRow[Convert.ToString((i + 1)) + "d2"] = Convert.ToDateTime(View1[0]["OutTime"]).ToString("HH:mm");
                    }
                }


                // The flag is parsed from its text form, so only "True" or "False" (in any case)
                // are accepted. Any other text, including the empty text of a DBNull, throws a
                // FormatException.
                if (Convert.ToBoolean(View1[0]["IsonSpecialOff"].ToString()))
                {
                    SpecialOff = SpecialOff + 1;
                }
                // A day counts as late when the formatted LateBy differs from "00:00". The LateBy
                // column therefore holds a count of late days, not a total duration.
                if ((string.CompareOrdinal(objDateFormat.ConvertMinuteToProperFormat(System.Convert.ToInt32(View1[0]["LateBy"])), "00:00") != 0))
                {
                    tempTotalLateBy = tempTotalLateBy + 1;
                }
            }
            View1.Dispose();
            View1 = null;
            Fromdate = DateAndTime.DateAdd(DateInterval.Day, 1d, Fromdate);
        }

        // The row is added whenever the employee has any source rows at all, even if none fall on
        // the dates in the loop. PayDays here carries the count of special-off days.
        if ((PresentDataView.Count > 0))
        {
            NewRow["PresentDays"] = Convert.ToString(Present);
            NewRow["AbsentDays"] = Convert.ToString(Absent);
            NewRow["WeeklyOff"] = Convert.ToString(WeeklyOff);
            NewRow["Holidays"] = Convert.ToString(Holiday);
            NewRow["LeaveDays"] = Convert.ToString(LeaveDuration);
            NewRow["PayDays"] = Convert.ToString(SpecialOff);
            NewRow["LateBy"] = Convert.ToString(tempTotalLateBy);
            NewRow["TotalDays"] = Convert.ToString(TotalDays);
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(NewRow);
        }
        PresentDataView.Dispose();
        PresentDataView = null;
    }

    /// <summary>
    /// Builds one summary row per designation and company. The designation text goes into
    /// EmployeeId and the employee count into EmployeeCode. For each date, the d6 column holds how
    /// many rows count as a plain present day.
    /// </summary>
    private void CalculateMonthlySheetDesignationSummary(string strCompany, string strDesignation, string strTotalEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow NewRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        NewRow["EmployeeId"] = strDesignation;
        NewRow["EmployeeCode"] = strTotalEmployee;
        int i;
        double tempTotalGoodSheed = 0;
        double tempTotalSheed = 0;
        double TotalDays = 0;
        DateFormat objDateFormat = new DateFormat();
        bool FoundRecord = false;

        // Single quotes are doubled so that designation or company text containing an apostrophe
        // still forms a valid string literal in the filter. A null value becomes an empty string.
        DataView FilteredDataView = new DataView(dsSource.Tables[0], "Designation='" + (strDesignation ?? "").Replace("'", "''") + "' and CompanyId='" + (strCompany ?? "").Replace("'", "''") + "'", "", DataViewRowState.CurrentRows);
        if ((FilteredDataView.Count > 0))
        {
            NewRow["Company"] = FilteredDataView[0]["CompanySName"];
            for (i = 0; i <= Days; i++)
            {
                // Only rows with Present above zero and no absence, leave, holiday or weekly off
                // are counted. For example, four such rows on the third date give "3d6" = "4" and
                // add 4 to TotalDays.
                DataView View1 = new DataView(FilteredDataView.ToTable(), "Present>0 and Absent=0 and LeaveDuration=0 and Holiday=0 and WeeklyOff=0 and AttendanceDate=#" + Fromdate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

                if ((dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1)) + "d6"] == null))
                {
                    dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)) + "d6");
                }

                if ((View1.Count > 0))
                {
                    FoundRecord = true;
                    NewRow[Convert.ToString((i + 1)) + "d6"] = View1.Count.ToString();
                    TotalDays = TotalDays + View1.Count;
                }
                else
                {
                    // FoundRecord is also set on days with no match, so the row is added whenever
                    // the designation and company filter finds any rows. Days with no match show
                    // 0.
                    FoundRecord = true;
                    NewRow[Convert.ToString((i + 1)) + "d6"] = 0;
                    TotalDays = TotalDays + 0;
                }

                View1.Dispose();
                View1 = null;
                Fromdate = DateAndTime.DateAdd(DateInterval.Day, 1d, Fromdate);
            }
            if (FoundRecord == true)
            {
                NewRow["TotalDays"] = Convert.ToString(TotalDays);
                dsTarget.Tables["EmployeeAttendance"].Rows.Add(NewRow);
            }
        }
        FilteredDataView.Dispose();
        FilteredDataView = null;
    }

    /// <summary>
    /// Builds a status-code row per employee, with one StatusCode in each day column, along with
    /// totals, lists of late and early days, and leave counts by type.
    /// </summary>
    private void CalculateCustomMonthlyStatusReport(Employee objEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow NewRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        NewRow["EmployeeId"] = objEmployee.EmployeeId;
        NewRow["EmployeeCode"] = objEmployee.EmployeeCode;
        NewRow["EmployeeName"] = objEmployee.EmployeeName;
        NewRow["Department"] = objEmployee.DepartmentSName;
        NewRow["Company"] = objEmployee.CompanySName;
        NewRow["Grade"] = objEmployee.Grade;
        NewRow["Team"] = objEmployee.Team;
        NewRow["Category"] = objEmployee.CategorySName;
        NewRow["Location"] = objEmployee.Location;
        NewRow["EmployementType"] = objEmployee.EmployementType;
        NewRow["CompanyLogo"] = objEmployee.CompanyLogo;
        int i;
        double TotalPresentDays = 0;
        double TotalAbsentDays = 0;
        int WeeklyOff = 0;
        int Holidays = 0;
        double TotalLeaveDays = 0;
        double WeeklyOffPresentdays = 0;
        double HolidayPresentdays = 0;
        string TotalLateBy = "";
        string EarlyBy = "";
        double CL = 0;
        double PL = 0;
        double OtherLeave = 0;
        DateFormat objDateFormat = new DateFormat();
        double PayDays = 0;

        DataView PresentDataView = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", DataViewRowState.CurrentRows);
        // Employees with no source rows get no row at all, and no day columns are added for them.
        if ((PresentDataView.Count > 0))
        {
            for (i = 0; i <= Days; i++)
            {
                if (dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1))] == null)
                {
                    dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)));
                }
                DataView View1 = new DataView(PresentDataView.ToTable(), "AttendanceDate=#" + Fromdate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
                if (View1.Count == 1)
                {
                    NewRow[Convert.ToString((i + 1))] = Convert.ToString(View1[0]["StatusCode"]);
                    TotalPresentDays = TotalPresentDays + System.Convert.ToDouble(View1[0]["Present"]);
                    TotalAbsentDays = TotalAbsentDays + System.Convert.ToDouble(View1[0]["Absent"]);
                    WeeklyOff = WeeklyOff + System.Convert.ToInt32(View1[0]["WeeklyOff"]);
                    TotalLeaveDays = TotalLeaveDays + System.Convert.ToDouble(View1[0]["LeaveDuration"]);
                    Holidays = Holidays + System.Convert.ToInt32(View1[0]["Holiday"]);
                    // The non-short-circuit & evaluates both conversions, so a null value in
                    // either column throws even when the other test alone would be false.
                    if ((System.Convert.ToDouble(View1[0]["Present"]) > 0 & System.Convert.ToInt32(View1[0]["WeeklyOff"]) > 0))
                    {
                        WeeklyOffPresentdays = WeeklyOffPresentdays + System.Convert.ToDouble(View1[0]["Present"]);
                    }
                    if ((System.Convert.ToDouble(View1[0]["Present"]) > 0 & System.Convert.ToInt32(View1[0]["Holiday"]) > 0))
                    {
                        HolidayPresentdays = HolidayPresentdays + System.Convert.ToDouble(View1[0]["Present"]);
                    }
                    if ((Convert.ToDouble(View1[0]["LateBy"]) > 0))
                    {
                        DateTime argvalue = Convert.ToDateTime(View1[0]["InTime"]);
                        string LateIn;
                        LateIn = argvalue.ToString("HH:mm");
                        // Appends a line such as "05 Mon 09:42", made of the day of month, the
                        // short weekday and the in-time, followed by CRLF. The stored text lists
                        // the punch times of late days rather than the minutes late.
                        TotalLateBy = TotalLateBy + Convert.ToDateTime(View1[0]["AttendanceDate"]).ToString("dd") + " " + Convert.ToDateTime(View1[0]["AttendanceDate"]).ToString("ddd") + " " + LateIn + Constants.vbCrLf;
                    }
                    if ((Convert.ToDouble(View1[0]["EarlyBy"]) > 0))
                    {
                        DateTime argvalue1 = Convert.ToDateTime(View1[0]["OutTime"]);
                        string EarlyOut;
                        EarlyOut = argvalue1.ToString("HH:mm");
                        EarlyBy = EarlyBy + Convert.ToDateTime(View1[0]["AttendanceDate"]).ToString("dd") + " " + Convert.ToDateTime(View1[0]["AttendanceDate"]).ToString("ddd") + " " + EarlyOut + Constants.vbCrLf;
                    }
                    // Leave types are counted per day, not by LeaveDuration, so a half-day CL adds
                    // 1 to CL.
                    if ((Convert.ToString(View1[0]["LeaveType"]) == "CL"))
                    {
                        CL = CL + 1;
                    }
                    if ((Convert.ToString(View1[0]["LeaveType"]) == "PL"))
                    {
                        PL = PL + 1;
                    }
                    // OtherLeave counts any non-empty leave code other than CL and PL.
                    if ((Convert.ToString(View1[0]["LeaveType"]) != "") && ((Convert.ToString(View1[0]["LeaveType"]) != "PL") && (Convert.ToString(View1[0]["LeaveType"]) != "CL")))
                    {
                        OtherLeave = OtherLeave + 1;
                    }
                }
                View1.Dispose();
                View1 = null;
                Fromdate = DateAndTime.DateAdd(DateInterval.Day, 1d, Fromdate);
            }
            // TotalDays is the full span regardless of data. PayDays subtracts only weekly offs
            // and holidays, never absences. For example, Days=30 gives 31 days, and with 4 weekly
            // offs and 1 holiday PayDays is 26.
            double TotalDays = Days + 1;
            PayDays = TotalDays - (WeeklyOff + Holidays);

            NewRow["PresentDays"] = Convert.ToString(TotalPresentDays);
            NewRow["AbsentDays"] = Convert.ToString(TotalAbsentDays);
            NewRow["WeeklyOff"] = Convert.ToString(WeeklyOff);
            NewRow["Holidays"] = Convert.ToString(Holidays);
            NewRow["LeaveDays"] = Convert.ToString(TotalLeaveDays);
            NewRow["WeeklyOffPresent"] = Convert.ToString(WeeklyOffPresentdays);
            NewRow["HolidayPresent"] = Convert.ToString(HolidayPresentdays);
            NewRow["LateBy"] = TotalLateBy;
            NewRow["EarlyBy"] = EarlyBy;
            NewRow["TotalDays"] = Convert.ToString(TotalDays);
            NewRow["PayDays"] = Convert.ToString(PayDays);
            NewRow["CL"] = Convert.ToString(CL);
            NewRow["PL"] = Convert.ToString(PL);
            NewRow["OtherLeave"] = Convert.ToString(OtherLeave);
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(NewRow);
        }
        PresentDataView.Dispose();
        PresentDataView = null;
    }

    /// <summary>
    /// Counts late arrivals and early departures beyond a grace value taken from the page. The
    /// value written to TotalDays is the number of days with any lateness, grace or not.
    /// </summary>
    private void CalculateMonthlyLateArrivalEarlyDepartureReport(Employee objEmployee, int Days, System.DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow NewRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        NewRow["EmployeeId"] = objEmployee.EmployeeId;
        NewRow["EmployeeCode"] = objEmployee.EmployeeCode;
        NewRow["EmployeeName"] = objEmployee.EmployeeName;
        NewRow["Department"] = objEmployee.DepartmentSName;
        NewRow["Company"] = objEmployee.CompanySName;
        NewRow["Grade"] = objEmployee.Grade;
        NewRow["Team"] = objEmployee.Team;
        NewRow["Category"] = objEmployee.CategorySName;
        NewRow["Location"] = objEmployee.Location;
        NewRow["EmployementType"] = objEmployee.EmployementType;
        NewRow["CompanyLogo"] = objEmployee.CompanyLogo;
        int i;
        double TotalPresentDays = 0;
        double TotalAbsentDays = 0;
        int WeeklyOff = 0;
        int Holidays = 0;
        double TotalLeaveDays = 0;
        double WeeklyOffPresentdays = 0;
        double HolidayPresentdays = 0;
        double TotalLateBy = 0;
        double EarlyBy = 0;
        DateFormat objDateFormat = new DateFormat();
        double PayDays = 0;

        DataView PresentDataView = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", DataViewRowState.CurrentRows);
        if ((PresentDataView.Count > 0))
        {
            for (i = 0; i <= Days; i++)
            {
                if (dsTarget.Tables["EmployeeAttendance"].Columns[Convert.ToString((i + 1))] == null)
                {
                    dsTarget.Tables["EmployeeAttendance"].Columns.Add(Convert.ToString((i + 1)));
                }

                DataView View1 = new DataView(PresentDataView.ToTable(), "AttendanceDate=#" + Fromdate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
                if (View1.Count == 1)
                {
                    NewRow[Convert.ToString((i + 1))] = Convert.ToString(View1[0]["StatusCode"]);

                    if ((Convert.ToDouble(View1[0]["LateBy"]) > 0))
                    {
                        TotalPresentDays = TotalPresentDays + 1;
                        string LateBy = Convert.ToString(View1[0]["LateBy"]);
                        // The grace value is re-read and parsed for each day, and non-numeric text
                        // throws. The test is strict: with a grace of 10, a LateBy of 10 is not
                        // counted and 11 is.
                        if (Convert.ToDouble(LateBy) > Convert.ToInt32(txt_LateEarlyGraceValue.Value))
                        {
                            TotalLateBy = TotalLateBy + 1;
                        }
                    }
                    if ((Convert.ToDouble(View1[0]["EarlyBy"]) > 0))
                    {
                        string EarlyIn = Convert.ToString(View1[0]["EarlyBy"]);
                        // Early departures use the same grace value and the same strict comparison
                        // as late arrivals.
                        if (Convert.ToDouble(EarlyIn) > Convert.ToInt32(txt_LateEarlyGraceValue.Value))
                        {
                            EarlyBy = EarlyBy + 1;
                        }
                    }
                }
                View1.Dispose();
                View1 = null;
                Fromdate = DateAndTime.DateAdd(DateInterval.Day, 1d, Fromdate);
            }
            NewRow["LateBy"] = Convert.ToString(TotalLateBy);
            NewRow["EarlyBy"] = Convert.ToString(EarlyBy);
            NewRow["TotalDays"] = Convert.ToString(TotalPresentDays);
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(NewRow);
        }
        PresentDataView.Dispose();
        PresentDataView = null;
    }

    /// <summary>
    /// Recalculates attendance for every employee that matches the filter within the logged-in
    /// user's companies. If Session["LoginUser"] is missing, the cast yields null and reading
    /// CompanyIdList throws.
    /// </summary>
    private void calculateAttendance(System.DateTime FromDate, System.DateTime Todate, string FilterExpression)
    {
        ArrayList EmployeeIdList = new ArrayList();
        EmployeeManagement.GetEmployeeIdList(ref EmployeeIdList, ((eTimeTrackLiteLibrary.Data.Admin.User)Session["LoginUser"]).CompanyIdList, FilterExpression, " asc");
        int i = 0;
        DataSet dsLeave = null;
        ErrorObj objError = new ErrorObj();

        // When recalculation is requested, the existing logs for the filter and range are deleted
        // first. If the deletion reports an error, the method shows it and returns without
        // calculating anything.
        if (this.chk_RecalculateAttendance.Checked)
        {
            CalculateAttendenceManagement.DeleteAttendanceLogByFilter(((eTimeTrackLiteLibrary.Data.Admin.User)Session["LoginUser"]).CompanyIdList, FilterExpression, FromDate, Todate, ref objError);
            if (!string.IsNullOrEmpty(objError.Message))
            {
                DisplayMessageBox(objError.Message);
                return;
            }
        }

        // dsLeave is passed by reference into every call, so data loaded for one employee is
        // available to the next. The loop stops at the first employee whose calculation returns a
        // message, leaving later employees uncalculated.
        for (; i < EmployeeIdList.Count; i++)
        {
            string Message = "";
            Message = CalculateAttendenceManagement.CalculateEmployeeAttendance(System.Convert.ToInt32(EmployeeIdList[i]), FromDate, Todate, ref dsLeave, FilterExpression, this.chk_RecalculateAttendance.Checked, false);
            if (!string.IsNullOrEmpty(Message))
            {
                DisplayMessageBox(Message);
                break;
            }
        }
        EmployeeIdList.Clear();
        EmployeeIdList = null;
        // The leave data is cleared and disposed only if some call actually created it.
        if (dsLeave != null)
        {
            dsLeave.Clear();
            dsLeave.Dispose();
        }
        dsLeave = null;
    }
    /// <summary>
    /// The incoming filter must already be a complete expression, because the date clause is
    /// appended with a leading " and ". Both bounds are inclusive and compare against midnight of
    /// FromDate and ToDate.
    /// </summary>
    private void LoadReportData(string FilterExpression, string FromDate, string ToDate, ref DataSet ObjSourceDataset)
    {
        FilterExpression = FilterExpression + " and AttendanceDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#";
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Manage.ReportManagement.LoadReportData(FilterExpression, ref objError, ref ObjSourceDataset);
        // A load error is shown, but execution continues, so ObjSourceDataset is left in whatever
        // state the library call produced.
        if (!string.IsNullOrEmpty(objError.Message))
        {
            DisplayMessageBox(objError.Message);
        }
    }
    private void GetReportDetails(ref AttendanceDetails TargetDataset, string FromDate, string ToDate, string ReportName)
    {
        // The columns are created only while the table has none. The temporary table serves only
        // to list the column names, which are then added by name to the dataset's table.
        if ((TargetDataset.Tables["ReportDetails"].Columns.Count == 0))
        {
            System.Data.DataTable TargetTable = new System.Data.DataTable();
            TargetTable.Columns.Add("ReportName");
            TargetTable.Columns.Add("FromDate");
            TargetTable.Columns.Add("ToDate");
            TargetTable.Columns.Add("PrintDate");
            TargetTable.Columns.Add("UserName");
            TargetTable.Columns.Add("UserRole");
            TargetTable.Columns.Add("Month");
            TargetTable.TableName = "AttendanceDetails_ReportDetails";
            foreach (System.Data.DataColumn col in TargetTable.Columns)
            {
                TargetDataset.Tables["ReportDetails"].Columns.Add(col.ColumnName);
            }
        }

        System.Data.DataRow NewRow = TargetDataset.Tables["ReportDetails"].NewRow();
        NewRow["FromDate"] = Convert.ToDateTime(FromDate).ToString("MMM dd yyyy");
        NewRow["ToDate"] = Convert.ToDateTime(ToDate).ToString("MMM dd yyyy");
        string Reporttypes = null;
        // "Monthly Hour Wise Summary" is shortened to "Hour Wise Summary" for the report title.
        // Every other ReportType is used as it is.
        if ((ReportType == "Monthly Hour Wise Summary"))
        {
            Reporttypes = "Hour Wise Summary";
        }
        else
        {
            Reporttypes = ReportType;
        }
        // For "Random Check Report", ReportName stays unset. Otherwise the title is the plain
        // ReportName when there is no ReportType, the ReportType alone for the first-in report, or
        // "ReportName (type)" in all other cases.
        if ((ReportName != "Random Check Report"))
        {
            if (string.IsNullOrEmpty(ReportType))
            {
                NewRow["ReportName"] = ReportName;
            }
            else if ((ReportType == "Monthly First In Report"))
            {
                NewRow["ReportName"] = ReportType;
            }
            else
            {
                NewRow["ReportName"] = ReportName + " (" + Reporttypes + ")";
            }
        }
        NewRow["PrintDate"] = DateAndTime.Now.ToString("MMM dd yyyy HH:mm");
        NewRow["UserName"] = ((eTimeTrackLiteLibrary.Data.Admin.User)Session["LoginUser"]).Login;
        // Month is the full month name taken from FromDate only, so a range that spans two months
        // shows the first month.
        NewRow["Month"] = Convert.ToDateTime(FromDate).ToString("MMMM");
        TargetDataset.Tables["ReportDetails"].Rows.Add(NewRow);
    }
    /// <summary>
    /// Fills the year and month pickers and preselects the current month. The preselection uses the
    /// month number as text, so the month items must carry values "1" to "12".
    /// </summary>
    private void LoadMonthYearForReport()
    {
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadYearsDropDown(this.drp_SelectYrear);
        System.Web.UI.WebControls.DropDownList tempDropDownList = this.drp_SelectMonth;
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadMonthsDropDown(ref tempDropDownList);
        // The list is passed by ref, so the field is reassigned in case the helper replaced the
        // instance.
        this.drp_SelectMonth = tempDropDownList;
        this.drp_SelectMonth.SelectedValue = Convert.ToString(DateAndTime.Now.Date.Month);
    }
}
