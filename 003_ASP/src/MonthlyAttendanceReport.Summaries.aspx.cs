/*
 * Builds per-employee summary rows for the monthly attendance report and streams a CSV export of
 * monthly totals. The three Calculate methods share one pattern: filter the source attendance
 * table to one employee, walk the date range one day at a time, and fill or total the matching
 * row. Each writes into the "EmployeeAttendance" table of the target data set. The per-day columns
 * named from the day index ("1", "1d1", "1d6" and so on) are added on first use and reused for
 * later employees, so every employee's row lines up on the same day columns. getAttendanceDates
 * fills a single header row of day labels, and the export writes its own CSV text straight to the
 * response.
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
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;

public partial class Reports_MonthlyAttendanceReport : System.Web.UI.Page
{
    /// <summary>
    /// Fills the per-day overtime cells and the overtime and duration totals for one employee. The
    /// loop runs Days + 1 times, so Days = 30 starting on the 1st covers the 1st to the 31st and
    /// uses columns "1d6" to "31d6". The "OT Summary" report type adds the row only when total
    /// overtime is positive. Any other type adds it when overtime or duration is positive, and also
    /// fills PayDays with their sum.
    /// </summary>
    private void CalculateOTSummary(Employee objEmployee, int Days, DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget, string ReportType)
    {
        DateFormat objDate = new DateFormat();
        // The row is built before the day columns exist; each column is added to the table before
        // its cell is written.
        DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = (object)(objEmployee.EmployeeId);
        dr["EmployeeCode"] = (object)(objEmployee.EmployeeCode);
        dr["EmployeeName"] = (object)(objEmployee.EmployeeName);
        dr["Department"] = (object)(objEmployee.DepartmentSName);
        dr["Company"] = (object)(objEmployee.CompanySName);
        dr["CompanyLogo"] = (object)objEmployee.CompanyLogo;

        int i;
        DateTime TempFromDate = Fromdate;

        double TotalOverTime = 0;
        double TotalDuration = 0;

        // Narrows the source table to this employee once, so each day's filter below only scans
        // that employee's rows.
        DataView dvAttDetails = new DataView(dsSource.Tables[0], "EmployeeId=" + Conversions.ToString(objEmployee.EmployeeId), "", DataViewRowState.CurrentRows);

        for (i = 0; i <= Days; i++)
        {
            // RowFilter date literals are wrapped in '#'; the ISO format matches on the calendar
            // date alone.
            DataView dvAttendanceDate = new DataView(dvAttDetails.ToTable(), "AttendanceDate=#" + TempFromDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
            // The "d6" columns are shared by all employees. Only the first call adds them, and
            // later calls find them already present.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1) + "d6"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1) + "d6");
            }
            // A day with no row or with more than one row leaves its cell empty and adds nothing
            // to the totals.
            if (dvAttendanceDate.Count == 1)
            {
                int OT = Conversions.ToInteger(dvAttendanceDate[0]["OverTime"]);
                int duration = Conversions.ToInteger(dvAttendanceDate[0]["Duration"]);
                // A zero-overtime day keeps an empty cell instead of a formatted zero, but its
                // duration is still totalled.
                if (OT != 0)
                {
                    string OtHH_MM = objDate.ConvertMinuteToProperFormat(OT);
                    dr[Conversions.ToString(i + 1) + "d6"] = (object)(OtHH_MM);
                    TotalOverTime += OT;
                }

                if (duration != 0)
                {
                    TotalDuration += duration;
                }

            }
            dvAttendanceDate.Dispose();
            dvAttendanceDate = null;
            // Advances one calendar day; i is only the column index, so the date has to be moved
            // along separately.
            TempFromDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempFromDate);
        }

        // Ordinal, case-sensitive comparison: only the exact text "OT Summary" chooses this
        // branch.
        if (Operators.CompareString(ReportType, "OT Summary", false) == 0)
        {
            if (TotalOverTime > 0)
            {
                string TotalOverTime_HH_MM = objDate.ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalOverTime)));
                string TotalDuration_HH_MM = objDate.ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalDuration)));

                dr["LogRecords"] = (object)(TotalOverTime_HH_MM);
                dr["TotalDays"] = (object)(TotalDuration_HH_MM);
                // Drops employees with no source rows at all. With the overtime check above, a row
                // is added only if the employee has records and some overtime.
                if (dvAttDetails.Count > 0)
                {
                    dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
                }
            }
        }
        else
        {
            if (TotalOverTime > 0 || TotalDuration > 0)
            {
                string AvgWorkHH_MM = objDate.ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalOverTime)));
                string AvgTotalMin_HH_MM = objDate.ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalDuration)));

                // For example, 90 minutes of overtime plus 480 of duration gives 570 minutes,
                // which is formatted into PayDays.
                double TotalMinutes = TotalOverTime + TotalDuration;
                string TotalMinutes_HH_MM = objDate.ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalMinutes)));

                dr["LogRecords"] = (object)(AvgWorkHH_MM);
                dr["TotalDays"] = (object)(AvgTotalMin_HH_MM);
                dr["PayDays"] = (object)(TotalMinutes_HH_MM);
                if (dvAttDetails.Count > 0)
                {
                    dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
                }
            }

        }
        dvAttDetails.Dispose();
        dvAttDetails = null;
    }

    /// <summary>
    /// Builds the monthly muster row for one employee. It writes each day's status code into
    /// columns "1" to "Days+1" and totals presence, absence, offs, holidays, leave by type, and
    /// late and early days. Days after the resignation date are counted as out of range, and pay
    /// days are what remains after absences are taken off.
    /// </summary>
    private void CalculateMonthlySummary(Employee objEmployee, int Days, DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        var objLeaveType = new DataView();
        var MyError = new ErrorObj();
        // Loads the leave type list once per employee. It is used below to find leave types marked
        // as Absent.
        LeaveTypeManagement.GetLeaveTypeDetails(ref objLeaveType, ref MyError);
        DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = (object)objEmployee.EmployeeId;
        dr["EmployeeCode"] = (object)(objEmployee.EmployeeCode);
        dr["EmployeeName"] = (object)(objEmployee.EmployeeName);
        dr["Department"] = (object)(objEmployee.DepartmentSName);
        dr["Company"] = (object)objEmployee.CompanySName;
        dr["CompanyLogo"] = (object)objEmployee.CompanyLogo;

        DateTime DOR = objEmployee.DOR;
        // The resignation date goes to text and back at the comparison, so only its calendar date
        // is used against each day.
        string DateOfResigning = DOR.ToString("dd-MMM-yyyy");

        int i;
        double TotalPresent = 0;
        double Absent = 0;
        double TotalWorkDays = 0;
        int WeeklyOff = 0;
        int Holidays = 0;
        double TempPresent = 0;
        double lWeeklyOffPresent = 0;
        double lHolidaysPresent = 0;
        double PL = 0;
        double CL = 0;
        double SL = 0;
        double OtherLeave = 0;
        double AbsentOtherLeave = 0;
        double PayDays = 0;
        int TotalLateBy = 0;
        int EarlyBy = 0;
        double TotalOverTime = 0;
        int OutofrangeOtherLeave = 0;
        double Tempfromdate = 0;
        DateTime TempFromDate = Fromdate;
        DataView dvAttDetails = new DataView(dsSource.Tables[0], "EmployeeId=" + Conversions.ToString(objEmployee.EmployeeId), "", DataViewRowState.CurrentRows);

        for (i = 0; i <= Days; i++)
        {
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1)] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1));
            }
            DataView dvAttendanceDate = new DataView(dvAttDetails.ToTable(), "AttendanceDate=#" + TempFromDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);

            // Days on or before the resignation date are processed. Later days add to the
            // out-of-range count and leave their cell empty.
            if (DateTime.Compare(Conversions.ToDate(DateOfResigning), TempFromDate) >= 0)
            {
                if (dvAttendanceDate.Count == 1)
                {
                    dr[Conversions.ToString(i + 1)] = (object)Conversions.ToString(dvAttendanceDate[0]["StatusCode"]);
                    TotalPresent += Conversions.ToDouble(dvAttendanceDate[0]["Present"]);
                    Absent += Conversions.ToDouble(dvAttendanceDate[0]["Absent"]);
                    WeeklyOff += Conversions.ToInteger(dvAttendanceDate[0]["WeeklyOff"]);
                    // Despite the name, this total sums LeaveDuration and is written to the
                    // LeaveDays column.
                    TotalWorkDays += Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                    Holidays += Conversions.ToInteger(dvAttendanceDate[0]["Holiday"]);
                    // Overtime is totalled only on weekly-off days and is reported as
                    // TotalWeekendHours in raw minutes.
                    if (Conversions.ToInteger(dvAttendanceDate[0]["WeeklyOff"]) > 0)
                    {
                        TotalOverTime += Conversions.ToDouble(dvAttendanceDate[0]["OverTime"]);
                    }
                    // The non-short-circuit '&' evaluates both conversions every time; presence
                    // counts only when the day is also a weekly off.
                    if (Conversions.ToDouble(dvAttendanceDate[0]["Present"]) > 0 & Conversions.ToInteger(dvAttendanceDate[0]["WeeklyOff"]) > 0)
                    {
                        lWeeklyOffPresent += Conversions.ToDouble(dvAttendanceDate[0]["Present"]);
                    }
                    if (Conversions.ToDouble(dvAttendanceDate[0]["Present"]) > 0 & Conversions.ToInteger(dvAttendanceDate[0]["Holiday"]) > 0)
                    {
                        lHolidaysPresent += Conversions.ToDouble(dvAttendanceDate[0]["Present"]);
                    }

                    // The flag is compared to the text "-1" here, while the CSV export reads the
                    // same field as a boolean.
                    if (Operators.ConditionalCompareObjectEqual(dvAttendanceDate[0]["IsOnLeave"], "-1", false))
                    {
                        string strLeaveType = Conversions.ToString(dvAttendanceDate[0]["LeaveType"]);
                        // Every leave type whose short name matches and is marked Absent adds the
                        // day's leave duration. The loop does not stop at the first match.
                        for (int intLeaveType = 0; intLeaveType < objLeaveType.Count; intLeaveType++)
                        {
                            if (Operators.ConditionalCompareObjectEqual(objLeaveType[intLeaveType]["LeaveTypeSName"], strLeaveType, false) && Operators.ConditionalCompareObjectEqual(objLeaveType[intLeaveType]["MarkedAs"], "Absent", false))
                            {
                                AbsentOtherLeave = AbsentOtherLeave + Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                            }
                        }
                    }

                    // Every day with a row falls into one of these branches, so a day whose
                    // LeaveType is not PL, CL or SL adds its LeaveDuration to OtherLeave.
                    if (Operators.CompareString(Conversions.ToString(dvAttendanceDate[0]["LeaveType"]), "PL", false) == 0)
                    {
                        PL += Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                    }
                    else if (Operators.CompareString(Conversions.ToString(dvAttendanceDate[0]["LeaveType"]), "CL", false) == 0)
                    {
                        CL += Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                    }
                    else if (Operators.CompareString(Conversions.ToString(dvAttendanceDate[0]["LeaveType"]), "SL", false) == 0)
                    {
                        SL += Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                    }
                    else
                    {
                        OtherLeave += Conversions.ToDouble(dvAttendanceDate[0]["LeaveDuration"]);
                    }
                    // These count days with a positive late or early value, not the minutes
                    // themselves.
                    if (Conversions.ToInteger(dvAttendanceDate[0]["LateBy"])>0)
                    {
                        TotalLateBy = TotalLateBy + 1;
                    }
                    if(Conversions.ToInteger(dvAttendanceDate[0]["EarlyBy"]) > 0)
                    {
                        EarlyBy  = EarlyBy + 1;
                    }
                }
            }
            else
            {
                OutofrangeOtherLeave = OutofrangeOtherLeave + 1;
            }

            dvAttendanceDate.Dispose();
            dvAttendanceDate = null;
            TempFromDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempFromDate);
        }

        // Days inside the employment period. For example, Days = 29 (30 days) with resignation on
        // day 20 leaves 10 days out of range, giving 20.
        Tempfromdate = (Days + 1) - OutofrangeOtherLeave;

        // Continuing the example: with 2 absent days and 1 day of leave marked Absent, PayDays is
        // 20 - 3 = 17.
        PayDays = Tempfromdate - (Absent + AbsentOtherLeave);
        dr["PresentDays"] = (object)Conversions.ToString(TotalPresent);
        dr["AbsentDays"] = (object)Conversions.ToString(Absent);
        dr["WeeklyOff"] = (object)Conversions.ToString(WeeklyOff);
        dr["Holidays"] = (object)Conversions.ToString(Holidays);
        dr["LeaveDays"] = (object)Conversions.ToString(TotalWorkDays);
        dr["WeeklyOffPresent"] = (object)Conversions.ToString(lWeeklyOffPresent);
        dr["HolidayPresent"] = (object)Conversions.ToString(lHolidaysPresent);
        dr["PL"] = (object)Conversions.ToString(PL);
        dr["SL"] = (object)Conversions.ToString(SL);
        dr["CL"] = (object)Conversions.ToString(CL);
        dr["OtherLeave"] = (object)Conversions.ToString(OtherLeave);
        dr["PayDays"] = (object)Conversions.ToString(PayDays);
        dr["LateBy"] = (object)Conversions.ToString(TotalLateBy);
        dr["EarlyBy"] = (object)Conversions.ToString(EarlyBy);
        dr["TotalWeekendHours"] = (object)Conversions.ToString(TotalOverTime);

        // Employees with no source rows in the range are left out of the table.
        if (dvAttDetails.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
        }
        dvAttDetails.Dispose();
        dvAttDetails = null;
    }

    /// <summary>
    /// Fills, for one employee, each day's status code and three period statuses into columns "n",
    /// "nd1", "nd2" and "nd3". It then writes a single text line of totals into LogRecords. The row
    /// is added only when the employee has source rows.
    /// </summary>
    private void CalculatePeriodwiseReportSummary(Employee objEmployee, int Days, DateTime Fromdate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataRow dr = dsTarget.Tables["EmployeeAttendance"].NewRow();
        dr["EmployeeId"] = (object)(objEmployee.EmployeeId);
        dr["EmployeeCode"] = (object)(objEmployee.EmployeeCode);
        dr["EmployeeName"] = (object)(objEmployee.EmployeeName);
        dr["Department"] = (object)(objEmployee.DepartmentSName);
        dr["Company"] = (object)(objEmployee.CompanySName);
        dr["CompanyLogo"] = (object)objEmployee.CompanyLogo;

        int i;
        DateTime TempFromDate = Fromdate;

        double TotalPresent = 0;
        double Absent = 0;
        double Holidays = 0;
        double WeeklyOff = 0;
        double lLeaves = 0;
        double LateBy = 0;
        double TotalWorkingMinutes = 0;
        double TotalOverTime = 0;

        int EarlyGoing = 0;
        int TDLateBy = 0;
        DataView dvAttDetails = new DataView(dsSource.Tables[0], "EmployeeId=" + Conversions.ToString(objEmployee.EmployeeId), "", DataViewRowState.CurrentRows);

        for (i = 0; i <= Days; i++)
        {
            DataView dvAttendanceDate = new DataView(dvAttDetails.ToTable(), "AttendanceDate=#" + TempFromDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
            // All four per-day columns are created on first use and shared across employees, as in
            // the other summaries.
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1)] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1));
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1) + "d1"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1) + "d1");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1) + "d2"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1) + "d2");
            }
            if (dsTarget.Tables["EmployeeAttendance"].Columns[Conversions.ToString(i + 1) + "d3"] == null)
            {
                dsTarget.Tables["EmployeeAttendance"].Columns.Add(Conversions.ToString(i + 1) + "d3");
            }
            // Only a day with exactly one source row fills its four cells; otherwise they stay
            // empty.
            if (dvAttendanceDate.Count == 1)
            {
                dr[Conversions.ToString(i + 1)] = (object)Conversions.ToString(dvAttendanceDate[0]["StatusCode"]);
                dr[Conversions.ToString(i + 1) + "d1"] = (object)Conversions.ToString(dvAttendanceDate[0]["P1Status"]);
                dr[Conversions.ToString(i + 1) + "d2"] = (object)Conversions.ToString(dvAttendanceDate[0]["P2Status"]);
                dr[Conversions.ToString(i + 1) + "d3"] = (object)Conversions.ToString(dvAttendanceDate[0]["P3Status"]);
            }
            dvAttendanceDate.Dispose();
            dvAttendanceDate = null;
            TempFromDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempFromDate);
        }

        string AvgWorkHH_MM = (new DateFormat()).ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalOverTime)));
        string AvgTotalMin_HH_MM = (new DateFormat()).ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(TotalWorkingMinutes)));
        double N_TotalMInutes = 0;
        string N_Minutes_HH_MM = (new DateFormat()).ConvertMinuteToProperFormat(Convert.ToInt32(Math.Round(N_TotalMInutes)));
        // The summary is one concatenated label string rather than separate columns, so any change
        // to its wording shows up directly in the report.
        dr["LogRecords"] = (object)" Total Duration: " + AvgTotalMin_HH_MM + " Hrs. Total OT: " + AvgWorkHH_MM + " Hrs. Present: " + Conversions.ToString(TotalPresent) + " Absent: " + Conversions.ToString(Absent) + " WeeklyOff: " + Conversions.ToString(WeeklyOff) + " Holidays: " + Conversions.ToString(Holidays) + " Leaves Taken: " + Conversions.ToString(lLeaves) + " Late By Hrs: " + Conversions.ToString(N_Minutes_HH_MM) + " Late By Days: " + Conversions.ToString(TDLateBy) + " Early going By Days: " + Conversions.ToString(EarlyGoing) + "";
        if (dvAttDetails.Count > 0)
        {
            dsTarget.Tables["EmployeeAttendance"].Rows.Add(dr);
        }
        dvAttDetails.Dispose();
        dvAttDetails = null;
    }

    /// <summary>
    /// Fills the header row of day labels for the range, adding a column "1" to "n" for each day.
    /// The first day creates the row and later days update that same row. For a range from the 1st
    /// to the 30th, DateDiff gives 29, the loop runs 30 times, and a Monday the 3rd is labelled "3
    /// M".
    /// </summary>
    private void getAttendanceDates(DateTime fromdate, DateTime Todate, ref DataSet dsTarget)
    {
        var tbldates = new DataTable();
        tbldates.TableName = "AttendanceDetails_Dates";
        dsTarget.Tables.Add(tbldates);

        int totalDays;
        // DateDiff counts day boundaries, so equal from and to dates give 0 and the loop still
        // writes one column.
        totalDays = (int)DateAndTime.DateDiff(DateInterval.Day, fromdate, Todate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);

        int i;
        DateTime TempFromDate = fromdate;
        for (i = 0; i <= totalDays; i++)
        {
            if (dsTarget.Tables["Dates"].Columns[Conversions.ToString(i + 1)] == null)
            {
                dsTarget.Tables["Dates"].Columns.Add(Conversions.ToString(i + 1));
            }
            DataRow dr;
            if (dsTarget.Tables["Dates"].Rows.Count != 0)
            {
                dr = dsTarget.Tables["Dates"].Rows[0];
                dr[Conversions.ToString(i + 1)] = Conversions.ToString(TempFromDate.Day) + " " + GetDayOfTheWeek((int)TempFromDate.DayOfWeek);
                // For this report type, the label is replaced by the ISO date, which other code
                // can match against attendance dates.
                if (Operators.CompareString(ReportType, "Monthly First In Report", false) == 0)
                {
                    dr[Conversions.ToString(i + 1)] = TempFromDate.ToString("yyyy-MM-dd");
                }
                // Marks the updated header row unchanged, so it is not seen as modified in the
                // data set.
                dr.AcceptChanges();
            }
            else
            {
                dr = dsTarget.Tables["Dates"].NewRow();
                dr[Conversions.ToString(i + 1)] = Conversions.ToString(TempFromDate.Day) + " " + GetDayOfTheWeek((int)TempFromDate.DayOfWeek);
                if (Operators.CompareString(ReportType, "Monthly First In Report", false) == 0)
                {
                    dr[Conversions.ToString(i + 1)] = TempFromDate.ToString("yyyy-MM-dd");
                }
                dsTarget.Tables["Dates"].Rows.Add(dr);
            }
            TempFromDate = DateAndTime.DateAdd(DateInterval.Day, 1, TempFromDate);
        }

    }

    /// <summary>
    /// Maps a DayOfWeek number (0 = Sunday to 6 = Saturday) to a short label. "Th" and "St" keep
    /// Thursday and Saturday apart from Tuesday and Sunday, and any other number gives an empty
    /// string.
    /// </summary>
    public string GetDayOfTheWeek(int Day)
    {
        string ReturnValue;
        switch (Day)
        {
            case 0:
                {
                    ReturnValue = "S";
                    break;
                }
            case 1:
                {
                    ReturnValue = "M";
                    break;
                }
            case 2:
                {
                    ReturnValue = "T";
                    break;
                }
            case 3:
                {
                    ReturnValue = "W";
                    break;
                }
            case 4:
                {
                    ReturnValue = "Th";
                    break;
                }
            case 5:
                {
                    ReturnValue = "F";
                    break;
                }
            case 6:
                {
                    ReturnValue = "St";
                    break;
                }

            default:
                {
                    ReturnValue = "";
                    break;
                }
        }

        return ReturnValue;
    }


    /// <summary>
    /// Writes a CSV of monthly totals per employee to the response and ends it. The header is the
    /// employee code, present days, one column per leave type, then weekly off, holiday and absent
    /// days. EmployeeList sets the row count, but employee details are read from objEmployeeList at
    /// the same index, so the two lists must stay parallel. An employee with no attendance rows
    /// gets no line.
    /// </summary>
    public void ExportToExcelMonthlySummaryDetailsForSpine(DataTable EmployeeDataTable, ArrayList EmployeeList, string FromDate, string ToDate, ArrayList objEmployeeList)
    {
        int i = 0;
        var Objdateformat = new DateFormat();
        string columnstring = "";

        columnstring = "Employee Code ,Present Days,";

        // leavetype
        var leaveType = new ArrayList();
        var MyError = new ErrorObj();
        int intCount = 0;
        // The leave type list sets both the header columns and the order of each employee's leave
        // values, so both loops must walk it the same way.
        LeaveTypeManagement.GetLeaveTypeNamesList(ref leaveType, ref MyError);
        while (leaveType.Count > intCount)
        {
            columnstring = columnstring + ((RecordList)leaveType[intCount]).Name.ToString() + ",";
            intCount += 1;
        }

        columnstring += "Weekly Off,Holiday,Absent Days\r\n";

        int intLeaveType;

        double lPresentDays, lAbsentDays;
        int lWeeklyOff, lHolidays;
        double lWeeklyOffPresent, lHolidaysPresent;
        DateTime lDate;
        DataView dvEmployees, dvLeaveDetails;

        for (i = 0; i < EmployeeList.Count; i++)
        {
            // Each RecordList's Valuename is used as a running leave total and is reset to "0" for
            // every employee.
            intCount = 0;
            while (leaveType.Count > intCount)
            {
                ((RecordList)leaveType[intCount]).Valuename = Conversions.ToString(0);
                intCount += 1;
            }

            intLeaveType = 0;
            lPresentDays = 0;
            lAbsentDays = 0;
            lWeeklyOff = 0;
            lHolidays = 0;
            lWeeklyOffPresent = 0;
            lHolidaysPresent = 0;

            lDate = Conversions.ToDate(FromDate);
            dvEmployees = new DataView(EmployeeDataTable, "EmployeeId=" + Conversions.ToString(((Employee)objEmployeeList[i]).EmployeeId), "", DataViewRowState.CurrentRows);
            // Compares calendar dates only, so the last day of the range is included.
            while (DateTime.Compare(Conversions.ToDate(lDate.ToString("yyyy-MM-dd")), Conversions.ToDate(ToDate)) <= 0)
            {
                // single user------------------------
                dvLeaveDetails = new DataView(dvEmployees.ToTable(), "AttendanceDate=#" + lDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
                if (dvLeaveDetails.Count == 1)
                {
                    lPresentDays += Conversions.ToDouble(dvLeaveDetails[0]["Present"]);
                    lAbsentDays += Conversions.ToDouble(dvLeaveDetails[0]["Absent"]);
                    lWeeklyOff += Conversions.ToInteger(dvLeaveDetails[0]["WeeklyOff"]);
                    lHolidays += Conversions.ToInteger(dvLeaveDetails[0]["Holiday"]);
                    // Presence on a weekly off or holiday is kept separately so it can be
                    // subtracted below.
                    if (Conversions.ToDouble(dvLeaveDetails[0]["Present"]) > 0 & Conversions.ToInteger(dvLeaveDetails[0]["WeeklyOff"]) > 0)
                    {
                        lWeeklyOffPresent += Conversions.ToDouble(dvLeaveDetails[0]["Present"]);
                    }
                    if (Conversions.ToDouble(dvLeaveDetails[0]["Present"]) > 0 & Conversions.ToInteger(dvLeaveDetails[0]["Holiday"]) > 0)
                    {
                        lHolidaysPresent += Conversions.ToDouble(dvLeaveDetails[0]["Present"]);
                    }
                    // Adds the day's leave duration to the first leave type whose Id matches. A
                    // leave type id not in the list adds nothing.
                    if (Conversions.ToBoolean(dvLeaveDetails[0]["IsOnLeave"]))
                    {
                        intCount = 0;
                        while (leaveType.Count > intCount)
                        {
                            if (((RecordList)leaveType[intCount]).Id == Conversions.ToInteger(dvLeaveDetails[0]["LeaveTypeId"]))
                            {
                                ((RecordList)leaveType[intCount]).Valuename = Conversions.ToString(Conversions.ToDouble(((RecordList)leaveType[intCount]).Valuename) + Conversions.ToDouble(dvLeaveDetails[0]["LeaveDuration"]));
                                break;
                            }
                            intCount += 1;
                        }
                    }

                }

                lDate = DateAndTime.DateAdd(DateInterval.Day, 1, lDate);
            }

            if (dvEmployees.Count > 0)
            {
                // include holidays if checkbox is checked.
                if (chk_IncludeHPInPR.Checked == false && lHolidaysPresent > 0)
                {
                    lPresentDays = lPresentDays - lHolidaysPresent;
                }
                // include weeklyoff in paydays
                if (chk_IncludeWOPInPR.Checked == false && lWeeklyOffPresent > 0)
                {
                    lPresentDays = lPresentDays - lWeeklyOffPresent;
                }
                // Commas become spaces so a code cannot split into extra CSV columns.
                string PrefixZeroEmpCode = ((Employee)objEmployeeList[i]).EmployeeCode.ToString().Replace(",", " ");
                if (chk_prefixZero.Checked)
                {
                    // Pads the code with leading zeros to the digit count chosen in the drop-down.
                    CommonFunctions.PrefixZeroInString(ref PrefixZeroEmpCode, Conversions.ToInteger(drp_NoofDigit.Text));
                }
                columnstring = columnstring + PrefixZeroEmpCode + ","; // employee code
                columnstring = columnstring + lPresentDays.ToString().Replace(",", " ") + ",";
                intCount = 0;
                while (leaveType.Count > intCount)
                {
                    columnstring = columnstring + ((RecordList)leaveType[intCount]).Valuename + ",";
                    intCount += 1;
                }
                columnstring = columnstring + Conversions.ToString(lWeeklyOff) + ",";
                columnstring = columnstring + Conversions.ToString(lHolidays) + ",";
                // The line is written with a trailing comma and line break, and the next step
                // trims both.
                columnstring = columnstring + lAbsentDays.ToString().Replace(",", " ") + ",\r\n";
                if (Operators.CompareString(columnstring, "", false) != 0)
                {
                    // Cuts from the last comma onward and adds a new line break. For example,
                    // "...,3,\r\n" becomes "...,3\r\n".
                    columnstring = columnstring.Remove(columnstring.LastIndexOf(",")) + "\r\n";
                }
            }
            dvEmployees.Dispose();
            dvEmployees = null;
        }
        // The attachment header makes the browser download the text as a file instead of showing
        // it.
        Response.AddHeader("Content-Disposition", "attachment; filename=MonthlySummaryCSVExport.csv");
        Response.ContentType = "application/vnd.ms-excel";
        // A one-day cookie flag is sent with the download, so client code can tell that the file
        // was delivered.
        var cookie = new HttpCookie("ExcelDownloadFlag");
        cookie.Value = "Flag";
        cookie.Expires = DateTime.Now.AddDays(1d);
        Response.AppendCookie(cookie);
        Response.Write(columnstring);
        Response.Flush();
        // Ends the response, so nothing in the page runs or renders after the CSV is written.
        Response.End();
    }
}
