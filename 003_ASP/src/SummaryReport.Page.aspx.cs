/*
 * Backs a report page whose pieces share these controls and helpers. Page_Load checks the
 * session's AuthToken against the cookie and the logged-in user on every request; on the first
 * request only, it checks licence limits and the GenerateReports permission, takes the window
 * title from the query string and fills the year, month, status and filter lists.
 * GetFilterExpressionForEmployeeArrayList builds the filter expression that calculateAttendance
 * hands to the employee-id lookup and the attendance calculation. getAttendanceDates and
 * GetReportDetails fill the Dates and ReportDetails tables of a target dataset, and
 * GeneratePDFReport renders ReportViewer1's local report as the response. Messages reach the user
 * through DisplayMessageBox and lblStatus.
 */
using System;
using System.Collections;
using System.Data;
using System.Web.UI.WebControls;
using Microsoft.Reporting.WebForms;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;

/// <summary>
/// What the summary report's pieces use and no piece declares: the page's controls and fields, its
/// loading with the licence and permission checks, the employee filter, and the steps every report
/// shares (attendance calculation, date headings, report details, rendering).
/// </summary>
public partial class Reports_SummaryReport
{
    protected DrameTec.Window.Window ReportProtoType;
    protected ReportViewer ReportViewer1;
    protected CheckBox chk_ShowCompanyLogo, chk_FilterEmployee, chk_Exact, chk_FilterCompany, chk_FilterDepartment;
    protected DropDownList drp_YearlyFromYear, drp_status, drp_EmployeeCategory, drp_EmployeeDesignation, drp_EmployeeLocation, drp_EmployeeType;
    protected TextBox txt_EmployeeCode, txt_EmployeeName;
    protected ListBox Lst_FilterCompany, Lst_FilterDepartment;
    protected RadioButton rdo_SelectAllCompany, rdo_SelectAllDepartment;
    protected RadioButtonList rbtn_FileFormat;
    protected Label lblStatus;
    protected Button btn_GenerateReport;

    /// <summary>
    /// Only ReportType starts as ""; ReportName starts null. An empty ReportType leaves the report
    /// title without brackets in GetReportDetails.
    /// </summary>
    private string ReportName, ReportType = "";
    private ErrorObj objError;
    private DataSet ObjSourceDataset;

    /// <summary>The window's title, from ?ReportName= (the yearly summary without it), chooses the report.</summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        // Response.Redirect(string) ends the response, so nothing below runs when the token is
        // missing or differs from the cookie.
        if (Session["AuthToken"] == null || Request.Cookies["AuthToken"] == null || !Session["AuthToken"].ToString().Equals(Request.Cookies["AuthToken"].Value))
            Response.Redirect("~/LogOut.aspx");
        if (Session["LoginUser"] == null)
        {
            // The page runs inside a frame, so the script moves the parent window; the return
            // skips the rest of the load.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>");
            return;
        }
        // Lists and defaults are set only on the first request, so a postback does not reset the
        // user's choices.
        if (IsPostBack) return;
        CheckLicenseKeyLimit();
        CheckPermission();
        ReportProtoType.Title = Request.QueryString["ReportName"] ?? "Yearly Summary Report";
        CommonFunctions.LoadYearsDropDown(drp_YearlyFromYear);
        CommonFunctions.LoadYearsDropDown(drp_SelectYrear);
        CommonFunctions.LoadMonthsDropDown(ref drp_SelectMonth);
        // The chained assignment sets both year lists to the current year.
        drp_YearlyFromYear.SelectedValue = drp_SelectYrear.SelectedValue = DateTime.Now.Year.ToString();
        drp_SelectMonth.SelectedValue = DateTime.Now.Month.ToString();
        drp_status.DataSource = new[] { "Working", "Resigned" };
        drp_status.DataBind();

