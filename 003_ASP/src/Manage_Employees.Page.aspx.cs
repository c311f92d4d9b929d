// Manage_Employees' page load, grid, messages and audit rows: Page_Load, PopulateDatagrid,
// ShowMessage, GenerateAuditLog, and the saving of an employee's basic and other
// details that InsertRecord hands on to (the grid's record holds the form's fields).
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Web;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using Obout.Grid;

public partial class Manage_Employees
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // The session token must exist and match the AuthToken cookie exactly; any mismatch or
        // missing value sends the user to the logout page.
        if (Session["AuthToken"] == null || Request.Cookies["AuthToken"] == null || !Session["AuthToken"].ToString().Equals(Request.Cookies["AuthToken"].Value))
            Response.Redirect("~/LogOut.aspx");
        User user = Session["LoginUser"] as User;
        // A missing logged-in user reloads the whole parent frame at the login page and ends the
        // response here, before the permission check would read the user.
        if (user == null)
        {
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>");
            Response.End();
        }
        if (!user.PermissionNameList.Contains("EmployeeManagement")) Response.Redirect("~/UserPermissions.aspx");
        // Lists, default dates and the grid are bound only on the first request; postbacks keep
        // their state from the page.
        if (IsPostBack) return;
        ErrorObj objError = new ErrorObj();
        // Departments and categories begin with a blank entry of Id 0, so those dropdowns can be
        // left unset; companies get no blank entry.
        ArrayList companies = new ArrayList(), departments = new ArrayList { new RecordList { Id = 0, Name = "" } }, categories = new ArrayList { new RecordList { Id = 0, Name = "" } };
        CompanyManagement.GetCompanyNamesList(ref companies, user.AccessInvisible, user.CompanyIdList, ref objError);
        DepartmentManagement.GetDepartmentNamesList(ref departments, ref objError);
        CategoryManagement.GetCategoryNamesList(ref categories, ref objError);
        foreach (var list in new[] { Tuple.Create(drp_Company, companies), Tuple.Create(drp_Department, departments), Tuple.Create(drp_Category, categories) })
        {
            list.Item1.DataSource = list.Item2;
            list.Item1.DataValueField = "Id";
            list.Item1.DataTextField = "Name";
            list.Item1.DataBind();
        }
        // The available-fields list skips that blank first entry. For example, 6 items (blank plus
        // 5 departments) give GetRange(1, 5), the 5 real departments.
        lst_AvailableField.DataSource = departments.GetRange(1, departments.Count - 1);
        lst_AvailableField.DataValueField = "Id";
        lst_AvailableField.DataTextField = "Name";
        lst_AvailableField.DataBind();
        LoadValueInDOJandDORAndDOC();
        foreach (var date in new[] { new[] { drp_DOJYear, drp_DOJmonth, drp_DOJday }, new[] { drp_DOCYear, drp_DOCmonth, drp_DOCday }, new[] { drp_DORYear, drp_DORmonth, drp_DORday } })
        {
            // The "MM" and "dd" formats give two-digit text such as "03", so today is selected
            // only if the select items use that same form.
            date[0].Value = DateTime.Today.ToString("yyyy");
            date[1].Value = DateTime.Today.ToString("MM");
            date[2].Value = DateTime.Today.ToString("dd");
        }
        PopulateDatagrid();
    }

    /// <summary>Lists the employees of the user's companies.</summary>
    public void PopulateDatagrid()
    {
        User user = (User)Session["LoginUser"];
        DataView view = new DataView();
        ErrorObj objError = new ErrorObj();
        // Only rows with a positive EmployeeId are listed, within the user's companies and
        // visibility setting.
        EmployeeManagement.GetEmployeesWithFilterExperession(ref view, user.CompanyIdList, user.AccessInvisible, " EmployeeId>0 ", ref objError);
        // On an error the message is shown and the grid is left unbound.
        if (objError.Message != "") { ShowMessage(objError.Message); return; }
        grid_Employees.DataSource = view;
        grid_Employees.DataBind();
    }

    public void ShowMessage(string message)
    {
        // The message is JavaScript-encoded so quotes and line breaks cannot end the single-quoted
        // alert string. The fixed key "regJSval" means only the first message registered in a
        // request is shown.
        Page.ClientScript.RegisterStartupScript(GetType(), "regJSval", "alert('" + HttpUtility.JavaScriptStringEncode(message) + "');", true);
    }

    public void GenerateAuditLog(ref AuditLogs objAuditLogs)
    {
        objAuditLogs.IPAddress = CommonFunctions.GetIpAddress();
        // The timestamp is local time in a sortable 24-hour form.
        objAuditLogs.LogDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
        objAuditLogs.URLDetail = Request.Url.ToString();
    }

    /// <summary>The record's text field, trimmed ("" when the form has none).</summary>
    private static string Field(GridRecordEventArgs e, string name) => Convert.ToString(e.Record[name]).Trim();

    /// <summary>The date of the three selects; false when they make none.</summary>
    private static bool SelectedDate(System.Web.UI.HtmlControls.HtmlSelect year, System.Web.UI.HtmlControls.HtmlSelect month, System.Web.UI.HtmlControls.HtmlSelect day, out DateTime date) =>
        DateTime.TryParseExact(year.Value + "-" + month.Value + "-" + day.Value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out date);

    /// <summary>Writes the audit row of the operation and shows its result in the grid.</summary>
    private void Finish(GridRecordEventArgs e, string operation, ErrorObj objError, string success)
    {
        // The audit description records only Success or Failure, decided by whether the error
        // message is empty; the error text itself is not logged.
        AuditLogs auditLog = new AuditLogs { AuditLogType = "AdminAuditLogs", UserName = ((User)Session["LoginUser"]).Login, OperationType = operation,
            Description = objError.Message == "" ? "Success." : "Failure." };
        GenerateAuditLog(ref auditLog);
        AuditLogManagement.AddAuditLogDetails(auditLog);
        // The grid record's Error field carries the result back: the success text when the message
        // is empty, otherwise the error message.
        e.Record["Error"] = objError.Message == "" ? success : objError.Message;
    }

    /// <summary>
    /// Adds the employee of the form (Hdn_EmployeeId 0 or empty) or changes the one chosen: code,
    /// name, code in the device, company, department, category, the record's other basic fields,
    /// the joining and confirmation dates, the leaving date when the status is Resigned, and the
    /// device expiry dates.
    /// </summary>
    public void AddOrUpdateEmployeeDetails(GridRecordEventArgs e)
    {
        // TryParse leaves employeeId at 0 when the hidden field is empty or not a number, so such
        // a form is saved as a new employee rather than an update.
        int.TryParse(Hdn_EmployeeId.Value, out int employeeId);
        DateTime doj, doc, dor, start, end;
        if (Field(e, "EmployeeCode") == "" || Field(e, "EmployeeName") == "") { e.Record["Error"] = "Please enter Employee Code and Employee Name."; return; }
        // All five date triplets must form real dates, even when the status is not Resigned or the
        // expiry rule is off. For example, a February 30 on any of them rejects the whole save.
        if (!SelectedDate(drp_DOJYear, drp_DOJmonth, drp_DOJday, out doj) || !SelectedDate(drp_DOCYear, drp_DOCmonth, drp_DOCday, out doc) ||
            !SelectedDate(drp_DORYear, drp_DORmonth, drp_DORday, out dor) || !SelectedDate(drp_StartYear, drp_Startmonth, drp_Startday, out start) ||
            !SelectedDate(drp_EndYear, drp_EndMonth, drp_Endday, out end)) { e.Record["Error"] = "Please enter valid Date."; return; }
        // The dropdown values are read with int.Parse, so each list must hold a numeric selection.
        // A status other than Resigned stores 1 January 3000 as the leaving date in place of the
        // selected one. DeviceExpiryRule becomes 1 only for the exact text "1".
        Employee employee = new Employee
        {
            EmployeeId = employeeId, EmployeeCode = Field(e, "EmployeeCode"), EmployeeName = Field(e, "EmployeeName"), DeviceCode = Field(e, "EmployeeCodeInDevice"),
            CompanyId = int.Parse(drp_Company.SelectedValue), DepartmentId = int.Parse(drp_Department.SelectedValue), CategoryId = int.Parse(drp_Category.SelectedValue),
            Designation = Field(e, "Designation"), Location = Field(e, "Location"), Grade = Field(e, "Grade"), Team = Field(e, "Team"), EmployementType = Field(e, "EmployementType"),
            Gender = Field(e, "Gender"), Status = Field(e, "Status"), DOJ = doj, DOC = doc, DOR = Field(e, "Status") == "Resigned" ? dor : new DateTime(3000, 1, 1),
            EmployeeRFIDNumber = Field(e, "EmployeeRFIDNumber"), EmployeeDevicePassword = Field(e, "EmployeeDevicePassword"), EmployeeDeviceGroup = Field(e, "EmployeeDeviceGroup"),
            Privilege = Field(e, "Privilege"), DeviceExpiryRule = Field(e, "DeviceExpiryRule") == "1" ? 1 : 0, DeviceExpirySartDate = start.ToString("yyyy-MM-dd"),
            DeviceExpiryEndDate = end.ToString("yyyy-MM-dd"), ShiftRoaster = Field(e, "ShiftRoaster")
        };
        ErrorObj objError = new ErrorObj();
        // The employee is passed by ref, so the save may replace or change it before its code is
        // read for the audit text.
        EmployeeManagement.SaveEmployeeDetails(ref employee, ref objError);
        // The audit operation names the code from the employee after the save call, such as "Add
        // Employee E01", and whether it is an add or an update follows the parsed id.
        Finish(e, (employeeId == 0 ? "Add Employee " : "Update Employee ") + employee.EmployeeCode, objError,
            employeeId == 0 ? "Employee Added Successfully. " : "Employee Updated Successfully. ");
    }

    /// <summary>Stores the chosen employee's other details from the form, the birth date from its selects.</summary>
    public void UpdateEmployeeOtherDetails(GridRecordEventArgs e)
    {
        int.TryParse(Hdn_EmployeeId.Value, out int employeeId);
        // Other details can only be stored for an existing employee, so an empty or zero id stops
        // before any date check.
        if (employeeId == 0) { e.Record["Error"] = "Please select an Employee."; return; }
        // Only the birth-date selects are validated here; the other date selects play no part in
        // this save.
        if (!SelectedDate(drp_DOBYear, drp_DOBMonth, drp_DOBDay, out DateTime dob)) { e.Record["Error"] = "Please enter valid Date of Birth."; return; }
        Employee employee = new Employee
        {
            EmployeeId = employeeId, FatherName = Field(e, "FatherName"), MotherName = Field(e, "MotherName"), ContactNo = Field(e, "ContactNo"), Email = Field(e, "eMail"),
            DOB = dob, PlaceOfBirth = Field(e, "PlaceOfBirth"), Nomenee1 = Field(e, "Nomenee1"), Nomenee2 = Field(e, "Nomenee2"), ResidentialAddress = Field(e, "ResidentialAddress"),
            PermanentAddress = Field(e, "PermanentAddress"), BloodGroup = Field(e, "BloodGroup"), Remarks = Field(e, "Remarks")
        };
        ErrorObj objError = new ErrorObj();
        // This call takes only the id and the other-details fields, so the basic fields left unset
        // on this Employee are not part of what it is given.
        EmployeeManagement.UpdateEmployeeOtherDetailsById(employee, ref objError);
        // The audit text uses the code from Hdn_EmployeeCode, not from the form record.
        Finish(e, "Update Employee Other Details " + Hdn_EmployeeCode.Value, objError, "Employee Details Updated Successfully. ");
    }
}
