/*
 * Builds payroll and shift data for the summary report page. GetAttData walks each day of the
 * month picked in the year and month drop-downs and adds up one employee's attendance rows into
 * the PaySlip passed by reference. For the detailed payslip report it also works out sanctioned
 * and consumed leave for the attendance year. Calculate_Bank_Transfer_Statement_report adds a
 * net-salary row to the PayslipDetails table, but only for employees paid by bank transfer.
 * Generate_Employee_Shift_Scheduler fills the page's ObjSourceDataset, builds per-employee rows
 * and a date table, binds three data sources to a new ReportViewer1, then clears and disposes both
 * datasets before calling GeneratePDFReport.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Data;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.SessionState;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Utilities;
using eTimeTrackLiteLibrary.Manage;
using System.Collections.Generic;
using ClosedXML.Excel;
using Microsoft.Reporting.WebForms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DateFormat = eTimeTrackLiteLibrary.Utilities.DateFormat;
using FirstDayOfWeek = Microsoft.VisualBasic.FirstDayOfWeek;

public partial class Reports_SummaryReport : System.Web.UI.Page, IRequiresSessionState {

    #region Pay slip Generation....
    /// <summary>
    /// Fills the attendance fields of objPaySlip for one employee, and for the "Generate Payslip
    /// With Attendance Details" report also fills the leave fields. AttDataset.Tables[0] must hold
    /// EmployeeId, AttendanceDate, Present, Absent, WeeklyOff, LeaveDuration, Holiday, LeaveType
    /// and OverTime columns. objLeaveTypeListView must hold LeaveTypeId, LeaveTypeSName, Gender and
    /// YearlyLimit.
    /// </summary>
    public void GetAttData(DataSet AttDataset, DataView objLeaveTypeListView, ref PaySlip objPaySlip, Employee ObjEmployee) {
        string pdate, Today;
        DateFormat objDateFormat = new DateFormat();
        Double Absent = 0, leaves = 0, LeaveCount = 0;
        int Holiday = 0, Offday = 0, Overtime = 0, OTDaysCount = 0;
        Double PLLeaves = 0, CLLeaves = 0, SLLeaves = 0, OtherLeaves = 0;
        Double Present = 0;
        DateTime _ItemDate;
        string LeaveStr;

        // pdate is the first day of the selected month, built from the drop-down values. It is the
        // start of the day-by-day walk below.
        pdate = drp_SelectYrear.SelectedValue + "-" + drp_SelectMonth.SelectedValue + "-01";
        // Adds one month to the first day and steps back one day to get the month's last day. For
        // example, 2024-02-01 becomes 2024-03-01, then 2024-02-29.
        Today = DateAndTime.DateAdd(DateInterval.Day, -1, DateAndTime.DateAdd(DateInterval.Month, 1, Conversions.ToDate(pdate))).ToString("yyyy-MM-dd");
        _ItemDate = Conversions.ToDate(pdate);

        // Filters by employee once, so each daily view below searches only this employee's rows.
        DataView EmpAttendView = new DataView(AttDataset.Tables[0], "EmployeeId=" + ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows);
        DataView AttendView;

        while (DateTime.Compare(_ItemDate, Conversions.ToDate(Today)) <= 0)
        {

            // Copies the employee's rows to a table and keeps those whose AttendanceDate equals
            // the current day, written as a #yyyy-MM-dd# date literal.
            AttendView = new DataView(EmpAttendView.ToTable(), "AttendanceDate=#" + _ItemDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows);
            // A day counts only when exactly one row matches. Days with no row, or with several
            // rows, add nothing to any total.
            if (AttendView.Count == 1)
            {
                // Present, Absent and LeaveDuration are summed as doubles, so fractions such as
                // half days add up. WeeklyOff and Holiday are summed as integers.
                Present += Conversions.ToDouble(AttendView[0]["Present"]);
                Absent += Conversions.ToDouble(AttendView[0]["Absent"]);
                Offday += Conversions.ToInteger(AttendView[0]["WeeklyOff"]);
                leaves += Conversions.ToDouble(AttendView[0]["LeaveDuration"]);
                Holiday += Conversions.ToInteger(AttendView[0]["Holiday"]);
                // The comparison is case-sensitive. Any leave type other than PL, CL or SL falls
                // into OtherLeaves, which adds zero when the day's LeaveDuration is zero.
                if (string.Compare(Conversions.ToString(AttendView[0]["LeaveType"]), "PL") == 0)
                {
                    PLLeaves += Conversions.ToDouble(AttendView[0]["LeaveDuration"]);
                }
                else if (string.Compare(Conversions.ToString(AttendView[0]["LeaveType"]), "CL") == 0)
                {
                    CLLeaves += Conversions.ToDouble(AttendView[0]["LeaveDuration"]);
                }
                else if (string.Compare(Conversions.ToString(AttendView[0]["LeaveType"]), "SL") == 0)
                {
                    SLLeaves += Conversions.ToDouble(AttendView[0]["LeaveDuration"]);
                }
                else
                {
                    (OtherLeaves) += Conversions.ToDouble(AttendView[0]["LeaveDuration"]);
                }

                // Only days with positive overtime count toward OTDaysCount. Overtime is totalled
                // in the unit that ConvertMinuteToProperFormat expects, which is minutes.
                if (Conversions.ToInteger(AttendView[0]["OverTime"]) > 0)
                {
                    OTDaysCount += 1;
                    Overtime += Conversions.ToInteger(AttendView[0]["OverTime"]);
                }
            }

            AttendView.Dispose();
            AttendView = null;
            _ItemDate = DateAndTime.DateAdd(DateInterval.Day, 1, _ItemDate);
        }

        // Produces text such as "PL : 1  CL : 0.5  SL : 0  Other : 2" for the pay slip's leave
        // line.
        LeaveStr = "PL : " + PLLeaves + "  CL : " + CLLeaves + "  SL : " + SLLeaves + "  Other : " + OtherLeaves;

        objPaySlip.OTDays = Conversions.ToString(OTDaysCount);
        objPaySlip.LeaveRecords = LeaveStr;
        objPaySlip.OTHours = objDateFormat.ConvertMinuteToProperFormat(Overtime);
        objPaySlip.DaysWorked = Conversions.ToString(Present);
        objPaySlip.Holiday = Conversions.ToString(Holiday);
        objPaySlip.WeeklyOff = Conversions.ToString(Offday);

        // The exact, case-sensitive report name decides whether the sanctioned and consumed leave
        // figures are worked out at all. Otherwise those pay slip fields are left untouched.
        if (string.Compare(ReportName, "Generate Payslip With Attendance Details") == 0)
        {
            DataView objEmployeeLeaveSummary = new DataView();
            ErrorObj objError = new ErrorObj();
            Double PLSanction = 0, CLSanction = 0, SLSanction = 0, OtherSanction = 0;
            int LeaveFilter;

            Double PLLCount = 0, CLLCount = 0, SLLCount = 0, OLCount = 0;

            //Total Sanctioned leaves for the year
            LeaveFilter = ObjEmployee.EmployeeId;

            DateTime dt = Conversions.ToDate(pdate);
            // The leave summary is fetched for the calendar year of the selected month, not for
            // the attendance year used further down.
            EmployeeLeaveManagement.GetEmployeeLeaveSummary(LeaveFilter, Conversions.ToString(dt.Year), ref objEmployeeLeaveSummary, ref objError, "");

            // For each leave type, the inner loop searches the employee's summary for a row with
            // the same LeaveTypeId. PL, CL and SL take the matched AllowedLeaves value, while all
            // other types add theirs into OtherSanction.
            for (int Count = 0; (objLeaveTypeListView.Count) > Count; Count++)
            {
                for (LeaveFilter = 0; LeaveFilter != objEmployeeLeaveSummary.Count; LeaveFilter++)
                {
                    if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeId"], objEmployeeLeaveSummary[LeaveFilter]["LeaveTypeId"], false))
                    {
                        if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "PL", false))
                        {
                            PLSanction = Conversions.ToDouble(objEmployeeLeaveSummary[LeaveFilter]["AllowedLeaves"]);
                        }
                        else { if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "CL", false)) { CLSanction = Conversions.ToDouble(objEmployeeLeaveSummary[LeaveFilter]["AllowedLeaves"]); } else { if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "SL", false)) { SLSanction = Conversions.ToDouble(objEmployeeLeaveSummary[LeaveFilter]["AllowedLeaves"]); } else { OtherSanction += Conversions.ToDouble(objEmployeeLeaveSummary[LeaveFilter]["AllowedLeaves"]); } } }
                        // Breaking early leaves LeaveFilter below the summary count. That is how
                        // the check after the loop tells a match from no match.
                        break;
                    }
                }
                // When no summary row was found, the type's YearlyLimit applies if its Gender
                // equals the employee's or is "All". The non-short-circuit | evaluates both
                // comparisons.
                if (LeaveFilter == objEmployeeLeaveSummary.Count)
                {


                    if (Operators.ConditionalCompareObjectEqual(ObjEmployee.Gender, objLeaveTypeListView[Count]["Gender"], false) | Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["Gender"], "All", false))
                    {
                        if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "PL", false))
                        {
                            PLSanction = Conversions.ToDouble(objLeaveTypeListView[Count]["YearlyLimit"]);
                        }
                        else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "CL", false))
                        {
                            CLSanction = Conversions.ToDouble(objLeaveTypeListView[Count]["YearlyLimit"]);
                        }
                        else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "SL", false))
                        {
                            SLSanction = Conversions.ToDouble(objLeaveTypeListView[Count]["YearlyLimit"]);
                        }
                        else
                        {
                            OtherSanction += Conversions.ToDouble(objLeaveTypeListView[Count]["YearlyLimit"]);
                        }
                    }
                    else
                    {
                        // On a gender mismatch PL, CL and SL are set to zero. Other types are
                        // skipped, so they add nothing to OtherSanction.
                        if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "PL", false))
                        {
                            PLSanction = 0;
                        }
                        else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "CL", false))
                        {
                            CLSanction = 0;
                        }
                        else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[Count]["LeaveTypeSName"], "SL", false))
                        {
                            SLSanction = 0;
                        }
                    }
                }
            }

            //Total Leaves Consumed

            DataView objEmployeeLeaveportal = new DataView();

            DateTime dt1;
            DateTime dt2;
            string FinancialStartDate;
            string FinancialEndDate;

            // Rebuilding the selected month's date from year, month and day drops any time part,
            // so the comparison with dt2 is by date only.
            dt1 = dt;
            FinancialStartDate = Conversions.ToString(dt1.Year) + "-" + dt1.Month + "-" + dt1.Day;
            dt1 = Conversions.ToDate(FinancialStartDate);

            // dt2 is the attendance-year start date in the selected month's calendar year, taken
            // from the MasterSettings object held in session.
            FinancialEndDate = Conversions.ToString(dt.Year) + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartMonth + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate;
            dt2 = Conversions.ToDate(FinancialEndDate);

            // If the selected month is before that start, its attendance year began a year earlier.
            // Example: with start month 4, day 1 and selected month 2024-02, the
            // window becomes 2023-04-01 to 2024-03-31.
            if (DateTime.Compare(dt1, dt2) < 0)
            {
                FinancialStartDate = Conversions.ToString(dt.Year - 1) + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartMonth + "-" + ((MasterSettings)Session["MasterSettings"]).AttendanceYearStartDate;
                dt2 = Conversions.ToDate(FinancialStartDate);
            }
            // The window end is one year after the start, minus one day.
            dt = DateAndTime.DateAdd(DateInterval.Day, -1, DateAndTime.DateAdd(DateInterval.Year, 1, dt2));

            FinancialEndDate = dt.ToString("yyyy-MM-dd");

            string LeaveDateFilter = "";
            // A leave entry is kept if it starts inside the window, ends inside it, or spans it
            // entirely. It must also be approved (IsApproved=-1) and belong to this employee.
            LeaveDateFilter = " ((FromDate >= #" + dt2.ToString("yyyy-MM-dd") + "# and ";
            LeaveDateFilter = LeaveDateFilter + " FromDate <= #" + Conversions.ToDate(FinancialEndDate).ToString("yyyy-MM-dd") + "#) or ";
            LeaveDateFilter = LeaveDateFilter + " (ToDate >= #" + dt2.ToString("yyyy-MM-dd") + "# and ";
            LeaveDateFilter = LeaveDateFilter + " ToDate <= #" + Conversions.ToDate(FinancialEndDate).ToString("yyyy-MM-dd") + "# ) or ";
            LeaveDateFilter = LeaveDateFilter + " (FromDate <= #" + dt2.ToString("yyyy-MM-dd") + "# and ";
            LeaveDateFilter = LeaveDateFilter + " ToDate >= #" + Conversions.ToDate(FinancialEndDate).ToString("yyyy-MM-dd") + "# )) and ";
            LeaveDateFilter = LeaveDateFilter + " IsApproved=-1 and EmployeeId=" + ObjEmployee.EmployeeId;

            // The login user in session supplies the company list and the AccessInvisible setting
            // for the lookup.
            LeaveEntryManagement.GetLeaveEntryDetailsWithFilterExperession(ref objEmployeeLeaveportal, ((User)Session["LoginUser"]).CompanyIdList, ((User)Session["LoginUser"]).AccessInvisible, LeaveDateFilter, ref objError, " asc");

            int LCount;
            if (objEmployeeLeaveportal.Count > 0)
            {

                // For each leave type, LeaveCount is reset and then sums the days of every
                // matching entry.
                for (LCount = 0; objLeaveTypeListView.Count != LCount; LCount++)
                {
                    LeaveCount = 0;
                    for (LeaveFilter = 0; objEmployeeLeaveportal.Count != LeaveFilter; LeaveFilter++)
                    {

                        if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeId"], objEmployeeLeaveportal[LeaveFilter]["LeaveTypeId"], false))
                        {
                            if (Operators.ConditionalCompareObjectEqual(objEmployeeLeaveportal[LeaveFilter]["LeaveStatus"], "HalfDay", false))
                            {
                                // Days are counted inclusively as the absolute date difference
                                // plus one, then scaled by the leave status. For example, a
                                // HalfDay entry from 2024-05-01 to 2024-05-03 adds 3 / 2.0 = 1.5.
                                // A leave that crosses the window edge is counted in full.
                                LeaveCount += (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["FromDate"]), Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) / 2.0;
                            }
                            else if (Operators.ConditionalCompareObjectEqual(objEmployeeLeaveportal[LeaveFilter]["LeaveStatus"], "QuarterDay", false))
                            {
                                LeaveCount += (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["FromDate"]), Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) / 4.0;
                            }
                            else if (Operators.ConditionalCompareObjectEqual(objEmployeeLeaveportal[LeaveFilter]["LeaveStatus"], "3/4Day", false))
                            {
                                LeaveCount += (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["FromDate"]), Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) * 0.75;
                            }
                            else
                            {
                                // Any status other than HalfDay, QuarterDay or 3/4Day counts every
                                // day of the range as a whole day.
                                LeaveCount += (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["FromDate"]), Conversions.ToDate(objEmployeeLeaveportal[LeaveFilter]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1);

                            }
                        }
                    }
                    // PL, CL and SL are assigned, so if two leave types share one of these short
                    // names, the later one wins. Other types are added into OLCount.
                    if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "PL", false))
                    {
                        PLLCount = LeaveCount;
                    }
                    else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "CL", false))
                    {
                        CLLCount = LeaveCount;
                    }
                    else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "SL", false))
                    {
                        SLLCount = LeaveCount;
                    }
                    else
                    {
                        OLCount = OLCount + LeaveCount;
                    }
                }
            }
            else
            {
                // With no approved entries in the window, every consumed count stays zero. This
                // loop only assigns zeros again.
                for (LCount = 0; objLeaveTypeListView.Count != LCount; LCount++)
                {
                    if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "PL", false))
                    {
                        PLLCount = 0;

                    }
                    else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "CL", false))
                    {
                        CLLCount = 0;
                    }

                    else if (Operators.ConditionalCompareObjectEqual(objLeaveTypeListView[LCount]["LeaveTypeSName"], "SL", false))
                    {
                        SLLCount = 0;
                    }
                    else
                    {
                        OLCount = OLCount + 0;
                    }
                }
            }


            // Consumed counts cover the attendance-year window. The sanction counts below come
            // from the calendar-year summary or from YearlyLimit.
            objPaySlip.PLConsumedCount = PLLCount;
            objPaySlip.CLConsumedCount = CLLCount;
            objPaySlip.SLConsumedCount = SLLCount;
            objPaySlip.OtherLeaveConsumedCount = OLCount;

            objPaySlip.PLSanctionCount = PLSanction;
            objPaySlip.CLSanctionCount = CLSanction;
            objPaySlip.SLSanctionCount = SLSanction;
            objPaySlip.OtherLeaveSanctionCount = OtherSanction;

        }

        // Disposes the employee view built at the top of the method.
        EmpAttendView.Dispose();
        EmpAttendView = null;
    }

    /// <summary>
    /// Adds at most one PayslipDetails row to TargetDataset for the employee. The row is added only
    /// when SourceDataset.Tables[0] has a row for the employee and their pay details say "Bank
    /// Transfer".
    /// </summary>
    public void Calculate_Bank_Transfer_Statement_report(DataSet SourceDataset, ref PayrollDetails TargetDataset, Employee ObjEmployee)
    {

        // Only the first matching row is read, so an employee is expected to have a single payroll
        // row here.
        DataView objAttendView = new DataView(SourceDataset.Tables[0], "EmployeeId=" + Conversions.ToString(ObjEmployee.EmployeeId), "", DataViewRowState.CurrentRows);

        ErrorObj objError = new ErrorObj();
        if (objAttendView.Count > 0)
        {
            EmployeePayDetails rEmpBasic = new EmployeePayDetails();
            rEmpBasic.EmployeeId = ObjEmployee.EmployeeId;
            EmployeeManagement.GetEmployeePayDetailsByEmployeeId(ref rEmpBasic, ref objError);

            // The exact, case-sensitive PaymentType decides inclusion. Employees paid any other
            // way get no row.
            if (string.Compare(rEmpBasic.PaymentType, "Bank Transfer") == 0)
            {
                double Earning, Deduction;
                // Fixed earnings are Basic, HRA, DA, Conveyance and TotalOT. Fixed deductions are
                // TDS, PF, PT, ESIC and TotalLOP, which is the loss of pay.
                Earning = Conversions.ToDouble(objAttendView[0]["Basic"]) + Conversions.ToDouble(objAttendView[0]["HRA"]) + Conversions.ToDouble(objAttendView[0]["DA"]) + Conversions.ToDouble(objAttendView[0]["Conveyance"]) + Conversions.ToDouble(objAttendView[0]["TotalOT"]);
                Deduction = Conversions.ToDouble(objAttendView[0]["TDS"]) + Conversions.ToDouble(objAttendView[0]["PF"]) + Conversions.ToDouble(objAttendView[0]["PT"]) + Conversions.ToDouble(objAttendView[0]["ESIC"]) + Conversions.ToDouble(objAttendView[0]["TotalLOP"]);
                int Count;
                int PaySlipRecordId = Conversions.ToInteger(objAttendView[0]["PaySlipRecordId"]);
                DataView objRunPayrollEarnings = new DataView();
                DataView objRunPayrollDeductables = new DataView();
                // Extra earning and deduction lines are loaded by the row's PaySlipRecordId. They
                // are added to the fixed totals below.
                PayslipManagement.GetPaySlipDeductableListByPaySlipId(ref objRunPayrollDeductables, PaySlipRecordId, ref objError);
                PayslipManagement.GetPaySlipEarningListByPaySlipId(ref objRunPayrollEarnings, PaySlipRecordId, ref objError);




                for (Count = 0; objRunPayrollEarnings.Count > Count; Count++)
                {
                    // The running total is rounded to two decimals after each addition. For
                    // example, 1000.005 + 0.004 rounds at each step rather than once at the end.
                    Earning = Math.Round(Earning + Conversions.ToDouble(objRunPayrollEarnings[Count]["Amount"]), 2);
                }

                for (Count = 0; objRunPayrollDeductables.Count > Count; Count++)
                {
                    Deduction = Math.Round(Deduction + Conversions.ToDouble(objRunPayrollDeductables[Count]["Amount"]), 2);
                }

                // NetPay is earnings minus deductions, rounded to two decimals. It goes negative
                // when deductions exceed earnings.
                var NetPay = Math.Round((Earning) - (Deduction), 2);

                DataRow newRow;
                newRow = TargetDataset.Tables["PayslipDetails"].NewRow();
                newRow["EmployeeName"] = ObjEmployee.EmployeeName;
                newRow["EmployeeCode"] = ObjEmployee.EmployeeCode;
                newRow["Company"] = ObjEmployee.CompanySName;
                newRow["Department"] = ObjEmployee.DepartmentSName;
                newRow["BankName"] = rEmpBasic.BankName;
                newRow["BankAccountNumber"] = rEmpBasic.BankAccountNumber;
                newRow["NetSalary"] = NetPay;
                // A null logo, or any exception while assigning it, stores an empty string, so the
                // row is still added.
                try
                {
                    if (ObjEmployee.CompanyLogo == null)
                    {
                        newRow["CompanyLogo"] = "";
                    }
                    else
                    {
                        newRow["CompanyLogo"] = ObjEmployee.CompanyLogo;
                    }
                }
                catch (Exception ex)
                {
                    newRow["CompanyLogo"] = "";
                }
                TargetDataset.Tables["PayslipDetails"].Rows.Add(newRow);
            }
        }

        objAttendView.Dispose();
        objAttendView = null;
    }


    /// <summary>
    /// Renders the monthly employee shift scheduler for the employees in objEmployeeList over
    /// FromDate to ToDate. FilterExpression goes to the shift scheduler query.
    /// </summary>
    public void Generate_Employee_Shift_Scheduler(String FilterExpression,string FromDate,string ToDate,ArrayList objEmployeeList)
    {

        // Becomes the "ShowLogo" report parameter, "Y" when the company-logo checkbox is ticked
        // and "N" otherwise.
        string  ShowCompanyLogo = "N";
        if ((chk_ShowCompanyLogo.Checked))
        {
            ShowCompanyLogo = "Y";
        }

        AttendanceDetails AttendanceDataset = new AttendanceDetails();
        // The report prototype's title is passed on to GetReportDetails as the current date-time
        // text.
        string CurDateTime = ReportProtoType.Title;
        ErrorObj objErrorObj = new ErrorObj();

        int LoopCount;
        // LoopCount is the plain day difference. For example, 2024-05-01 to 2024-05-31 gives 30,
        // and that value is handed to CalculateEmployeeShiftSchedulerDetails.
        LoopCount = Conversions.ToInteger(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(FromDate), Conversions.ToDate(ToDate), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1));
        // Fills the page field ObjSourceDataset with schedule rows, and fills objErrorObj on
        // failure.
        ReportManagement.GetEmployeeShiftSchedulerDetails(FilterExpression, FromDate, ToDate, ref objErrorObj, ref ObjSourceDataset);

        // A non-empty error message skips rendering. The datasets are then not cleared and no
        // message box is shown.
        if (string.Compare(objErrorObj.Message, "") != 0)
        {
        }
        else if (ObjSourceDataset.Tables[0].Rows.Count > 0)
        {
            int Counter;
            DataSet TempDataset;

            for (Counter = 0; Counter < objEmployeeList.Count; Counter++)
            {
                // The callee takes a DataSet by reference, so the typed AttendanceDetails goes
                // through TempDataset and is cast back after each call.
                TempDataset = AttendanceDataset;
                CalculateEmployeeShiftSchedulerDetails((Employee)objEmployeeList[Counter], Conversions.ToDate(FromDate), LoopCount, ObjSourceDataset, ref TempDataset);
                AttendanceDataset = (AttendanceDetails)TempDataset;
            }

            TempDataset = AttendanceDataset;
            // Adds the date rows of the range to the Dates table that the report uses for its
            // columns.
            getAttendanceDates(Conversions.ToDate(FromDate), Conversions.ToDate(ToDate), ref TempDataset);
            AttendanceDataset = (AttendanceDetails)TempDataset;
            GetReportDetails(ref AttendanceDataset, FromDate, ToDate, CurDateTime);

            Microsoft.Reporting.WebForms.ReportDataSource ReportDataSource1 = new Microsoft.Reporting.WebForms.ReportDataSource();
            // These data source names must match the dataset names the .rdlc report expects.
            ReportDataSource1.Name = "AttendanceDetails_EmployeeAttendance";
            ReportDataSource1.Value = AttendanceDataset.Tables["EmployeeAttendance"];

            Microsoft.Reporting.WebForms.ReportDataSource ReportDataSource2 = new Microsoft.Reporting.WebForms.ReportDataSource();
            ReportDataSource2.Name = "AttendanceDetails_ReportDetails";
            ReportDataSource2.Value = AttendanceDataset.Tables["ReportDetails"];

            Microsoft.Reporting.WebForms.ReportDataSource ReportDataSource3 = new Microsoft.Reporting.WebForms.ReportDataSource();
            ReportDataSource3.Name = "AttendanceDetails_Dates";
            ReportDataSource3.Value = AttendanceDataset.Tables["Dates"];

            // A fresh viewer replaces the ReportViewer1 field, so data sources from an earlier
            // report do not carry over.
            ReportViewer1 = new ReportViewer();
            ReportViewer1.LocalReport.DataSources.Clear();
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource1);
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource2);
            ReportViewer1.LocalReport.DataSources.Add(ReportDataSource3);

            List<Microsoft.Reporting.WebForms.ReportParameter> ReportParameterList = new List<ReportParameter>();
            ReportParameter ShowCompanyLogoParam = new ReportParameter("ShowLogo", ShowCompanyLogo);
            ReportParameterList.Add(ShowCompanyLogoParam);
  
            

            // The report file path is relative and points to the monthly scheduler layout.
            ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyEmployeeScheduler.rdlc";
            ReportViewer1.LocalReport.SetParameters(ReportParameterList);

            // Both datasets are cleared and disposed after binding. The report data sources still
            // hold references to the DataTable objects assigned to them.
            ObjSourceDataset.Tables.Clear();
            ObjSourceDataset.Dispose();
            ObjSourceDataset = null;
            
            AttendanceDataset.Tables.Clear();
            AttendanceDataset.Dispose();
            AttendanceDataset = null;

            // Renders the configured ReportViewer1 to PDF.
            GeneratePDFReport();
        }
        else
        {
            // With no schedule rows, both datasets are released and the user is shown a message
            // instead of a report.
            ObjSourceDataset.Tables.Clear();
            ObjSourceDataset.Dispose();
            ObjSourceDataset = null;
            
            AttendanceDataset.Tables.Clear();
            AttendanceDataset.Dispose();
            AttendanceDataset = null;

            DisplayMessageBox("No AttendanceLog exists .");
        }
    }
    #endregion

}