        User user = (User)Session["LoginUser"];
        ErrorObj error = new ErrorObj();
        // The category list starts with an "All" entry whose Id is 0, and the designation,
        // location and type lists start with the string "All". These are the values the filter
        // builder treats as "no filter".
        ArrayList companies = new ArrayList(), departments = new ArrayList(), categories = new ArrayList { new RecordList { Id = 0, Name = "All" } };
        ArrayList designations = new ArrayList { "All" }, locations = new ArrayList { "All" }, types = new ArrayList { "All" };
        CompanyManagement.GetCompanyNamesList(ref companies, user.AccessInvisible, user.CompanyIdList, ref error);
        DepartmentManagement.GetDepartmentNamesList(ref departments, ref error);
        CategoryManagement.GetCategoryNamesList(ref categories, ref error);
        EmployeeManagement.GetDesignationFromEmployee(ref designations, ref error);
        EmployeeManagement.GetLocationFromEmployee(ref locations, ref error);
        EmployeeManagement.GetEmployeementTypeFromEmployee(ref types, ref error);
        // Each pair holds a list control and the items loaded for it.
        foreach (var list in new[] { Tuple.Create((ListControl)Lst_FilterCompany, companies), Tuple.Create((ListControl)Lst_FilterDepartment, departments),
            Tuple.Create((ListControl)drp_EmployeeCategory, categories), Tuple.Create((ListControl)drp_EmployeeDesignation, designations),
            Tuple.Create((ListControl)drp_EmployeeLocation, locations), Tuple.Create((ListControl)drp_EmployeeType, types) })
        {
            // RecordList items bind by Id and Name. Plain strings bind as themselves, so "All" is
            // both text and value.
            if (list.Item2.Count > 0 && list.Item2[0] is RecordList)
            {
                list.Item1.DataValueField = "Id";
                list.Item1.DataTextField = "Name";
            }
            list.Item1.DataSource = list.Item2;
            list.Item1.DataBind();
        }
        // One ErrorObj goes to every loader and its Message is shown once; an empty message clears
        // the label.
        DisplayMessageBox(error.Message);
    }

    /// <summary>
    /// Without a licence the expiry date and the trial's limits (5 devices, 200 employees) hold; a
    /// licence's own limits hold below 990 devices. Past them the user goes to LicenseKeyViolation.aspx.
    /// </summary>
    public void CheckLicenseKeyLimit()
    {
        int EmployeeCount = 0, DeviceCount = 0;
        ErrorObj error = new ErrorObj();
        EmployeeManagement.getEmployeeAndDeviceCount(ref EmployeeCount, ref DeviceCount, ref error);
        MasterSettings settings = (MasterSettings)Session["MasterSettings"];
        if (!settings.IsValidLicense && !settings.IsTrialLicense)
        {
            // Zero-padded yyyy-MM-dd strings compare ordinally in date order, so only an expiry
            // before today redirects; an expiry equal to today passes.
            if (string.CompareOrdinal(settings.ExpiryDate.ToString("yyyy-MM-dd"), DateTime.Now.ToString("yyyy-MM-dd")) < 0 || DeviceCount > 5 || EmployeeCount > 200)
                Response.Redirect("~/LicenseKeyViolation.aspx");
        }
        else if (!settings.IsValidLicense)
        {
            // A trial licence has no expiry check here, only the fixed limits of 5 devices and 200
            // employees.
            if (DeviceCount > 5 || EmployeeCount > 200)
                Response.Redirect("~/LicenseKeyViolation.aspx");
        }
        else if (DeviceCount < 990 && (DeviceCount > settings.LDevices || EmployeeCount > settings.LEmployees))
            Response.Redirect("~/LicenseKeyViolation.aspx");
    }

    /// <summary>
    /// Users without GenerateReports in their permission names go to UserPermissions.aspx.
    /// </summary>
    public void CheckPermission()
    {
        if (!((User)Session["LoginUser"]).PermissionNameList.Contains("GenerateReports"))
            Response.Redirect("~/UserPermissions.aspx");
    }

    /// <summary>
    /// Adds the chosen employees' conditions to the filter, each followed by "and", and closes it
    /// with "EmployeeId>0". False, with a message, when a company or department filter has none chosen.
    /// </summary>
    private bool GetFilterExpressionForEmployeeArrayList(ref string FilterExpression)
    {
        if (chk_FilterEmployee.Checked)
        {
            // Quotes are doubled so a value such as O'Neil stays inside the quoted literal as
            // O''Neil.
            string code = txt_EmployeeCode.Text.Replace("'", "''"), name = txt_EmployeeName.Text.Replace("'", "''");
            // With Exact checked the code must match whole; otherwise it may appear anywhere, so
            // "12" also matches "A123".
            if (code != "") FilterExpression += chk_Exact.Checked ? " EmployeeCode='" + code + "' and " : " EmployeeCode Like '%" + code + "%' and ";
            if (name != "") FilterExpression += chk_Exact.Checked ? " EmployeeName='" + name + "' and " : " EmployeeName Like '%" + name + "%' and ";
            // Each list is skipped while it shows "All", the entry Page_Load put first.
            if (drp_EmployeeDesignation.SelectedValue != "All") FilterExpression += " Designation Like '%" + drp_EmployeeDesignation.Text.Replace("'", "''") + "%' and ";
            if (drp_EmployeeLocation.SelectedValue != "All") FilterExpression += " Location Like '%" + drp_EmployeeLocation.Text.Replace("'", "''") + "%' and ";
            if (drp_EmployeeType.SelectedValue != "All") FilterExpression += " EmployementType Like '%" + drp_EmployeeType.Text.Replace("'", "''") + "%' and ";
            // The category value goes through an integer conversion, so it enters the expression
            // unquoted.
            if (drp_EmployeeCategory.SelectedValue != "0") FilterExpression += " CategoryId=" + Conversions.ToInteger(drp_EmployeeCategory.SelectedValue) + " and ";
        }
        // Each tuple holds the enabling check box, the list, the select-all radio, the column name
        // and the word used in the message.
        foreach (var filter in new[] { Tuple.Create(chk_FilterDepartment, Lst_FilterDepartment, rdo_SelectAllDepartment, "DepartmentId", "Department"),
            Tuple.Create(chk_FilterCompany, Lst_FilterCompany, rdo_SelectAllCompany, "CompanyId", "Company") })
        {
            // A filter that is off, or set to select all, adds nothing.
            if (!filter.Item1.Checked || filter.Item3.Checked) continue;
            string ids = "";
            foreach (ListItem item in filter.Item2.Items)
                if (item.Selected) ids += Conversions.ToInteger(item.Value) + ",";
            // An enabled filter with no selected items stops the build and returns false.
            if (ids == "")
            {
                DisplayMessageBox("Please select Atleast One " + filter.Item5 + ".");
                return false;
            }
            // Selected departments 3 and 7 add " DepartmentId In(3,7) and ".
            FilterExpression += " " + filter.Item4 + " In(" + ids.TrimEnd(',') + ") and ";
        }
        // The last clause closes the trailing "and". With no filters the expression is "
        // EmployeeId>0"; with code "E1" not exact it is " EmployeeCode Like '%E1%' and
        // EmployeeId>0".
        FilterExpression += " EmployeeId>0";
        return true;
    }

    /// <summary>Calculates the days of the filter's employees that are not yet calculated; the first error stops it.</summary>
    private void calculateAttendance(DateTime FromDate, DateTime Todate, string FilterExpression)
    {
        ArrayList ids = new ArrayList();
        // Ids come in ascending order and are limited to the login user's CompanyIdList.
        EmployeeManagement.GetEmployeeIdList(ref ids, ((User)Session["LoginUser"]).CompanyIdList, FilterExpression, " asc");
        // The same cache goes by ref to every employee's calculation, so data loaded for one can
        // serve the next.
        DataSet cache = null;
        foreach (object id in ids)
        {
            string message = CalculateAttendenceManagement.CalculateEmployeeAttendance(Conversions.ToInteger(id), FromDate, Todate, ref cache, FilterExpression, false, false);
            // A non-empty message is shown and stops the loop; employees after it are not
            // calculated.
            if (message != "")
            {
                DisplayMessageBox(message);
                break;
            }
        }
    }

    /// <summary>The Dates table's one row: a column a day of the range, "5 T" for Tuesday the 5th.</summary>
    private void getAttendanceDates(DateTime fromdate, DateTime Todate, ref DataSet dsTarget)
    {
        // The target dataset must already hold a Dates table.
        DataTable dates = dsTarget.Tables["Dates"];
        // DayOfWeek counts from Sunday as 0, so index 6 gives "St" for Saturday.
        string[] weekDays = { "S", "M", "T", "W", "Th", "F", "St" };
        // Columns are named "1" to "n", one for each day from fromdate to Todate; a three-day
        // range gives "1", "2" and "3". Existing columns are kept, so a second call adds none
        // twice.
        for (int i = 0; fromdate.AddDays(i) <= Todate; i++)
            if (dates.Columns[(i + 1).ToString()] == null) dates.Columns.Add((i + 1).ToString());
        // The first row is reused when present, so the table keeps a single row.
        DataRow row = dates.Rows.Count > 0 ? dates.Rows[0] : dates.Rows.Add();
        for (int i = 0; fromdate.AddDays(i) <= Todate; i++)
            row[(i + 1).ToString()] = fromdate.AddDays(i).Day + " " + weekDays[(int)fromdate.AddDays(i).DayOfWeek];
    }

    /// <summary>The ReportDetails row: the title (with the report type in brackets), the range, when and by whom.</summary>
    private void GetReportDetails(ref AttendanceDetails TargetDataset, string FromDate, string ToDate, string ReportName)
    {
        DataRow row = TargetDataset.Tables["ReportDetails"].NewRow();
        row["ReportName"] = string.IsNullOrEmpty(ReportType) ? ReportName : ReportName + " (" + ReportType + ")";
        // A null date leaves its cells unset; FromDate also gives the full month name.
        if (FromDate != null)
        {
            row["FromDate"] = Conversions.ToDate(FromDate).ToString("MMM dd yyyy");
            row["Month"] = Conversions.ToDate(FromDate).ToString("MMMM");
        }
        if (ToDate != null) row["ToDate"] = Conversions.ToDate(ToDate).ToString("MMM dd yyyy");
        row["PrintDate"] = DateTime.Now.ToString("MMM dd yyyy HH:mm");
        row["UserName"] = ((User)Session["LoginUser"]).Login;
        row["UserRole"] = ((User)Session["LoginUser"]).RoleName;
        TargetDataset.Tables["ReportDetails"].Rows.Add(row);
    }

    public void DisplayMessageBox(string message)
    {
        // An empty message clears the label; any other is shown after a bold "Error:" prefix.
        lblStatus.Text = message != "" ? "<b>Error:</b>" + message : "";
    }

    /// <summary>
    /// Sends ReportViewer1's report as a download in the chosen format, named by the window's title.
    /// The shift scheduler's tables also stay in the session ("DS") for ReportViewer.aspx.
    /// </summary>
    private void GeneratePDFReport()
    {
        lblStatus.Text = "";
        string mimeType, encoding, extension;
        string[] streamIds;
        Warning[] warnings;
        // The first format is used when selected; otherwise the second is used, whether or not it
        // is selected.
        string format = rbtn_FileFormat.Items[0].Selected ? rbtn_FileFormat.Items[0].Value : rbtn_FileFormat.Items[1].Value;
        // The report is rendered with no device info, and the MIME type and extension come back
        // for the headers.
        byte[] bytes = ReportViewer1.LocalReport.Render(format, null, out mimeType, out encoding, out extension, out streamIds, out warnings);
        if (ReportProtoType.Title == "Employees Shift Scheduler")
        {
            DataSet shown = new DataSet();
            foreach (ReportDataSource source in ReportViewer1.LocalReport.DataSources)
                shown.Tables.Add((DataTable)source.Value);
            Session["DS"] = shown;
        }
        // Clearing the buffered response drops the page's markup so only the file goes out;
        // Response.End stops the page after the flush.
        Response.Buffer = true;
        Response.Clear();
        Response.ContentType = mimeType;
        Response.AddHeader("content-disposition", "attachment; filename=" + ReportProtoType.Title + "." + extension);
        Response.BinaryWrite(bytes);
        Response.Flush();
        Response.End();
    }
}
