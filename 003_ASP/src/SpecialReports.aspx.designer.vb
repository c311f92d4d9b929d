Partial Public Class Reports_SpecialReports

    '''<summary>
    '''MyHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyHeader As Global.header

    '''<summary>
    '''Drp_FromDateDD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_FromDateDD As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_FromDateMM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_FromDateMM As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_FromDateYYYY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_FromDateYYYY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_ToDateDD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_ToDateDD As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_ToDateMM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_ToDateMM As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_ToDateYYYY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Drp_ToDateYYYY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk_FilterEmployee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_FilterEmployee As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_EmployeeCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_EmployeeCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk_Exact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_Exact As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_EmployeeName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_EmployeeName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_EmployeeCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_EmployeeCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeDesignation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_EmployeeDesignation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeLocation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_EmployeeLocation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_EmployeeType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk_FilterCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_FilterCompany As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Lst_FilterCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lst_FilterCompany As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''rdo_SelectAllCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_SelectAllCompany As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdo_DeselectAllCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_DeselectAllCompany As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''chk_FilterDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_FilterDepartment As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Lst_FilterDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lst_FilterDepartment As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''rdo_SelectAllDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_SelectAllDepartment As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdo_DeselectAllDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_DeselectAllDepartment As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rbtn_FileFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbtn_FileFormat As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''chk_ShowCompanyLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_ShowCompanyLogo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btn_GenerateReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_GenerateReport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ReportProtoType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReportProtoType As Global.DrameTec.Window.Window

    '''<summary>
    '''Lnk_SelectAllCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lnk_SelectAllCompany As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_DeSelectAllCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lnk_DeSelectAllCompany As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_SelectAllDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lnk_SelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_DeSelectAllDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Lnk_DeSelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ReportViewer1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReportViewer1 As Global.Microsoft.Reporting.WebForms.ReportViewer

    '''<summary>
    '''hdn_Id control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdn_Id As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
