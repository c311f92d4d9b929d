/*
 * Builds one row of a monthly attendance grid for a single employee and appends it to the
 * "EmployeeAttendance" table of the target DataSet. The employee's rows are first filtered out of
 * the source table, then Days + 1 consecutive dates starting at Fromdate are visited in order, and
 * each date with exactly one record fills that day's cells and adds to running totals. Per-day
 * columns are created on demand, so a target table reused across employees gains each column only
 * once. After the loop, totals are formatted into two summary strings, and the row is stored only
 * when the employee has source records.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Linq;
using System.Collections.Generic;

using eTimeTrackLiteLibrary.Data;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Utilities;
using Microsoft.Reporting.WebForms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page
{
    /// <summary>
    /// Running counters below hold raw source values; only the ConvertMinuteToProperFormat calls
    /// after the loop turn the time totals into display strings.
    /// </summary>
    private void CalculateDetailedWorkingDuration(Employee objEmployee, int Days, DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow DataRow1 = dsTarget.Tables["EmployeeAttendance"].NewRow();
        DataRow1["EmployeeId"] = objEmployee.EmployeeId;
        DataRow1["EmployeeCode"] = objEmployee.EmployeeCode;
        DataRow1["EmployeeName"] = objEmployee.EmployeeName;
        DataRow1["Department"] = objEmployee.DepartmentSName;
        DataRow1["Company"] = objEmployee.CompanySName;
        DataRow1["CompanyLogo"] = objEmployee.CompanyLogo;

        int X;
        DateTime dtCDate = Fromdate;
        double dblPresentCount = 0;
        double dblAbsentCount = 0;
        double WeeklyOffCount = 0;
        double HolidayCount = 0;
        double LeaveDuration = 0;
        double dblTotalWorkingHr = 0;
        double dblTotalOTHr = 0;
        int LateBy = 0;
        int LateCountInt = 0;
        int ErlyBy = 0;
        int ErlyCountInt = 0;
        DateFormat objDateFormat = new DateFormat();
        double WorkingHrCount = 0;
        double avgWorkingHrs = 0;
        Dictionary<string, int> ShiftCount = new Dictionary<string, int>();

        // The filter matches on EmployeeId alone, not on date, so this view holds all of the
        // employee's source rows whatever their dates.
        DataView dvEmployeeAttendance = new DataView(dsSource.Tables[0], "EmployeeId=" + Conversions.ToString(objEmployee.EmployeeId), "", DataViewRowState.CurrentRows);
        // The bound is inclusive, so Days = 30 with Fromdate on the 1st visits 31 dates and
        // creates columns "1" to "31".
        for (X = 0; X <= Days; X++)
        {
            // ToTable copies the employee's rows each iteration, and the date literal in
            // #yyyy-MM-dd# form selects records for the current day only.
            DataView dvDay = new DataView(dvEmployeeAttendance.ToTable(), "AttendanceDate=#" + dtCDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
            // D1- InTime D2 Out Time D3-Duration D4-Late Early By
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1)] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1));
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d1"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d1");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d2"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d2");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d3"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d3");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d4"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d4");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d5"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d5");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d6"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d6");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(X + 1) + "d7"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(X + 1) + "d7");
            }

            // Only a single match is used. A day with no record or with duplicate records leaves
            // all of its cells empty and adds nothing to any total.
            if (dvDay.Count == 1)
            {
                // Late and early amounts are summed on every matched day, independent of the d4/d5
                // display checks further down.
                LateBy = LateBy + Conversions.ToInteger(dvDay[0]["LateBy"]);
                ErlyBy = ErlyBy + Conversions.ToInteger(dvDay[0]["EarlyBy"]);
                DataRow1[Conversions.ToString(X + 1)] = Conversions.ToString(dvDay[0]["StatusCode"]);
                dblPresentCount = dblPresentCount + Conversions.ToDouble(dvDay[0]["Present"]);
                dblAbsentCount = dblAbsentCount + Conversions.ToDouble(dvDay[0]["Absent"]);
                // WeeklyOff and Holiday go through ToInteger, so they count as whole numbers.
                // Present, Absent and LeaveDuration stay doubles, so fractional days such as 0.5
                // are kept.
                WeeklyOffCount = WeeklyOffCount + Conversions.ToInteger(dvDay[0]["WeeklyOff"]);
                LeaveDuration = LeaveDuration + Conversions.ToDouble(dvDay[0]["LeaveDuration"]);
                HolidayCount = HolidayCount + Conversions.ToInteger(dvDay[0]["Holiday"]);

                // A time of day of 00:00 is treated as no punch and leaves the cell empty, which
                // also hides a punch at exactly midnight.
                if (Operators.CompareString(Conversions.ToDate(dvDay[0]["InTime"]).ToString("HH:mm"), "00:00", false) != 0)
                {
                    DataRow1[Conversions.ToString(X + 1) + "d1"] = Conversions.ToDate(dvDay[0]["InTime"]).ToString("HH:mm");
                }

                if (Operators.CompareString(Conversions.ToDate(dvDay[0]["OutTime"]).ToString("HH:mm"), "00:00", false) != 0)
                {
                    // When the record is flagged as a missed out punch, the out cell is blanked
                    // even though an out time is stored.
                    if (Conversions.ToBoolean(dvDay[0]["MissedOutPunch"]) == true)
                    {
                        DataRow1[Conversions.ToString(X + 1) + "d2"] = "";
                    }
                    else
                    {
                        DataRow1[Conversions.ToString(X + 1) + "d2"] = Conversions.ToDate(dvDay[0]["OutTime"]).ToString("HH:mm");
                    }
                }

                // Unlike the in and out cells, the duration cell is always filled, with "00:00"
                // when the formatted value is zero.
                if (Operators.CompareString(objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["Duration"])), "00:00", false) != 0)
                {
                    DataRow1[Conversions.ToString(X + 1) + "d3"] = objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["Duration"]));
                }
                else
                {
                    DataRow1[Conversions.ToString(X + 1) + "d3"] = "00:00";
                }

                {
                    // Overtime is shown only when it is non-zero, but the raw value goes into the
                    // total used for Total OT and for the average.
                    int withBlock = Conversions.ToInteger(dvDay[0]["OverTime"]);
                    if (withBlock != 0)
                    {
                        string dblParse = objDateFormat.ConvertMinuteToProperFormat(withBlock);
                        DataRow1[Conversions.ToString(X + 1) + "d6"] = dblParse;
                        dblTotalOTHr = dblTotalOTHr + withBlock;
                    }
                }

                // A day counts toward Late By Days only when its formatted late value differs from
                // "00:00".
                if (Operators.CompareString(objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["LateBy"])), "00:00", false) != 0)
                {
                    DataRow1[Conversions.ToString(X + 1) + "d4"] = objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["LateBy"]));
                    LateCountInt += 1;
                }

                if (Operators.CompareString(objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["EarlyBy"])), "00:00", false) != 0)
                {
                    DataRow1[Conversions.ToString(X + 1) + "d5"] = objDateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvDay[0]["EarlyBy"]));
                    ErlyCountInt += 1;
                }

                // An empty shift name leaves d7 blank, but the shift tally below still counts that
                // day under the empty-string key.
                if (Operators.CompareString(Conversions.ToString(dvDay[0]["ShiftSName"]), "", false) != 0)
                {
                    DataRow1[Conversions.ToString(X + 1) + "d7"] = Conversions.ToString(dvDay[0]["ShiftSName"]);
                }

                // The raw Duration value is summed here, not the formatted string.
                dblTotalWorkingHr = dblTotalWorkingHr + Conversions.ToInteger(dvDay[0]["Duration"]);

                // Both branches have the same effect, a per-shift-name count of matched days. For
                // example, 20 days on shift "G" and 5 on "N" give G=20 and N=5.
                if (ShiftCount.Keys.Count > 0)
                {
                    if (ShiftCount.ContainsKey(Conversions.ToString(dvDay[0]["ShiftSName"])))
                    {
                        {
                            int withBlock1 = ShiftCount[Conversions.ToString(dvDay[0]["ShiftSName"])];
                            withBlock1 += 1;
                            ShiftCount[Conversions.ToString(dvDay[0]["ShiftSName"])] = withBlock1;
                        }
                    }
                    else
                    {
                        ShiftCount.Add(Conversions.ToString(dvDay[0]["ShiftSName"]), 1);
                    }
                }
                else
                {
                    ShiftCount.Add(Conversions.ToString(dvDay[0]["ShiftSName"]), 1);
                }
            }

            // Each day's view is disposed before moving the date forward one day, which keeps the
            // date in step with X.
            dvDay.Dispose();
            dvDay = null;
            dtCDate = DateAndTime.DateAdd(DateInterval.Day, 1, dtCDate);
        }

        // The combined total feeds both "Total Duration(+OT)" and the average.
        WorkingHrCount = dblTotalOTHr + dblTotalWorkingHr;
        
        string FinalOTStr = objDateFormat.ConvertMinuteToProperFormat((int)Math.Round((double)dblTotalOTHr));

        string FinalWorkingHrStr = objDateFormat.ConvertMinuteToProperFormat((int)Math.Round((double)dblTotalWorkingHr));
        string LateByStr = objDateFormat.ConvertMinuteToProperFormat(LateBy);
        string ErlyByStr = objDateFormat.ConvertMinuteToProperFormat(ErlyBy);
        string FinalWorkingHrStrPlusOT = objDateFormat.ConvertMinuteToProperFormat((int)Math.Round((double)WorkingHrCount));
        string FinalAvgWorking = "00:00";
        // The average divides duration plus overtime by the present count. For example, (9000 +
        // 600) / 20 = 480 before formatting. A zero present count leaves "00:00", which avoids
        // division by zero.
        if (WorkingHrCount > 0)
        {
            if (dblPresentCount > 0)
            {
                avgWorkingHrs = WorkingHrCount / (double)dblPresentCount;
                FinalAvgWorking = objDateFormat.ConvertMinuteToProperFormat((int)Math.Round((double)avgWorkingHrs));
            }
            else
            {
                FinalAvgWorking = "00:00";
            }
        }

        
        // One summary line gathers all totals. Day counts are printed as raw numbers, and time
        // totals are printed through ConvertMinuteToProperFormat.
        string strCumulativereport = " Total Work Duration: " + FinalWorkingHrStr + " Hrs. Total OT: " + FinalOTStr + " Hrs. Present: " + Conversions.ToString(dblPresentCount) + " Absent: " + Conversions.ToString(dblAbsentCount) + " WeeklyOff: " + Conversions.ToString(WeeklyOffCount) + " Holidays: " + Conversions.ToString(HolidayCount) + " Leaves Taken: " + Conversions.ToString(LeaveDuration) + " Late By Hrs: " + LateByStr + " Late By Days: " + Conversions.ToString(LateCountInt) + " Early By Hrs: " + ErlyByStr + " Early going By Days: " + Conversions.ToString(ErlyCountInt) + " Total Duration(+OT): " + FinalWorkingHrStrPlusOT + " Average Working Hrs: " + FinalAvgWorking + "\r\n";
        string ShiftCountString = "";
        double ShiftCountDouble = 0;

        // For the example counts this yields "G:20 N:5 " and a total of 25, which equals the
        // number of matched days.
        foreach (string item in ShiftCount.Keys)
        {
            ShiftCountString = ShiftCountString + item + ":" + ShiftCount[item].ToString() + " ";
            ShiftCountDouble = ShiftCountDouble + ShiftCount[item];
        }

        DataRow1["LogRecords"] = strCumulativereport;
        DataRow1["ShiftCountSummary"] = "Shift Count: " + ShiftCountString + "\r\nTotal Shift Count: " + Conversions.ToString(ShiftCountDouble);
        // The row is added when the employee has any source record at all, even if none falls
        // within the visited dates. An employee with no records is left out of the report
        // entirely.
        if (dvEmployeeAttendance.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(DataRow1);
        }

        dvEmployeeAttendance.Dispose();
        dvEmployeeAttendance = null;
    }
}
