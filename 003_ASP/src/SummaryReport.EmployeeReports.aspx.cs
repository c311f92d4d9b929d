using System;
using System.Collections;
using System.Data;
using Microsoft.Reporting.WebForms;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;

/// <summary>
/// The summary report's builders that no piece holds: the yearly and leave summaries' rows, the
/// payroll reports, the employee details report and the shift scheduler's rows.
/// </summary>
public partial class Reports_SummaryReport
{
    /// <summary>The years completed from the date of birth to today: a birthday later this year is not yet counted.</summary>
    private static int CompletedYears(DateTime DOB)
    {
        int age = DateTime.Today.Year - DOB.Year;
        return DOB.Date.AddYears(age) > DateTime.Today ? age - 1 : age;
    }

    /// <summary>A new EmployeeAttendance row with the employee's details.</summary>
    private static DataRow NewEmployeeRow(DataSet dsTarget, Employee employee)
    {
        DataRow row = dsTarget.Tables["EmployeeAttendance"].NewRow();
        row["EmployeeId"] = employee.EmployeeId;
        row["EmployeeCode"] = employee.EmployeeCode;
        row["EmployeeName"] = employee.EmployeeName;
        row["Department"] = employee.DepartmentSName;
        row["Company"] = employee.CompanySName;
        row["CompanyLogo"] = employee.CompanyLogo;
        row["Grade"] = employee.Grade;
        row["Team"] = employee.Team;
        row["Category"] = employee.CategorySName;
        row["Location"] = employee.Location;
        row["EmployementType"] = employee.EmployementType;
        row["Designation"] = employee.Designation;
        return row;
    }

    /// <summary>
    /// One row for an employee with calculated days: for each attendance month (from the range's
    /// first day), column N holds the month ("Apr 2024") and Nd1..Nd5 its present, absent, leave,
    /// weekly-off and holiday days; PresentDays, AbsentDays, LeaveDays, WeeklyOff and Holidays sum them.
    /// </summary>
    private void CalculateYearlySummary(Employee objEmployee, DateTime FromDate, DateTime ToDate, DataSet dsSource, ref DataSet dsTarget)
    {
        DataTable days = dsSource.Tables[0];
        string employee = "EmployeeId=" + objEmployee.EmployeeId;
        int count = days.Select(employee).Length;
        if (count == 0) return;
        DataRow row = NewEmployeeRow(dsTarget, objEmployee);
        string[] figures = { "Present", "Absent", "LeaveDuration", "WeeklyOff", "Holiday" }, totals = { "PresentDays", "AbsentDays", "LeaveDays", "WeeklyOff", "Holidays" };
        double[] sums = new double[figures.Length];
        for (int month = 0; FromDate.AddMonths(month) <= ToDate; month++)
        {
            DateTime first = FromDate.AddMonths(month), last = FromDate.AddMonths(month + 1).AddDays(-1);
            if (last > ToDate) last = ToDate;
            string period = employee + " and AttendanceDate >= #" + first.ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + last.ToString("yyyy-MM-dd") + "#";
            row[(month + 1).ToString()] = first.ToString("MMM yyyy");
            for (int k = 0; k < figures.Length; k++)
            {
                object sum = days.Compute("Sum(" + figures[k] + ")", period);
                double value = sum == DBNull.Value ? 0 : Convert.ToDouble(sum);
                row[(month + 1) + "d" + (k + 1)] = value;
                sums[k] += value;
            }
        }
        for (int k = 0; k < totals.Length; k++) row[totals[k]] = sums[k];
        row["TotalDays"] = count;
        dsTarget.Tables["EmployeeAttendance"].Rows.Add(row);
    }

