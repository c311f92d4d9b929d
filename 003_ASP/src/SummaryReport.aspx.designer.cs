public partial class Reports_SummaryReport {
    protected global::System.Web.UI.WebControls.DropDownList drp_SelectYrear;
    protected global::System.Web.UI.WebControls.DropDownList drp_SelectMonth;
}
