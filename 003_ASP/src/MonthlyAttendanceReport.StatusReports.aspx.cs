/*
 * Turns raw per-day attendance rows into one wide row per employee in the target DataSet's
 * "EmployeeAttendance" table, in one of three layouts: a Form 13 sheet grouped by week, a plain
 * day-by-day status sheet, and a late/early minutes sheet. Each builder filters the source table
 * by employee, then walks the date range one day at a time, writing cells into columns named by
 * day number or by the dictWeekList codes, and adds the row only if the employee has any
 * attendance. The Form 13 builder rebuilds the shared dictWeekList and sets NumberOfWeeksinMonth
 * each time it runs. The selection handler shows and hides the page's date, month/year, logo and
 * grace-value controls to match the chosen report type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing.Printing;
using Microsoft.Reporting.WebForms;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Data.Reports;
using eTimeTrackLiteLibrary.Utilities;
using ClosedXML.Excel;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page
{
    #region "User Defined"
    /// <summary>
    /// Fills dictWeekList with the column name for each weekday/week-index pair (for example "Mon2"
    /// is column "9") and for each weekly total ("week1" to "week6"). Dictionary.Add throws on a
    /// duplicate key, so the dictionary must be empty or new before this runs.
    /// </summary>
    public void LoadDictionaryValuesForReport()
    {
        dictWeekList.Add("Sun1", "1");
        dictWeekList.Add("Mon1", "2");
        dictWeekList.Add("Tue1", "3");
        dictWeekList.Add("Wed1", "4");
        dictWeekList.Add("Thu1", "5");
        dictWeekList.Add("Fri1", "6");
        dictWeekList.Add("Sat1", "7");
        dictWeekList.Add("Sun2", "8");
        dictWeekList.Add("Mon2", "9");
        dictWeekList.Add("Tue2", "10");
        dictWeekList.Add("Wed2", "11");
        dictWeekList.Add("Thu2", "12");
        dictWeekList.Add("Fri2", "13");
        dictWeekList.Add("Sat2", "14");
        dictWeekList.Add("Sun3", "15");
        dictWeekList.Add("Mon3", "16");
        dictWeekList.Add("Tue3", "17");
        dictWeekList.Add("Wed3", "18");
        dictWeekList.Add("Thu3", "19");
        dictWeekList.Add("Fri3", "20");
        dictWeekList.Add("Sat3", "21");
        dictWeekList.Add("Sun4", "22");
        dictWeekList.Add("Mon4", "23");
        dictWeekList.Add("Tue4", "24");
        dictWeekList.Add("Wed4", "25");
        dictWeekList.Add("Thu4", "26");
        dictWeekList.Add("Fri4", "27");
        dictWeekList.Add("Sat4", "28");
        dictWeekList.Add("Sun5", "29");
        dictWeekList.Add("Mon5", "30");
        dictWeekList.Add("Tue5", "31");
        // From Wednesday of week 5 the codes change to the "Nd1" form, and every later key in week
        // 5 and week 6 also uses a letter form.
        dictWeekList.Add("Wed5", "6d1");
        dictWeekList.Add("Thu5", "7d1");
        dictWeekList.Add("Fri5", "8d1");
        dictWeekList.Add("Sat5", "9d1");
        dictWeekList.Add("week1", "1d1");
        dictWeekList.Add("week2", "2d1");
        dictWeekList.Add("week3", "3d1");
        dictWeekList.Add("week4", "4d1");
        dictWeekList.Add("week5", "5d1");
        // Week 6 is the only week whose total code ends in "d9". The Form 13 builder tests for
        // this exact value to choose its week-6 column rules.
        dictWeekList.Add("week6", "8d9");
        dictWeekList.Add("Sun6", "1d9");
        dictWeekList.Add("Mon6", "2d9");
        dictWeekList.Add("Tue6", "3d9");
        dictWeekList.Add("Wed6", "4d9");
        dictWeekList.Add("Thu6", "5d9");
        dictWeekList.Add("Fri6", "6d9");
        dictWeekList.Add("Sat6", "7d9");
    }

    /// <summary>
    /// Formats a minute count as hours:minutes. Hours are not zero-padded, but minutes below an
    /// hour always get a "00:" prefix. For example, 135 gives "2:15", 65 gives "1:05", 45 gives
    /// "00:45" and 7 gives "00:07".
    /// </summary>
    public string ConvertMinuteToProperFormat(int minute)
    {
        // minute / 60 is already integer division, so subtracting hours*60 leaves the minute
        // remainder. Strings.Format with "00" pads that remainder to two digits.
        var str = minute >= 60 ? Conversion.Int(minute / 60) + ":" + Strings.Format(minute - (Conversion.Int(Conversion.Int(minute / 60) * 60)), "00") : (minute < 10 ? "00:0" + minute : "00:" + minute);
        return str;
    }
    #endregion
    /// <summary>
    /// The "Form13 Report" choice switches to month/year pickers and file format index 0. Every
    /// other choice shows the from/to date pickers, selects file format index 1, and relabels the
    /// month/year cells as date labels.
    /// </summary>
    protected void drp_ReportType_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        if (Operators.CompareString(drp_ReportType.Text, "Form13 Report", false) == 0)
        {
            //Form 13 Status Report
            drp_ReportType.Text = "Form13 Report";
            ReportProtoType.Title = "Monthly Form 13 Status Report";
            Drp_FromDateDD.Visible = false;
            Drp_FromDateMM.Visible = false;
            Drp_FromDateYYYY.Visible = false;
            Drp_ToDateDD.Visible = false;
            Drp_ToDateMM.Visible = false;
            Drp_ToDateYYYY.Visible = false;
            drp_SelectYrear.Visible = true;
            drp_SelectMonth.Visible = true;
            tdSelectMonth.InnerText = "Select Month";
            tdSelectYear.InnerText = "SelectYear";
            rbtn_FileFormat.SelectedIndex = 0;
        }
        else
        {
            //Status Report By Proto Tyle            
            Drp_FromDateDD.Visible = true;
            Drp_FromDateMM.Visible = true;
            Drp_FromDateYYYY.Visible = true;
            Drp_ToDateDD.Visible = true;
            Drp_ToDateMM.Visible = true;
            Drp_ToDateYYYY.Visible = true;
            drp_SelectYrear.Visible = false;
            drp_SelectMonth.Visible = false;
            rbtn_FileFormat.SelectedIndex = 1;
            tdSelectMonth.InnerText = "From Date";
            tdSelectYear.InnerText = "To Date";
        }
        // The logo checkbox is shown for every report type except the designation sheet and the
        // CSV export.
        chk_ShowCompanyLogo.Visible = true;
        if (Operators.CompareString(drp_ReportType.Text, "Monthly Sheet Designation", false) == 0)
        {
            chk_ShowCompanyLogo.Visible = false;
        }
        if (Operators.CompareString(drp_ReportType.Text, "CSV Export", false) == 0)
        {
            chk_ShowCompanyLogo.Visible = false;
        }
        // The grace-value label, text box and description appear only for the late arrival/early
        // departure report and are hidden for every other type.
        if (Operators.CompareString(drp_ReportType.Text, "Monthly Late Arrival Early Departure Report", false) == 0)
        {
            lblLateEarlyGraceValue.Visible = true;
            txt_LateEarlyGraceValue.Visible = true;
            lbl_LateEarlyDescription.Visible = true;
        }
        else
        {
            lblLateEarlyGraceValue.Visible = false;
            txt_LateEarlyGraceValue.Visible = false;
            lbl_LateEarlyDescription.Visible = false;
        }
    }
    /// <summary>
    /// Builds one Form 13 row for the employee. For each week range from WeekDays, it writes the
    /// day-of-month and that day's duration or status into the columns mapped by dictWeekList, then
    /// a formatted weekly total. Monthly counts and PayDays go at the end. Days is not read here.
    /// No row is added when the employee has no attendance rows.
    /// </summary>
    private void CalculateMonthlyForm13StatusReport(Employee objEmployee, int Days, DateTime Fromdate, System.Data.DataSet dsSource, ref System.Data.DataSet dsTarget, DateTime Todate)
    {
        // A fresh dictionary is needed on every call, because reloading the existing one would
        // throw on duplicate keys.
        dictWeekList = new Dictionary<string, string>();
        LoadDictionaryValuesForReport();


        System.Data.DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = objEmployee.EmployeeId;
        dr["EmployeeCode"] = objEmployee.EmployeeCode;
        dr["EmployeeName"] = objEmployee.EmployeeName;
        dr["Department"] = objEmployee.DepartmentSName;
        dr["Company"] = objEmployee.CompanySName;
        dr["Grade"] = objEmployee.Grade;
        dr["Team"] = objEmployee.Team;
        dr["Category"] = objEmployee.CategorySName;
        dr["Location"] = objEmployee.Location;
        dr["EmployementType"] = objEmployee.EmployementType;
        dr["Designation"] = objEmployee.Designation;

        dr["CompanyLogo"] = objEmployee.CompanyLogo;

        int i = 0;
        double PresentDay = 0, AbsentDay = 0;
        int WeeklyOff = 0, HoildayDay = 0;
        double LeaveDays = 0, WeeklyOffPresent = 0, HolidayPresent = 0;
        DateTime d1;
        d1 = Fromdate;
        // Limits the source attendance table to this employee. The employee's numeric id is placed
        // directly into the filter expression.
        System.Data.DataView dvAttendance = new System.Data.DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", System.Data.DataViewRowState.CurrentRows);
        if (dvAttendance.Count > 0)
        {
            List<WeekRange> objWeek = new List<WeekRange>();
            // Each WeekRange gives the inclusive StartDate/EndDate of one week. Its position in
            // the list (plus 1) picks the "weekN" and "DayN" keys, so only six ranges have keys to
            // look up.
            objWeek = WeekDays(Fromdate, Todate);
            NumberOfWeeksinMonth = objWeek.Count;
            for (int i1 = 0; i1 <= objWeek.Count - 1; i1++)
            {
                double TotalHours = 0;//This variable and below cde is for caclucalting total hours in a week               
                DateTime startDate = objWeek[i1].StartDate;
                DateTime endDate = objWeek[i1].EndDate;
                // Week totals go into a sibling column of the week code. "Nd1" becomes "Nd3" (week
                // 2 total lands in "2d3"), and week 6's "8d9" becomes "8d8".
                string weekTotalColumn = dictWeekList["week" + (i1 + 1)];
                string weekTotalColumnRev;
                if (weekTotalColumn == "8d9")
                    weekTotalColumnRev = weekTotalColumn.Replace("8d9", "8d8");
                else
                    weekTotalColumnRev = weekTotalColumn.Replace("d1", "d3");
                // Steps through the week one day at a time, including EndDate. TotalHours collects
                // that week's Duration values for the total column.
                while (startDate.CompareTo(endDate) <= 0)
                {
                    // Copies the employee view to a table and filters it by the day's date using a
                    // DataView # date literal. Cells are filled only when exactly one record
                    // matches, so a missing or duplicated date leaves that day blank and out of
                    // the totals.
                    System.Data.DataView dvAttendanceSr = new System.Data.DataView(dvAttendance.ToTable(), "AttendanceDate=#" + startDate.ToString("yyyy-MM-dd") + "#", "", System.Data.DataViewRowState.CurrentRows);
                    if (dvAttendanceSr.Count == 1)
                    {
                        // The key is the day abbreviation from the current culture plus the week
                        // index, such as "Wed3". It matches dictWeekList only when the
                        // abbreviations are the English ones.
                        string weekdayName = startDate.ToString("ddd") + (i1 + 1);

                        string dr1 = dictWeekList[weekdayName];
                        string dr2 = "";
                        // In week 6 every day code ends in "d9", and its value column swaps that
                        // for "d8" (for example "3d9" becomes "3d8").
                        if (weekTotalColumn == "8d9")
                        {
                            dr["" + dr1 + ""] = (startDate.ToString("dd"));
                            if (dr1.Contains("d9")) { dr2 = dr1.Replace("d9", "d8"); }
                            if (Conversions.ToDouble(dvAttendanceSr[0]["Duration"].ToString()) <= 0)
                                dr["" + dr2 + ""] = dvAttendanceSr[0]["StatusCode"].ToString();
                            else
                                dr["" + dr2 + ""] = ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendanceSr[0]["Duration"].ToString()));
                        }
                        else
                        {
                            dr["" + dr1 + ""] = (startDate.ToString("dd"));
                            // Day codes in the "Nd1" form put their value in "Nd3". Plain numeric
                            // codes take a "d2" suffix, so Monday of week 2 ("9") writes its date
                            // to "9" and its value to "9d2".
                            if (dr1.Contains("d1")) { dr2 = dr1.Replace("d1", "d3"); }
                            else { dr2 = dr1 + "d2"; }
                            // A day with no positive Duration shows its StatusCode. Otherwise it
                            // shows the minutes formatted, for example 495 becomes "8:15".
                            if (Conversions.ToDouble(dvAttendanceSr[0]["Duration"].ToString()) <= 0)
                                dr["" + dr2 + ""] = dvAttendanceSr[0]["StatusCode"].ToString();
                            else
                                dr["" + dr2 + ""] = ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendanceSr[0]["Duration"].ToString()));
                        }
                        PresentDay = PresentDay + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                        AbsentDay = AbsentDay + Conversions.ToDouble(dvAttendanceSr[0]["Absent"].ToString());
                        WeeklyOff = WeeklyOff + Conversions.ToInteger(dvAttendanceSr[0]["WeeklyOff"].ToString());
                        LeaveDays = LeaveDays + Conversions.ToDouble(dvAttendanceSr[0]["LeaveDuration"].ToString());
                        HoildayDay = HoildayDay + Conversions.ToInteger(dvAttendanceSr[0]["Holiday"].ToString());
                        TotalHours = TotalHours + Conversions.ToDouble(dvAttendanceSr[0]["Duration"].ToString());

                        // WeeklyOffPresent and HolidayPresent count the Present amount only on
                        // days flagged both present and weekly-off (or holiday). Both sides of &
                        // are evaluated.
                        if (Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString()) > 0 & Conversions.ToInteger(dvAttendanceSr[0]["WeeklyOff"].ToString()) > 0)
                            WeeklyOffPresent = WeeklyOffPresent + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                        if (Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString()) > 0 & Conversions.ToInteger(dvAttendanceSr[0]["Holiday"].ToString()) > 0)
                            HolidayPresent = HolidayPresent + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                    }

                    dvAttendanceSr.Dispose();
                    dvAttendanceSr = null;
                    startDate = startDate.AddDays(1);
                }
                // The week's summed minutes are rounded to a whole number before formatting. A
                // week with no matched days still gets "00:00".
                dr["" + weekTotalColumnRev + ""] = ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalHours)));
            }

            dr["PresentDays"] = Conversions.ToString(PresentDay);
            dr["AbsentDays"] = Conversions.ToString(AbsentDay);
            dr["WeeklyOff"] = Conversions.ToString(WeeklyOff);
            dr["Holidays"] = Conversions.ToString(HoildayDay);
            dr["LeaveDays"] = Conversions.ToString(LeaveDays);
            dr["WeeklyOffPresent"] = Conversions.ToString(WeeklyOffPresent);
            dr["HolidayPresent"] = Conversions.ToString(HolidayPresent);
            // PayDays adds present, weekly-off, holiday and leave days. For example, 22 + 4 + 1 +
            // 2 gives 29.
            dr["PayDays"] = (PresentDay + WeeklyOff + HoildayDay + LeaveDays);
            dr["PayDays"] = (PresentDay + WeeklyOff + HoildayDay + LeaveDays);
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
        }

        dvAttendance.Dispose();
        dvAttendance = null;
    }
    /// <summary>
    /// Builds one row whose columns "1", "2", … hold each day's StatusCode, followed by the monthly
    /// present, absent, off, holiday and leave totals. The row is added only when the employee has
    /// attendance records.
    /// </summary>
    private void CalculateMonthlyStatusReport(Employee objEmployee, int Days, DateTime Fromdate, System.Data.DataSet dsSource, ref System.Data.DataSet dsTarget)
    {
        System.Data.DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = objEmployee.EmployeeId;
        dr["EmployeeCode"] = objEmployee.EmployeeCode;
        dr["EmployeeName"] = objEmployee.EmployeeName;
        dr["Department"] = objEmployee.DepartmentSName;
        dr["Company"] = objEmployee.CompanySName;
        dr["Grade"] = objEmployee.Grade;
        dr["Team"] = objEmployee.Team;
        dr["Category"] = objEmployee.CategorySName;
        dr["Location"] = objEmployee.Location;
        dr["EmployementType"] = objEmployee.EmployementType;
        dr["Designation"] = objEmployee.Designation;
        dr["CompanyLogo"] = objEmployee.CompanyLogo;
        int i = 0;
        double PresentDay = 0, AbsentDay = 0;
        int WeeklyOff = 0, HoildayDay = 0;
        double LeaveDays = 0, WeeklyOffPresent = 0, HolidayPresent = 0;
        DateTime d1;
        d1 = Fromdate;
        System.Data.DataView dvAttendance = new System.Data.DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", System.Data.DataViewRowState.CurrentRows);

        if (dvAttendance.Count > 0)
        {
            // The loop runs from 0 to Days inclusive, so it covers Days + 1 dates starting at
            // Fromdate. Days = 30 fills columns "1" to "31".
            for (; i <= Days; i++)
            {
                // Day columns are created on demand and only once, so later employees reuse the
                // columns the first employee added.
                if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString((i + 1))] == null)
                    dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString((i + 1)));
                // As in the Form 13 builder, a date is used only when exactly one record matches
                // it. Otherwise the day cell stays empty.
                System.Data.DataView dvAttendanceSr = new System.Data.DataView(dvAttendance.ToTable(), "AttendanceDate=#" + d1.ToString("yyyy-MM-dd") + "#", "", System.Data.DataViewRowState.CurrentRows);
                if (dvAttendanceSr.Count == 1)
                {
                    // The day cell holds the raw StatusCode rather than a duration, so this layout
                    // has no weekly or hour totals.
                    dr[Conversions.ToString((i + 1))] = Conversions.ToString(dvAttendanceSr[0]["StatusCode"]);
                    PresentDay = PresentDay + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                    AbsentDay = AbsentDay + Conversions.ToDouble(dvAttendanceSr[0]["Absent"].ToString());
                    WeeklyOff = WeeklyOff + Conversions.ToInteger(dvAttendanceSr[0]["WeeklyOff"].ToString());
                    LeaveDays = LeaveDays + Conversions.ToDouble(dvAttendanceSr[0]["LeaveDuration"].ToString());
                    HoildayDay = HoildayDay + Conversions.ToInteger(dvAttendanceSr[0]["Holiday"].ToString());
                    if (Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString()) > 0 & Conversions.ToInteger(dvAttendanceSr[0]["WeeklyOff"].ToString()) > 0)
                        WeeklyOffPresent = WeeklyOffPresent + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                    if (Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString()) > 0 & Conversions.ToInteger(dvAttendanceSr[0]["Holiday"].ToString()) > 0)
                        HolidayPresent = HolidayPresent + Conversions.ToDouble(dvAttendanceSr[0]["Present"].ToString());
                }

                dvAttendanceSr.Dispose();
                dvAttendanceSr = null;
                d1 = DateAndTime.DateAdd(DateInterval.Day, 1, d1);
            }
            dr["PresentDays"] = Conversions.ToString(PresentDay);
            dr["AbsentDays"] = Conversions.ToString(AbsentDay);
            dr["WeeklyOff"] = Conversions.ToString(WeeklyOff);
            dr["Holidays"] = Conversions.ToString(HoildayDay);
            dr["LeaveDays"] = Conversions.ToString(LeaveDays);
            dr["WeeklyOffPresent"] = Conversions.ToString(WeeklyOffPresent);
            dr["HolidayPresent"] = Conversions.ToString(HolidayPresent);
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
        }

        dvAttendance.Dispose();
        dvAttendance = null;
    }
    /// <summary>
    /// Fills the day columns with each day's LateBy + EarlyBy minutes, then puts the monthly total
    /// in the WeeklyOff and WeeklyOffPresent columns. The presence counters declared here are never
    /// written to the row, and the Designation column is not set.
    /// </summary>
    private void CalculateMonthlyLateEarlyMusterReport(Employee objEmployee, int Days, DateTime Fromdate, System.Data.DataSet dsSource, ref System.Data.DataSet dsTarget)
    {
        // The library's DateFormat provides the hours:minutes formatter used for the total, not
        // this page's own ConvertMinuteToProperFormat.
        eTimeTrackLiteLibrary.Utilities.DateFormat oDateFormat = new eTimeTrackLiteLibrary.Utilities.DateFormat();

        System.Data.DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = objEmployee.EmployeeId;
        dr["EmployeeCode"] = objEmployee.EmployeeCode;
        dr["EmployeeName"] = objEmployee.EmployeeName;
        dr["Department"] = objEmployee.DepartmentSName;
        dr["Company"] = objEmployee.CompanySName;
        dr["Grade"] = objEmployee.Grade;
        dr["Team"] = objEmployee.Team;
        dr["Category"] = objEmployee.CategorySName;
        dr["Location"] = objEmployee.Location;
        dr["EmployementType"] = objEmployee.EmployementType;
        dr["CompanyLogo"] = objEmployee.CompanyLogo;
        int i = 0;
        double PresentDay = 0, AbsentDay = 0;
        int WeeklyOff = 0, HoildayDay = 0;
        double LeaveDays = 0, WeeklyOffPresent = 0, HolidayPresent = 0;

        double LatEarlyTotalDuration = 0, EarlyTotalDuration = 0;
        DateTime d1;
        d1 = Fromdate;
        System.Data.DataView dvAttendance = new System.Data.DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", System.Data.DataViewRowState.CurrentRows);
        if (dvAttendance.Count > 0)
        {


            for (; i <= Days; i++)
            {
                if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString((i + 1))] == null)
                    dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString((i + 1)));

                System.Data.DataView dvAttendanceSr = new System.Data.DataView(dvAttendance.ToTable(), "AttendanceDate=#" + d1.ToString("yyyy-MM-dd") + "#", "", System.Data.DataViewRowState.CurrentRows);
                if (dvAttendanceSr.Count == 1)
                {
                    // Both values are parsed as integers before widening to double, so a
                    // non-integer text value throws instead of being rounded.
                    double lateBy = Conversions.ToInteger(dvAttendanceSr[0]["LateBy"].ToString());
                    double earlyBy = Conversions.ToInteger(dvAttendanceSr[0]["EarlyBy"].ToString());

                    LatEarlyTotalDuration = LatEarlyTotalDuration + Conversions.ToInteger(dvAttendanceSr[0]["LateBy"].ToString());
                    EarlyTotalDuration = EarlyTotalDuration + Conversions.ToInteger(dvAttendanceSr[0]["EarlyBy"].ToString());

                    // A day with LateBy 12 and EarlyBy 5 shows "17". Days without exactly one
                    // record stay empty.
                    dr[Conversions.ToString((i + 1))] = Conversions.ToString((lateBy + earlyBy));
                }

                dvAttendanceSr.Dispose();
                dvAttendanceSr = null;
                d1 = DateAndTime.DateAdd(DateInterval.Day, 1, d1);
            }

            // The WeeklyOff column is reused to hold the raw minute total. With 17 and 40 minutes
            // on two days it gets "57".
            dr["WeeklyOff"] = Conversions.ToString((LatEarlyTotalDuration + EarlyTotalDuration));
            // WeeklyOffPresent gets the same total as hours:minutes, formatted by the library
            // method.
            dr["WeeklyOffPresent"] = oDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Conversions.ToString((LatEarlyTotalDuration + EarlyTotalDuration))));
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);

        }

        dvAttendance.Dispose();
        dvAttendance = null;
    }
}
