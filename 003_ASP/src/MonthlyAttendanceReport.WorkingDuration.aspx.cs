/*
 * Builds one summary row per employee for a monthly attendance report by reading that employee's
 * daily attendance rows from the first table of a source DataSet and writing them into the
 * "EmployeeAttendance" table of a target DataSet. Each day n of the range gets a status column
 * named "n" plus suffixed columns ("nd1", "nd2", …) that hold times, durations and a shift name,
 * and these columns are added to the shared target table the first time any call needs them.
 * CalculateDetailedWorkingDurationFourPunch fills up to four punch times plus duration, late,
 * early, overtime and shift for each day. CalculateBasicWorkingDuration fills in-time, out-time
 * and a combined duration. Both total the month and write a text summary into "LogRecords".
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using eTimeTrackLiteWeb.Classes;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data;
using System.Data.Common;
using eTimeTrackLiteLibrary.Utilities;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page
{

    /// <summary>
    /// Fills one target row for objEmployee across Fromdate and the Days days after it, showing up
    /// to four punch times a day taken from the comma-separated PunchRecords text, and adds the row
    /// to dsTarget only when the source holds at least one row for the employee.
    /// </summary>
    void CalculateDetailedWorkingDurationFourPunch(eTimeTrackLiteLibrary.Data.Master.Employee objEmployee, int Days, DateTime Fromdate, System.Data.DataSet dsSource, ref System.Data.DataSet dsTarget)
    {
        // The row is created detached and filled column by column; it joins the table only at the
        // end, so the day columns must already exist before any value is written to them.
        DataRow objRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        objRow["EmployeeId"] = objEmployee.EmployeeId;
        objRow["EmployeeCode"] = objEmployee.EmployeeCode;
        objRow["EmployeeName"] = objEmployee.EmployeeName;
        objRow["Department"] = objEmployee.DepartmentSName;
        objRow["Company"] = objEmployee.CompanySName;
        objRow["CompanyLogo"] = objEmployee.CompanyLogo;

        int i = 0;
        DateTime Date = Fromdate;
        double TotalPresent = 0;
        double TotalAbsent = 0;
        double TotalWeeklyOffs = 0;
        double TotalHolidays = 0;
        double TotalLeaves = 0;
        double TotalDurationMinutes = 0;
        double TotalRoundOfMinutes = 0;
        double TotalOTMinutes = 0;
        int EmpLateDays = 0;
        int EmpEarlyDays = 0;
        int LateByMinutes = 0;
        int EarlyByMinutes = 0;

        // One formatter instance turns minute counts into display strings for every per-day cell
        // and for the month totals.
        DateFormat dateFormat = new DateFormat();

        double TotalWorkingDuration = 0;
        double AverageWorkingDuration = 0;

        // Limits the source to this employee's rows; the same view is filtered again by date on
        // each pass of the loop.
        DataView dv = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", DataViewRowState.CurrentRows);

        // The bound is inclusive, so Days + 1 dates are processed; with Days = 30 the columns "1"
        // through "31" are used.
        for (; i <= Days; i++)
        {
            // The "#yyyy-MM-dd#" form is the DataView date literal, so the match does not depend
            // on the server culture; ToTable copies the employee's rows again on each day.
            DataView dvAttendance = new DataView(dv.ToTable(), "AttendanceDate=#" + Date.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

            string strLogRecords = "";
            // Columns are created only when missing, so later employees in the same run reuse the
            // columns the first employee created; Columns.Add with only a name makes string
            // columns.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString()] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString());
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i+1).ToString() +"d1" ] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d1");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d2"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d2");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d3"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d3");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d4"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d4");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d5"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d5");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d6"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d6");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d7"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d7");
            }

            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d7"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d7");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d8"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d8");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d9"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d9");
            }
            // A day is filled only when exactly one attendance row matches; with no match, or with
            // more than one, the day's cells and the totals are left unchanged.
            if (dvAttendance.Count == 1)
            {
                // LateBy and EarlyBy minutes are summed for every matched day, even when they are
                // zero.
                LateByMinutes = LateByMinutes + Conversions.ToInteger(dvAttendance[0]["LateBy"]);
                EarlyByMinutes = EarlyByMinutes + Conversions.ToInteger(dvAttendance[0]["EarlyBy"]);
                objRow[(i + 1).ToString()] = dvAttendance[0]["StatusCode"].ToString();
                TotalPresent = TotalPresent + Convert.ToDouble(dvAttendance[0]["Present"]);
                TotalAbsent = TotalAbsent + Convert.ToDouble(dvAttendance[0]["Absent"]);
                // WeeklyOff and Holiday are read as integers, while Present, Absent and
                // LeaveDuration are read as doubles, so fractional values add up only for the
                // latter three.
                TotalWeeklyOffs = TotalWeeklyOffs + Convert.ToInt32(dvAttendance[0]["WeeklyOff"]);
                TotalLeaves = TotalLeaves + Convert.ToDouble(dvAttendance[0]["LeaveDuration"]);
                TotalHolidays = TotalHolidays + Convert.ToInt32(dvAttendance[0]["Holiday"]);
                // The punch cells start blank, so a day with fewer punches shows empty text
                // instead of DBNull.
                objRow[(i + 1).ToString() + "d1"] = "";
                objRow[(i + 1).ToString() + "d2"] = "";
                objRow[(i + 1).ToString() + "d8"] = "";
                objRow[(i + 1).ToString() + "d9"] = "";

                
                string strPunchRecords = dvAttendance[0]["PunchRecords"].ToString();
                strPunchRecords = strPunchRecords.Trim();
                if (strPunchRecords != "")
                {
                    strLogRecords = strPunchRecords;
                    // Removing the trailing comma keeps Split from producing an empty last entry,
                    // which would add one to the punch count.
                    strLogRecords = strLogRecords.TrimEnd(',');
                    string[] punches = strLogRecords.Split(',');

                    // The punch count decides the layout: one punch fills d1; two fill d1 and d2;
                    // three fill d1, d2 and d8; more than three fill d1, d2 and the last two into
                    // d8 and d9.
                    if (punches.Length == 1)
                    {
                        // Each punch is split on ':' and only its first two parts, hours and
                        // minutes, are parsed; a punch with fewer than two parts makes S1[1]
                        // throw.
                        string[] S1 = punches[0].ToString().Split(':');

                        string F1 = S1[0].ToString() + ":" + S1[1].ToString();

                        // A time is written only when its converted text differs from "00:00"; the
                        // cell itself is written in 24-hour "HH:mm" form.
                        if (Conversions.ToString(Conversions.ToDate(F1)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d1"] = Conversions.ToDate(F1).ToString("HH:mm");
                        }
                        
                    }
                    else if (punches.Length == 2)
                    {
                        string[] S1 = punches[0].ToString().Split(':');

                        string F1 = S1[0].ToString() + ":" + S1[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F1)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d1"] = Conversions.ToDate(F1).ToString("HH:mm");
                        }

                        string[] S2 = punches[1].ToString().Split(':');

                        string F2 = S2[0].ToString() + ":" + S2[1].ToString();

                        // When the second punch's third colon-separated part contains "SE" and the
                        // day's MissedOutPunch flag is true, d2 stays blank; the non-short-circuit
                        // & still evaluates both sides.
                        if (S2[2].ToString().Contains("SE") & Conversions.ToBoolean(dvAttendance[0]["MissedOutPunch"]))
                        {
                        }
                        else
                        {
                            if (Conversions.ToString(Conversions.ToDate(F2)) != "00:00")
                            {
                                objRow[(i + 1).ToString() + "d2"] = Conversions.ToDate(F2).ToString("HH:mm");
                            }
                        }
                    }
                    else if (punches.Length == 3)
                    {
                        // With exactly three punches, the third goes to d8 and d9 stays blank.
                        string[] S1 = punches[0].ToString().Split(':');

                        string F1 = S1[0].ToString() + ":" + S1[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F1)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d1"] = Conversions.ToDate(F1).ToString("HH:mm");
                        }

                        string[] S2 = punches[1].ToString().Split(':');

                        string F2 = S2[0].ToString() + ":" + S2[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F2)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d2"] = Conversions.ToDate(F2).ToString("HH:mm");
                        }


                        string[] S3 = punches[2].ToString().Split(':');

                        string F3 = S3[0].ToString() + ":" + S3[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F3)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d8"] = Conversions.ToDate(F3).ToString("HH:mm");
                        }
                    }
                    else if (punches.Length > 3)
                    {
                        string[] S1 = punches[0].ToString().Split(':');

                        string F1 = S1[0].ToString() + ":" + S1[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F1)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d1"] = Conversions.ToDate(F1).ToString("HH:mm");
                        }

                        string[] S2 = punches[1].ToString().Split(':');

                        string F2 = S2[0].ToString() + ":" + S2[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F2)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d2"] = Conversions.ToDate(F2).ToString("HH:mm");
                        }

                        // With five punches, indexes 0 and 1 go to d1 and d2, index 3 to d8 and
                        // index 4 to d9, so index 2 is not shown.
                        string[] S3 = punches[punches.Length - 2].ToString().Split(':');

                        string F3 = S3[0].ToString() + ":" + S3[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F3)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d8"] = Conversions.ToDate(F3).ToString("HH:mm");
                        }

                        string[] S4 = punches[punches.Length-1].ToString().Split(':');

                        string F4 = S4[0].ToString() + ":" + S4[1].ToString();

                        if (Conversions.ToString(Conversions.ToDate(F4)) != "00:00")
                        {
                            objRow[(i + 1).ToString() + "d9"] = Conversions.ToDate(F4).ToString("HH:mm");
                        }                                                
                    }
                }

                // d3 always gets a value on a matched day: the formatted Duration, or "00:00" when
                // the formatted value equals "00:00".
                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["Duration"])) != "00:00")
                {
                    objRow[(i + 1).ToString() + "d3"] = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["Duration"]));
                }
                else
                {
                    objRow[(i + 1).ToString() + "d3"] = "00:00";
                }

                int OTDuration = Conversions.ToInteger(dvAttendance[0]["OverTime"]);

                // Overtime is shown in d6 and added to the month total only when it is non-zero.
                if (OTDuration != 0)
                {
                    string str = dateFormat.ConvertMinuteToProperFormat(OTDuration);
                    objRow[(i + 1).ToString() + "d6"] = str;
                    TotalOTMinutes += OTDuration;
                }

                // A day counts as late only when its formatted LateBy is not "00:00"; the minutes
                // were already added above in either case.
                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["LateBy"])) != "00:00")
                {
                    objRow[(i + 1).ToString() + "d4"] = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["LateBy"]));
                    EmpLateDays += 1;
                }

                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["EarlyBy"])) != "00:00")
                {
                    objRow[(i + 1).ToString() + "d5"] = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["EarlyBy"]));
                    EmpEarlyDays += 1;
                }

                // d7 holds the shift short name when the row has one; otherwise the cell is left
                // unset.
                if (Conversions.ToString(dvAttendance[0]["ShiftSName"]) != "")
                {
                    objRow[(i + 1).ToString() + "d7"] = Conversions.ToString(dvAttendance[0]["ShiftSName"]);
                }

                TotalDurationMinutes = TotalDurationMinutes + Conversions.ToInteger(dvAttendance[0]["Duration"]);                
            }
            // The per-day view is released before the date moves forward by one calendar day.
            dvAttendance.Dispose();
            dvAttendance = null;
            Date = Conversions.ToDate(DateAndTime.DateAdd(DateInterval.Day, 1, Date));
        }
        // The combined figure adds overtime to regular duration; with 2,400 regular and 120 OT
        // minutes it is 2,520.
        TotalWorkingDuration = TotalOTMinutes + TotalDurationMinutes;
        // Despite its name, TotalDurationHrs holds the formatted overtime total and is shown after
        // "Total OT:".
        string TotalDurationHrs = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(TotalOTMinutes)));
        string TotalRegularDuration = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(TotalDurationMinutes)));
        string TotalLateBy = dateFormat.ConvertMinuteToProperFormat(LateByMinutes);
        string TotalEarlyBy = dateFormat.ConvertMinuteToProperFormat(EarlyByMinutes);
        string TotalWorkingDurationHrs = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(TotalWorkingDuration)));

        // The average divides the combined minutes by the days present, so 2,520 minutes over 5.25
        // present days gives 480 minutes; with nothing worked or no present days it stays "00:00".
        string AverageWorkingHrs = "00:00";
        if (TotalWorkingDuration > 0)
        {
            if (TotalPresent > 0)
            {
                AverageWorkingDuration = (TotalWorkingDuration) / TotalPresent;
                AverageWorkingHrs = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(AverageWorkingDuration)));
            }
            else
            {
                AverageWorkingHrs = "00:00";
            }
        }
        
        // The month totals are joined into one readable text in the LogRecords column.
        objRow["LogRecords"] = " Total Work Duration: " + TotalRegularDuration + " Hrs. Total OT: "
                               + TotalDurationHrs + " Hrs. Present: " + TotalPresent + " Absent: " + TotalAbsent + " WeeklyOff: " + TotalWeeklyOffs
                               + " Holidays: " + TotalHolidays + " Leaves Taken: " + TotalLeaves
                               + " Late By Hrs: " + TotalLateBy + " Late By Days: " + EmpLateDays + " Early By Hrs: " + TotalEarlyBy
                               + " Early going By Days: " + EmpEarlyDays + " Total Duration(+OT): " + TotalWorkingDurationHrs + " Average Working Hrs: "
                               + AverageWorkingHrs;
        // Employees with no source rows are left out of the report, although their pass over the
        // days may still have added day columns.
        if (dv.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(objRow);
        }
        dv.Dispose();
        dv = null;
    }

    /// <summary>
    /// Fills one target row for objEmployee across Fromdate and the Days days after it, using the
    /// row's InTime and OutTime instead of parsed punches and showing regular plus overtime minutes
    /// together in d3.
    /// </summary>
    void CalculateBasicWorkingDuration(eTimeTrackLiteLibrary.Data.Master.Employee objEmployee, int Days, DateTime Fromdate, System.Data.DataSet dsSource, ref System.Data.DataSet dsTarget)
    {
        DataRow objRow = dsTarget.Tables["EmployeeAttendance"].NewRow();
        objRow["EmployeeId"] = objEmployee.EmployeeId;
        objRow["EmployeeCode"] = objEmployee.EmployeeCode;
        objRow["EmployeeName"] = objEmployee.EmployeeName;
        objRow["Department"] = objEmployee.DepartmentSName;
        objRow["Company"] = objEmployee.CompanySName;
        objRow["CompanyLogo"] = objEmployee.CompanyLogo;

        int i = 0;
        DateTime Date = Fromdate;
        double TotalPresent = 0;
        double TotalAbsent = 0;
        double TotalWeeklyOffs = 0;
        double TotalHolidays = 0;
        double TotalLeaves = 0;
        double TotalDurationMinutes = 0;
        double TotalRoundOfMinutes = 0;
        double TotalOTMinutes = 0;
        int EmpLateDays = 0;
        int EmpEarlyDays = 0;
        int LateByMinutes = 0;
        DateFormat dateFormat = new DateFormat();
        DataView dv = new DataView(dsSource.Tables[0], "EmployeeId=" + objEmployee.EmployeeId, "", DataViewRowState.CurrentRows);

        for (; i <= Days; i++)
        {
            DataView dvAttendance = new DataView(dv.ToTable(), "AttendanceDate=#" + Date.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

            // Only the status column and d1 to d3 are ensured here; when both methods run against
            // the same table, the columns the other method created stay in place.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString()] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString());
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d1"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d1");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d2"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d2");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[(i + 1).ToString() + "d3"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add((i + 1).ToString() + "d3");
            }

            // As in the detailed method, a day is filled only when exactly one attendance row
            // matches its date.
            if (dvAttendance.Count == 1)
            {
                LateByMinutes = LateByMinutes + Conversions.ToInteger(dvAttendance[0]["LateBy"]);
                // The late and early day counts depend on the formatted minutes not being "00:00";
                // early minutes are counted as days only and not summed.
                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["LateBy"])) != "00:00")
                {
                    EmpLateDays += 1;
                }
                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["EarlyBy"])) != "00:00")
                {
                    EmpEarlyDays += 1;
                }
                objRow[(i + 1).ToString()] = dvAttendance[0]["StatusCode"].ToString();
                TotalPresent = TotalPresent + Convert.ToDouble(dvAttendance[0]["Present"]);
                TotalAbsent = TotalAbsent + Convert.ToDouble(dvAttendance[0]["Absent"]);
                TotalWeeklyOffs = TotalWeeklyOffs + Convert.ToInt32(dvAttendance[0]["WeeklyOff"]);
                TotalLeaves = TotalLeaves + Convert.ToDouble(dvAttendance[0]["LeaveDuration"]);
                TotalHolidays = TotalHolidays + Convert.ToInt32(dvAttendance[0]["Holiday"]);

                // In-time is shown only when its "HH:mm" text is not "00:00".
                if (Conversions.ToDate(dvAttendance[0]["InTime"]).ToString("HH:mm") != "00:00")
                {
                    objRow[(i + 1).ToString() + "d1"] = Conversions.ToDate(dvAttendance[0]["InTime"]).ToString("HH:mm");
                }

                if (Conversions.ToDate(dvAttendance[0]["OutTime"]).ToString("HH:mm") != "00:00")
                {
                    // A day flagged with MissedOutPunch shows a blank out-time even when OutTime
                    // has a value.
                    if (Conversions.ToBoolean(dvAttendance[0]["MissedOutPunch"]))
                    {
                        objRow[(i + 1).ToString() + "d2"] = "";
                    }
                    else
                    {
                        objRow[(i + 1).ToString() + "d2"] = Conversions.ToDate(dvAttendance[0]["OutTime"]).ToString("HH:mm");
                    }
                }
                
                // d3 first holds the raw Duration minutes, or "" when they format as "00:00";
                // since the column is string-typed, 480 is stored as "480".
                if (dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(dvAttendance[0]["Duration"])) != "00:00")
                {
                    objRow[(i + 1).ToString() + "d3"] = Conversions.ToInteger(dvAttendance[0]["Duration"]);
                }
                else
                {
                    objRow[(i + 1).ToString() + "d3"] = "";
                }

                int OTDuration = Conversions.ToInteger(dvAttendance[0]["OverTime"]);
                // Overtime and duration are added to the month totals on every matched day,
                // whatever their values.
                TotalOTMinutes += OTDuration;
                TotalDurationMinutes = TotalDurationMinutes + Conversions.ToInteger(dvAttendance[0]["Duration"]);

                // Overtime is added into d3: 480 duration and 60 OT give 540; if d3 was "" because
                // the duration was zero, it becomes just the OT minutes.
                if (OTDuration != 0)
                {
                    if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(objRow[(i + 1).ToString() + "d3"], "", false)))
                    {
                        objRow[(i + 1).ToString() + "d3"] = OTDuration;
                    }
                    else
                    {
                        objRow[(i + 1).ToString() + "d3"] = Conversions.ToInteger(objRow[(i + 1).ToString() + "d3"]) + OTDuration;
                    }
                }

                // The combined minutes are then replaced by their formatted text, and an empty
                // cell becomes "00:00", so every matched day ends with a display value.
                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectNotEqual(objRow[(i + 1).ToString() + "d3"], "", false)))
                {
                    objRow[(i + 1).ToString() + "d3"] = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(objRow[(i + 1).ToString() + "d3"]));
                }
                else
                {
                    objRow[(i + 1).ToString() + "d3"] = "00:00";
                }                
            }
            dvAttendance.Dispose();
            dvAttendance = null;
            Date = Conversions.ToDate(DateAndTime.DateAdd(DateInterval.Day, 1, Date));
        }
        // As in the detailed method, TotalDurationHrs carries the overtime total shown after
        // "Total OT:".
        string TotalDurationHrs = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(TotalOTMinutes)));
        string TotalRegularDuration = dateFormat.ConvertMinuteToProperFormat(Conversions.ToInteger(Math.Round(TotalDurationMinutes)));
        string TotalLateBy = dateFormat.ConvertMinuteToProperFormat(LateByMinutes);
        
        // This summary has no early-by minutes, combined total or average, unlike the detailed
        // version.
        objRow["LogRecords"] = " Total Duration: " + TotalRegularDuration + " Hrs. Total OT: "
                               + TotalDurationHrs + " Hrs. Present: " + TotalPresent + " Absent: " + TotalAbsent + " WeeklyOff: " + TotalWeeklyOffs
                               + " Holidays: " + TotalHolidays + " Leaves Taken: " + TotalLeaves + " Late By Hrs: " + TotalLateBy + " Late By Days: " + EmpLateDays                               
                               + " Early going By Days: " + EmpEarlyDays;
        // The row is added only when the employee has source rows, matching the detailed method.
        if (dv.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(objRow);
        }
        dv.Dispose();
        dv = null;
    }
}
