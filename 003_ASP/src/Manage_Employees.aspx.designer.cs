// The controls of Manage/Employees.aspx that Manage_Employees uses.
public partial class Manage_Employees
{
    protected global::Obout.Grid.Grid grid_Employees;
    protected global::System.Web.UI.WebControls.HiddenField Hdn_EmployeeId, Hdn_EmployeeCode, hdn_TypeOfSaveOperation, hdn_WhichDetails, hdn_EmployeePasword;
    protected global::DrameTec.Window.Window wnd_LoginAndDepartmentAccesDeatils;
    protected global::System.Web.UI.WebControls.ListBox lst_AvailableField, lst_exportToCsv;
    protected global::System.Web.UI.WebControls.Label lbl_EmpDetails;
    protected global::System.Web.UI.WebControls.TextBox txt_LoginName;
    protected global::System.Web.UI.WebControls.CheckBox chk_ReceiveNotification;
    protected global::System.Web.UI.WebControls.DropDownList drp_Company, drp_Department, drp_Category;
    protected global::System.Web.UI.HtmlControls.HtmlSelect drp_DOJYear, drp_DOJmonth, drp_DOJday, drp_DORYear, drp_DORmonth, drp_DORday, drp_DOCYear, drp_DOCmonth, drp_DOCday,
        drp_DOBYear, drp_DOBMonth, drp_DOBDay, drp_StartYear, drp_Startmonth, drp_Startday, drp_EndYear, drp_EndMonth, drp_Endday;
}