    /// <summary>
    /// A LeaveSummary row for each leave type: Allowed is the employee's allowance for the range's
    /// first year (LeaveEntryManagement.Allowance); Taken the approved leave days inside the range,
    /// each the part of a day that LeaveEntryManagement.LeavePart says; Balance what is left.
    /// </summary>
    private void CalculateLeaveSummary(Employee objEmployee, DataView objLeaveTypes, DataSet dsSource, ref AttendanceDetails Report, string FromDate, string ToDate)
    {
        DataTable summary = Report.Tables["LeaveSummary"] ?? Report.Tables.Add("LeaveSummary");
        if (summary.Columns.Count == 0)
            foreach (string column in "EmployeeId,EmployeeCode,EmployeeName,Department,Company,CompanyLogo,Designation,LeaveType,LeaveTypeName,Allowed,Taken,Balance".Split(','))
                summary.Columns.Add(column);
        DateTime first = Conversions.ToDate(FromDate), last = Conversions.ToDate(ToDate);
        DataView allowances = new DataView();
        ErrorObj error = new ErrorObj();
        EmployeeLeaveManagement.GetEmployeeLeaveSummary(objEmployee.EmployeeId, first.Year.ToString(), ref allowances, ref error, "");
        foreach (DataRowView type in objLeaveTypes)
        {
            object allowance = DBNull.Value;
            foreach (DataRowView own in allowances)
                if (Convert.ToString(own["LeaveTypeId"]) == Convert.ToString(type["LeaveTypeId"])) allowance = own["AllowedLeaves"];
            double allowed = LeaveEntryManagement.Allowance(allowance, type["YearlyLimit"], Convert.ToString(type["Gender"]), objEmployee.Gender), taken = 0;
            foreach (DataRow entry in dsSource.Tables[0].Select("EmployeeId=" + objEmployee.EmployeeId + " and LeaveTypeId=" + type["LeaveTypeId"] + " and IsApproved<>0"))
            {
                DateTime from = Convert.ToDateTime(entry["FromDate"]) < first ? first : Convert.ToDateTime(entry["FromDate"]);
                DateTime to = Convert.ToDateTime(entry["ToDate"]) > last ? last : Convert.ToDateTime(entry["ToDate"]);
                if (to >= from) taken += ((to - from).Days + 1) * LeaveEntryManagement.LeavePart(Convert.ToString(entry["LeaveStatus"]));
            }
            summary.Rows.Add(objEmployee.EmployeeId, objEmployee.EmployeeCode, objEmployee.EmployeeName, objEmployee.DepartmentSName, objEmployee.CompanySName, objEmployee.CompanyLogo,
                objEmployee.Designation, type["LeaveTypeSName"], type["LeaveTypeFName"], allowed, taken, allowed - taken);
        }
    }

    /// <summary>
    /// The payroll reports of the chosen month from its payslips: the pay slip titles and Form 2A
    /// with earnings, deductions and the month's attendance; the bank transfer statement; the
    /// monthly PT, ESIC, TDS, PF, OT and LOP reports with each pay component.
    /// </summary>
    private void Generate_Payslip_Report(string FilterExpression, ArrayList objEmployeeList)
    {
        DateTime month = Conversions.ToDate(drp_SelectYrear.SelectedValue + "-" + drp_SelectMonth.SelectedValue + "-01");
        ErrorObj error = new ErrorObj();
        PayslipManagement.GetPaySlipsWithFilterExpression(ref ObjSourceDataset, FilterExpression, month.Year, month.Month, ref error);
        if (error.Message != "")
        {
            DisplayMessageBox(error.Message);
            return;
        }
        bool payslip = ReportName == "Generate Pay Slip" || ReportName == "Generate Payslip With Attendance Details" || ReportName == "Form 2A";
        DataSet attendance = null;
        DataView leaveTypes = new DataView();
        if (payslip)
        {
            LoadReportData(FilterExpression, month.ToString("yyyy-MM-dd"), month.AddMonths(1).AddDays(-1).ToString("yyyy-MM-dd"), ref attendance);
            LeaveTypeManagement.GetLeaveTypeDetails(ref leaveTypes, ref error);
        }
        PayrollDetails Report = new PayrollDetails();
        foreach (Employee employee in objEmployeeList)
        {
            if (payslip)
                Calculate_Form2_report_Details(ObjSourceDataset, attendance, leaveTypes, ref Report, employee);
            else if (ReportName == "Bank Transfer Statement")
                Calculate_Bank_Transfer_Statement_report(ObjSourceDataset, ref Report, employee);
            else
                Calculate_Payroll_Details__report(ObjSourceDataset, ref Report, employee);
        }
        if (Report.Tables["PayslipDetails"].Rows.Count == 0)
        {
            DisplayMessageBox("No Payslip exists .");
            return;
        }
        GetReportDetails(ref Report);
        ReportViewer1 = new ReportViewer();
        ReportViewer1.LocalReport.EnableExternalImages = true;
        ReportViewer1.LocalReport.DataSources.Add(new ReportDataSource("PayrollDetails_PayslipDetails", Report.Tables["PayslipDetails"]));
        ReportViewer1.LocalReport.DataSources.Add(new ReportDataSource("PayrollDetails_ReportDetails", Report.Tables["ReportDetails"]));
        ReportViewer1.LocalReport.ReportPath = "Reports/" + ReportName.Replace(" ", "") + ".rdlc";
        ReportViewer1.LocalReport.SetParameters(new[] { new ReportParameter("ShowLogo", chk_ShowCompanyLogo.Checked ? "Y" : "N") });
        GeneratePDFReport();
    }

