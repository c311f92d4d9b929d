/*
 * Fills the PayrollDetails dataset that feeds the payslip report. One method looks up one
 * employee's payroll row and adds a PayslipDetails row that joins the employee's master details
 * with the payroll figures. The other method makes sure the ReportDetails table has its columns,
 * then adds a header row. That header row takes the month from the year and month dropdowns, the
 * page's ReportName and ReportType, and the logged-in user held in Session. Both methods take the
 * dataset by ref and only append rows to it.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;
using eTimeTrackLiteLibrary;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Data.Odbc;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Utilities;


public partial class Reports_SummaryReport : System.Web.UI.Page
{

    /// <summary>
    /// Adds at most one PayslipDetails row per call, and it is built from the first payroll row
    /// that matches the employee.
    /// </summary>
    public void Calculate_Payroll_Details__report(DataSet SourceDataset, ref PayrollDetails TargetDataset, eTimeTrackLiteLibrary.Data.Master.Employee ObjEmployee)
    {
        // The row filter is built by joining text, so an EmployeeId of 15 gives "EmployeeId=15".
        DataView SourceTable = new DataView(SourceDataset.Tables[0], "EmployeeId=" + ObjEmployee.EmployeeId, "", DataViewRowState.CurrentRows);
        var Datef = new eTimeTrackLiteLibrary.Utilities.DateFormat();
        ErrorObj objError = new ErrorObj();

        // If the employee has no payroll row, no payslip row is added.
        if (SourceTable.Count > 0)
        {
            DataRow TargetNewROw = TargetDataset.Tables["PayslipDetails"].NewRow();

            TargetNewROw["EmployeeName"] = ObjEmployee.EmployeeName;
            TargetNewROw["EmployeeCode"] = ObjEmployee.EmployeeCode;
            TargetNewROw["Company"] = ObjEmployee.CompanySName;
            TargetNewROw["Department"] = ObjEmployee.DepartmentSName;
            TargetNewROw["EmployementType"] = ObjEmployee.EmployementType;
            TargetNewROw["Location"] = ObjEmployee.Location;
            TargetNewROw["Designation"] = ObjEmployee.Designation;
            TargetNewROw["CompanyAddress"] = ObjEmployee.CompanyAddress;

            // If a value cannot be converted to double, an exception is raised before the row is
            // added, so no partial row reaches the table.
            TargetNewROw["Basic"] = Conversions.ToDouble(SourceTable[0]["Basic"]);
            TargetNewROw["HRA"] = Conversions.ToDouble(SourceTable[0]["HRA"]);
            TargetNewROw["DA"] = Conversions.ToDouble(SourceTable[0]["DA"]);
            TargetNewROw["Conveyance"] = Conversions.ToDouble(SourceTable[0]["Conveyance"]);
            TargetNewROw["TDS"] = Conversions.ToDouble(SourceTable[0]["TDS"]);
            TargetNewROw["PT"] = Conversions.ToDouble(SourceTable[0]["PT"]);
            TargetNewROw["PF"] = Conversions.ToDouble(SourceTable[0]["PF"]);
            TargetNewROw["ESIC"] = Conversions.ToDouble(SourceTable[0]["ESIC"]);
            TargetNewROw["PFEmployerContribution"] = Conversions.ToDouble(SourceTable[0]["PFEmployerContribution"]);
            TargetNewROw["ESICEmployerContribution"] = Conversions.ToDouble(SourceTable[0]["ESICEmployerContribution"]);
            // Unlike the other payroll fields, OTHours is copied as it is, without conversion.
            TargetNewROw["OTHours"] = SourceTable[0]["OTHours"];
            TargetNewROw["OTPerHour"] = Conversions.ToDouble(SourceTable[0]["OTPerHour"]);
            TargetNewROw["TotalOT"] = Conversions.ToDouble(SourceTable[0]["TotalOT"]);
            TargetNewROw["LOPPerDay"] = Conversions.ToDouble(SourceTable[0]["LOPPerDay"]);
            TargetNewROw["AbsentDays"] = Conversions.ToDouble(SourceTable[0]["AbsentDays"]);
            TargetNewROw["LWOPDays"] = Conversions.ToDouble(SourceTable[0]["LWOPDays"]);
            TargetNewROw["TotalLOP"] = Conversions.ToDouble(SourceTable[0]["TotalLOP"]);
            try
            {
                // A missing logo, or any error while reading it, stores an empty string.
                if (ObjEmployee.CompanyLogo == null)
                {
                    TargetNewROw["CompanyLogo"] = "";
                }
                else
                {
                    TargetNewROw["CompanyLogo"] = ObjEmployee.CompanyLogo;
                }

            }
            catch (Exception ex)
            {
                TargetNewROw["CompanyLogo"] = "";
            }

            // The row joins the table only after every field is set.
            TargetDataset.Tables["PayslipDetails"].Rows.Add(TargetNewROw);
        }

        SourceTable.Dispose();
        SourceTable = null;

    }

    /// <summary>
    /// Appends one header row to ReportDetails and creates that table's columns first if it has
    /// none.
    /// </summary>
    private void GetReportDetails(ref PayrollDetails TargetDataset)
    {

        // The DataTable built here is not added to the dataset. Its columns are copied by name
        // onto the existing ReportDetails table.
        if ((TargetDataset.Tables["ReportDetails"].Columns.Count == 0))
        {
            DataTable Dt = new DataTable();
            Dt.Columns.Add("ReportName");
            Dt.Columns.Add("FromDate");
            Dt.Columns.Add("ToDate");
            Dt.Columns.Add("PrintDate");
            Dt.Columns.Add("UserName");
            Dt.Columns.Add("UserRole");
            Dt.TableName = "AttendanceDetails_ReportDetails";
            foreach (DataColumn Col in Dt.Columns)
            {
                TargetDataset.Tables["ReportDetails"].Columns.Add(Col.ColumnName);
            }
        }

        DataRow TargetNewROw = TargetDataset.Tables["ReportDetails"].NewRow();
        // Year Y and month M give "Y-M-01", the first day of the selected month, which is parsed
        // and shown as "MMM dd yyyy".
        string month = drp_SelectYrear.SelectedValue + "-" + drp_SelectMonth.SelectedValue + "-01";
        TargetNewROw["FromDate"] = Conversions.ToDate(month).ToString("MMM dd yyyy");
        // This is a case-sensitive comparison, so an empty ReportType gives the bare name and any
        // other value gives "ReportName (ReportType)".
        if (Operators.CompareString(ReportType, "", false) == 0)
        {
            TargetNewROw["ReportName"] = ReportName;
        }
        else
        {
            TargetNewROw["ReportName"] = ReportName + " (" + ReportType + ")";
        }


        // The print time is the server's local time at the moment the row is built.
        TargetNewROw["PrintDate"] = DateAndTime.Now.ToString("MMM dd yyyy HH:mm");
        // If Session holds no LoginUser, the cast gives null and reading Login throws.
        TargetNewROw["UserName"] = ((eTimeTrackLiteLibrary.Data.Admin.User)(Session["LoginUser"])).Login;
        TargetNewROw["UserRole"] = ((eTimeTrackLiteLibrary.Data.Admin.User)(Session["LoginUser"])).RoleName;
        TargetDataset.Tables["ReportDetails"].Rows.Add(TargetNewROw);
    }
}
