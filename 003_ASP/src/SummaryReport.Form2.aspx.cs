/*
 * Builds payslip figures for one employee and month, with the month taken from the year and month
 * drop-downs as the first day of that month. Calculate_Form2_report_Details takes the employee's
 * first row from the source dataset and adds its fixed earning and deduction columns to the
 * payslip's extra earning and deduction lists. It derives the net salary and its wording, then
 * appends one row to the PayslipDetails table with multi-line label and amount columns.
 * GetLoanBalanceAndAdvanceBalance separately adds loans dated up to the month end to the payslip's
 * balances and subtracts auto-deducted repayments due up to the selected month. Both methods rely
 * on the drop-downs and a shared ErrorObj per call.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Utilities;

public partial class Reports_SummaryReport : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
    public void Calculate_Form2_report_Details(System.Data.DataSet SourceDataset, System.Data.DataSet AttDataSet, System.Data.DataView objLeaveTypeListView, ref PayrollDetails TargetDataset, eTimeTrackLiteLibrary.Data.Master.Employee ObjEmployee) {
        // The drop-down values are joined into a year-month-01 string, so they must form a date
        // that Conversions.ToDate can parse, or the conversion throws.
        string ddate = this.drp_SelectYrear.SelectedValue + "-" + this.drp_SelectMonth.SelectedValue + "-01";
        string Enddate = Conversions.ToString(DateAndTime.DateAdd(DateInterval.Day, -1.0, DateAndTime.DateAdd(DateInterval.Month, 1.0,Conversions.ToDate(ddate))));
        // The filter keeps only the given employee's rows. Only the first match, dataView[0], is
        // read below, so any further rows for the same employee are ignored.
        DataView dataView = new DataView(SourceDataset.Tables[0], "EmployeeId=" + ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows);
        var objDateF = new eTimeTrackLiteLibrary.Utilities.DateFormat();
        ErrorObj eLIErrObj = new ErrorObj();
        if ((dataView.Count > 0)) {
            eTimeTrackLiteLibrary.Data.Master.EmployeePayDetails objEmp = new eTimeTrackLiteLibrary.Data.Master.EmployeePayDetails();
            objEmp.EmployeeId = ObjEmployee.EmployeeId;
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeePayDetailsByEmployeeId(ref objEmp, ref eLIErrObj);
            // Gross starts from the five fixed columns, and deductions start from their five fixed
            // columns on the next line. TotalLOP is counted as a deduction, not as reduced
            // earnings.
            double totalEarning = Conversions.ToDouble(dataView[0]["Basic"]) + Conversions.ToDouble(dataView[0]["HRA"]) + Conversions.ToDouble(dataView[0]["DA"]) + Conversions.ToDouble(dataView[0]["Conveyance"]) + Conversions.ToDouble(dataView[0]["TotalOT"]);
            double totalDeductions = Conversions.ToDouble(dataView[0]["TDS"]) + Conversions.ToDouble(dataView[0]["PF"]) + Conversions.ToDouble(dataView[0]["PT"]) + Conversions.ToDouble(dataView[0]["ESIC"]) + Conversions.ToDouble(dataView[0]["TotalLOP"]);
            // PaySlipRecordId ties this row to its extra earning and deduction lists fetched just
            // below.
            int objPayslip = Conversions.ToInteger(dataView[0]["PaySlipRecordId"]);
            double lopdays = Conversions.ToDouble(dataView[0]["Absentdays"]) + Conversions.ToDouble(dataView[0]["LWOPDays"]);
            DataView objPaySlipEarningListView = new DataView();
            DataView objPaySlipDeductableListView = new DataView();
            eTimeTrackLiteLibrary.Manage.PayslipManagement.GetPaySlipDeductableListByPaySlipId(ref objPaySlipDeductableListView, objPayslip, ref eLIErrObj);
            eTimeTrackLiteLibrary.Manage.PayslipManagement.GetPaySlipEarningListByPaySlipId(ref objPaySlipEarningListView, objPayslip, ref eLIErrObj);
            int r = 0;
            // Each extra earning is added and the running total is rounded to two decimals at
            // every step. The deduction loop below does the same, so rounding is applied per item
            // rather than once at the end.
            while ((objPaySlipEarningListView.Count > r)) {
                totalEarning = Math.Round((totalEarning + Conversions.ToDouble(objPaySlipEarningListView[r]["Amount"])), 2);
                r = (r + 1);
            }
            r = 0;
            while ((objPaySlipDeductableListView.Count > r)) {
                totalDeductions = Math.Round((totalDeductions + Conversions.ToDouble(objPaySlipDeductableListView[r]["Amount"])), 2);
                r = (r + 1);
            }
            // For example, earnings 1000.50 and deductions 1200 give a net of -199.5.
            double netSalary = Math.Round((totalEarning - totalDeductions), 2);
            string NetSalaryInWords;

            if ((netSalary > 0)) {
                NetSalaryInWords = CommonFunctions.ConvertNumberInWords(netSalary);
            }
            else {

                // A negative net is worded from its absolute value with a "Negative " prefix. A
                // net of exactly zero also takes this branch.
                NetSalaryInWords = ("Negative " + CommonFunctions.ConvertNumberInWords(Math.Abs(netSalary)));
            }
            eTimeTrackLiteLibrary.Data.Master.PaySlip objPaySlip = new eTimeTrackLiteLibrary.Data.Master.PaySlip();
            objPaySlip.LOPDays = Conversions.ToString(lopdays);
            objPaySlip.TotalDeductions = Conversions.ToString(totalDeductions);
            objPaySlip.TotalEarnings = Conversions.ToString(totalEarning);
            objPaySlip.NetSalary = Conversions.ToString(netSalary);
            objPaySlip.NetsalaryinWords = NetSalaryInWords;
            // The payslip goes in by reference. DaysWorked, WeeklyOff, Holiday and OTDays, which
            // are read from it when building the row, are only assigned through this call.
            this.GetAttData(AttDataSet, objLeaveTypeListView, ref objPaySlip, ObjEmployee);
            objPaySlip.OTHours = Conversions.ToString(dataView[0]["OTHours"]);
            DataRow r1 = TargetDataset.Tables["PayslipDetails"].NewRow();
            // One cell carries code, name, PAN, PF and ESIC numbers on separate lines for the
            // report layout.
            r1["EmployeeName"] = (ObjEmployee.EmployeeCode + ("\r\n" + (ObjEmployee.EmployeeName + ("\r\n" + (objEmp.PANCardNumber + ("\r\n" + (objEmp.PFNumber + ("\r\n" + objEmp.ESICNumber))))))));
            r1["Company"] = ObjEmployee.CompanySName;
            r1["Department"] = ObjEmployee.DepartmentSName;
            r1["EmployementType"] = ObjEmployee.EmployementType;
            r1["Location"] = ObjEmployee.Location;
            r1["Designation"] = ObjEmployee.Designation;
            r1["CompanyAddress"] = ObjEmployee.CompanyAddress;
            r1["PayslipMonthYear"] = Conversions.ToDate(ddate).ToString("MMMM yyyy");
            r1["LOPDays"] = objPaySlip.LOPDays;
            r1["NetSalary"] = objPaySlip.NetSalary;
            // Despite its name, this column receives the gross and total deduction texts, not the
            // worded net salary.
            r1["NetSalaryInWords"] = ("Gross Salary - \r\n" + (objPaySlip.TotalEarnings + ("\r\n\r\nTotal Deduction - \r\n" + objPaySlip.TotalDeductions)));
            r1["DaysWorked"] = "Days Worked :" + objPaySlip.DaysWorked + "\r\nWeekly Off :" + objPaySlip.WeeklyOff + "\r\nPaid Holiday :" + objPaySlip.Holiday + "\r\nOT Days:" + objPaySlip.OTDays + "\r\nOt Hours:" + objPaySlip.OTHours;
            byte[] img = null;
            // A missing logo becomes an empty string, and any failure while assigning the logo
            // also falls back to an empty string, so the row is still added.
            try {
                if ((ObjEmployee.CompanyLogo == null)) {
                    r1["CompanyLogo"] = "";
                }
                else {
                    r1["CompanyLogo"] = ObjEmployee.CompanyLogo;
                }
            }
            catch (Exception ex) {
                r1["CompanyLogo"] = "";
            }
            // The row is added before the earning and deduction columns are filled. Later
            // assignments still reach it because r1 is the same row object now in the table.
            TargetDataset.Tables["PayslipDetails"].Rows.Add(r1);
            r = 0;
            // The fixed labels are listed in the same order as the amounts on the following lines.
            // Deductions use TDS, PT, PF, ESIC, LOP, which differs from the order they were summed
            // in.
            r1["EarningType"] = "Basic" + "\r\n" + "HRA" + "\r\n" + "DA" + "\r\n" + "Conveyance" + "\r\n" + "OT" + "\r\n";
            r1["DeductionType"] = "TDS" + "\r\n" + "PT" + "\r\n" + "PF" + "\r\n" + "ESIC" + "\r\n" + "LOP" + "\r\n";
            r1["EarningAmount"] = Conversions.ToString(Conversions.ToDouble(dataView[0]["Basic"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["HRA"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["DA"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["Conveyance"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["TotalOT"])) + "\r\n";
            r1["DeductionAmount"] = Conversions.ToString(Conversions.ToDouble(dataView[0]["TDS"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["PT"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["PF"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["ESIC"])) + "\r\n" + Conversions.ToString(Conversions.ToDouble(dataView[0]["TotalLOP"])) + "\r\n";
            // Extra earnings and deductions are appended pairwise while both lists still have an
            // item at index r. The single & evaluates both counts every time.
            while (((objPaySlipDeductableListView.Count > r) & (objPaySlipEarningListView.Count > r))) {
                r1["EarningType"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["EarningType"], objPaySlipEarningListView[r]["EarningType"]), "\r\n");
                r1["EarningAmount"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["EarningAmount"], Conversions.ToDouble(objPaySlipEarningListView[r]["Amount"])), "\r\n");
                r1["DeductionType"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["DeductionType"], objPaySlipDeductableListView[r]["DeductionType"]), "\r\n");
                r1["DeductionAmount"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["DeductionAmount"], Conversions.ToDouble(objPaySlipDeductableListView[r]["Amount"])), "\r\n");
                r = (r + 1);
            }
            // Whichever list is longer then gets its remaining items from r onward. For example, 3
            // earnings and 1 deduction pair once, leaving r at 1, then the else branch appends
            // earnings 2 and 3. With equal counts, neither loop here runs.
            if ((objPaySlipDeductableListView.Count > objPaySlipEarningListView.Count)) {
                while ((objPaySlipDeductableListView.Count > r)) {
                    r1["DeductionType"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["DeductionType"], objPaySlipDeductableListView[r]["DeductionType"]), "\r\n");
                    r1["DeductionAmount"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["DeductionAmount"], Conversions.ToDouble(objPaySlipDeductableListView[r]["Amount"])), "\r\n");
                    r = (r + 1);
                }
            }
            else {
                while ((objPaySlipEarningListView.Count > r)) {
                    r1["EarningType"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["EarningType"], objPaySlipEarningListView[r]["EarningType"]), "\r\n");
                    r1["EarningAmount"] = Operators.ConcatenateObject(Operators.ConcatenateObject(r1["EarningAmount"], Conversions.ToDouble(objPaySlipEarningListView[r]["Amount"])), "\r\n");
                    r = (r + 1);
                }
            }
        }
        dataView.Dispose();

        dataView = null;
    }

    private void GetLoanBalanceAndAdvanceBalance(ref eTimeTrackLiteLibrary.Data.Master.PaySlip objPaySlip, eTimeTrackLiteLibrary.Data.Master.Employee objEmployee) {
        string ddate = this.drp_SelectYrear.SelectedValue + "-" + this.drp_SelectMonth.SelectedValue + "-01";

        // First of the next month minus one day gives the last day of the selected month, so in a
        // leap year month 02 ends on the 29th.
        string Enddate = DateAndTime.DateAdd(DateInterval.Day, -1.0, DateAndTime.DateAdd(DateInterval.Month, 1.0,Conversions.ToDate(ddate))).ToString("yyyy-MM-dd");
        // The filter uses DataView expression syntax, with # delimiting the date literal, and
        // keeps this employee's loans dated on or before the month end.
        string filterExpr = "LoanDate <= #" + Conversions.ToDate(Enddate).ToString("yyyy-MM-dd") + "# and EmployeeId= " + Conversions.ToString(objEmployee.EmployeeId);
        DataView objLoanListView = new DataView();
        ErrorObj eLIErrObj = new ErrorObj();
        // The company scope comes from the User object stored in Session["LoginUser"]. A missing
        // or differently typed entry fails at this cast or on its CompanyIdList.
        eTimeTrackLiteLibrary.Manage.LoanManagement.GetLoanListwithFilterExpression(ref objLoanListView, filterExpr, ((eTimeTrackLiteLibrary.Data.Admin.User)(Session["LoginUser"])).CompanyIdList, ref eLIErrObj);
        if ((objLoanListView.Count > 0)) {
            for (int l = 0; (objLoanListView.Count > l); l++) {
                int loanId = Conversions.ToInteger(objLoanListView[l]["LoanId"]);
                // The loan's full amount is added onto whatever balance the payslip already holds.
                // IsSalaryAdvance decides whether it counts toward the advance or the loan
                // balance.
                if (Conversions.ToBoolean(objLoanListView[l]["IsSalaryAdvance"])) {
                    objPaySlip.AdvanceBalance = (objPaySlip.AdvanceBalance + Conversions.ToDouble(objLoanListView[l]["TotalAmount"]));
                }
                else {
                    objPaySlip.LoanBalance = (objPaySlip.LoanBalance + Conversions.ToDouble(objLoanListView[l]["TotalAmount"]));
                }
                DataView objLoanRepaymentView = new DataView();
                eTimeTrackLiteLibrary.Manage.LoanRepaymentManagement.GetLoanRepaymentsByLoanId(loanId, ref objLoanRepaymentView, ref eLIErrObj);
                // Every repayment of this loan is checked, but only auto-deducted ones reduce a
                // balance.
                for (int k = 0; (objLoanRepaymentView.Count > k); k++) {
                    if (Conversions.ToBoolean(objLoanRepaymentView[k]["IsAutoDeduct"])) {
                        // A repayment counts if its year is before the selected year, or it is in
                        // the same year with a month at or before the selected month. With month 3
                        // selected in the same year, a repayment in month 3 counts and one in
                        // month 4 does not.
                        if (Conversions.ToBoolean(Operators.OrObject(Operators.CompareObjectLess(objLoanRepaymentView[k]["RepaymentYear"], Conversions.ToDate(ddate).Year, false), Operators.AndObject(Operators.CompareObjectEqual(objLoanRepaymentView[k]["RepaymentYear"], Conversions.ToDate(ddate).Year, false), Operators.CompareObjectLessEqual(objLoanRepaymentView[k]["RepaymentMonth"], Conversions.ToDate(ddate).Month, false))))) {
                            // The repayment is subtracted from the same balance the loan was added
                            // to, chosen again by the loan's IsSalaryAdvance flag.
                            if (Conversions.ToBoolean(objLoanListView[l]["IsSalaryAdvance"])) {
                                objPaySlip.AdvanceBalance = (objPaySlip.AdvanceBalance - Conversions.ToDouble(objLoanRepaymentView[k]["TotalAmount"]));
                            }
                            else {
                                objPaySlip.LoanBalance = (objPaySlip.LoanBalance - Conversions.ToDouble(objLoanRepaymentView[k]["TotalAmount"]));
                            }
                        }
                    }
                }
            }
        }
    }
}