    /// <summary>The chosen employees' details, with sex and age, under the title and the status chosen.</summary>
    private void Generate_Employee_Detail_Report(string FilterExpression, string FromDate, string ToDate, ArrayList objEmployeeList)
    {
        AttendanceDetails Report = new AttendanceDetails();
        foreach (Employee employee in objEmployeeList)
        {
            DataRow row = NewEmployeeRow(Report, employee);
            row["Sex"] = employee.Gender;
            if (employee.DOB.ToString("yyyy-MM-dd") != "1900-01-01")
                row["Age"] = CompletedYears(employee.DOB);
            Report.Tables["EmployeeAttendance"].Rows.Add(row);
        }
        GetReportDetails(ref Report, FromDate, ToDate, ReportProtoType.Title);
        ReportViewer1 = new ReportViewer();
        ReportViewer1.LocalReport.EnableExternalImages = true;
        ReportViewer1.LocalReport.DataSources.Add(new ReportDataSource("AttendanceDetails_EmployeeAttendance", Report.Tables["EmployeeAttendance"]));
        ReportViewer1.LocalReport.DataSources.Add(new ReportDataSource("AttendanceDetails_ReportDetails", Report.Tables["ReportDetails"]));
        ReportViewer1.LocalReport.ReportPath = "Reports/EmployeeDetails.rdlc";
        ReportViewer1.LocalReport.SetParameters(new[] { new ReportParameter("ShowLogo", chk_ShowCompanyLogo.Checked ? "Y" : "N") });
        GeneratePDFReport();
    }

    /// <summary>An employee's roster row: for day N of Days + 1 days from FromDate, N is the shift ("WO" on a weekly off), Nd1 and Nd2 its begin and end.</summary>
    private void CalculateEmployeeShiftSchedulerDetails(Employee objEmployee, DateTime FromDate, int Days, DataSet dsSource, ref DataSet dsTarget)
    {
        if (dsSource.Tables[0].Select("EmployeeId=" + objEmployee.EmployeeId).Length == 0) return;
        DataRow row = NewEmployeeRow(dsTarget, objEmployee);
        for (int i = 0; i <= Days; i++)
            foreach (DataRow day in dsSource.Tables[0].Select("EmployeeId=" + objEmployee.EmployeeId + " and ShiftDate=#" + FromDate.AddDays(i).ToString("yyyy-MM-dd") + "#"))
            {
                row[(i + 1).ToString()] = day["ShiftSName"];
                row[(i + 1) + "d1"] = day["BeginTime"];
                row[(i + 1) + "d2"] = day["EndTime"];
            }
        dsTarget.Tables["EmployeeAttendance"].Rows.Add(row);
    }
}
