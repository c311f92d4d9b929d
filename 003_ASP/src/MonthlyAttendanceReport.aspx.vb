#Region "Imports"

Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Reports

Imports ClosedXML.Excel

#End Region

Partial Public Class Reports_MonthlyAttendanceReport
    Inherits System.Web.UI.Page

#Region "Controls"

    '''<summary>
    '''Header1 control.
    '''</summary>
    Protected WithEvents Header1 As Global.header

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drp_GroupOrder control.
    '''</summary>
    Protected WithEvents drp_GroupOrder As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drp_NoofDigit control.
    '''</summary>
    Protected WithEvents drp_NoofDigit As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk_prefixZero control.
    '''</summary>
    Protected WithEvents chk_prefixZero As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''tdSelectMonth control.
    '''</summary>
    Protected WithEvents tdSelectMonth As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Drp_FromDateDD control.
    '''</summary>
    Protected WithEvents Drp_FromDateDD As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_FromDateMM control.
    '''</summary>
    Protected WithEvents Drp_FromDateMM As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_FromDateYYYY control.
    '''</summary>
    Protected WithEvents Drp_FromDateYYYY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_SelectMonth control.
    '''</summary>
    Protected WithEvents drp_SelectMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''tdSelectYear control.
    '''</summary>
    Protected WithEvents tdSelectYear As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Drp_ToDateDD control.
    '''</summary>
    Protected WithEvents Drp_ToDateDD As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_ToDateMM control.
    '''</summary>
    Protected WithEvents Drp_ToDateMM As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Drp_ToDateYYYY control.
    '''</summary>
    Protected WithEvents Drp_ToDateYYYY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_SelectYrear control.
    '''</summary>
    Protected WithEvents drp_SelectYrear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_ReportType control.
    '''</summary>
    Protected WithEvents drp_ReportType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hiddenCustomReport control.
    '''</summary>
    Protected WithEvents hiddenCustomReport As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblLateEarlyGraceValue control.
    '''</summary>
    Protected WithEvents lblLateEarlyGraceValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_LateEarlyGraceValue control.
    '''</summary>
    Protected WithEvents txt_LateEarlyGraceValue As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lbl_LateEarlyDescription control.
    '''</summary>
    Protected WithEvents lbl_LateEarlyDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chk_FilterEmployee control.
    '''</summary>
    Protected WithEvents chk_FilterEmployee As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_EmployeeCode control.
    '''</summary>
    Protected WithEvents txt_EmployeeCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk_Exact control.
    '''</summary>
    Protected WithEvents chk_Exact As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_EmployeeName control.
    '''</summary>
    Protected WithEvents txt_EmployeeName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_EmployeeCategory control.
    '''</summary>
    Protected WithEvents drp_EmployeeCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeDesignation control.
    '''</summary>
    Protected WithEvents drp_EmployeeDesignation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeLocation control.
    '''</summary>
    Protected WithEvents drp_EmployeeLocation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_EmployeeType control.
    '''</summary>
    Protected WithEvents drp_EmployeeType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk_FilterCompany control.
    '''</summary>
    Protected WithEvents chk_FilterCompany As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Lst_FilterCompany control.
    '''</summary>
    Protected WithEvents Lst_FilterCompany As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''rdo_SelectAllCompany control.
    '''</summary>
    Protected WithEvents rdo_SelectAllCompany As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdo_DeselectAllCompany control.
    '''</summary>
    Protected WithEvents rdo_DeselectAllCompany As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''chk_FilterDepartment control.
    '''</summary>
    Protected WithEvents chk_FilterDepartment As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Lst_FilterDepartment control.
    '''</summary>
    Protected WithEvents Lst_FilterDepartment As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''rdo_SelectAllDepartment control.
    '''</summary>
    Protected WithEvents rdo_SelectAllDepartment As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdo_DeselectAllDepartment control.
    '''</summary>
    Protected WithEvents rdo_DeselectAllDepartment As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''chk_IncludeWOPInPR control.
    '''</summary>
    Protected WithEvents chk_IncludeWOPInPR As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_IncludeHPInPR control.
    '''</summary>
    Protected WithEvents chk_IncludeHPInPR As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''trCustomCSV control.
    '''</summary>
    Protected WithEvents trCustomCSV As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rbtn_FileFormat control.
    '''</summary>
    Protected WithEvents rbtn_FileFormat As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''trReportFormatType control.
    '''</summary>
    Protected WithEvents trReportFormatType As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''chk_RecalculateAttendance control.
    '''</summary>
    Protected WithEvents chk_RecalculateAttendance As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_ShowCompanyLogo control.
    '''</summary>
    Protected WithEvents chk_ShowCompanyLogo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btn_GenerateReport control.
    '''</summary>
    Protected WithEvents btn_GenerateReport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblStatus control.
    '''</summary>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ReportProtoType control.
    '''</summary>
    Protected WithEvents ReportProtoType As Global.DrameTec.Window.Window

    '''<summary>
    '''Lnk_SelectAllDepartment control.
    '''</summary>
    Protected WithEvents Lnk_SelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_DeSelectAllDepartment control.
    '''</summary>
    Protected WithEvents Lnk_DeSelectAllDepartment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_SelectAllCompany control.
    '''</summary>
    Protected WithEvents Lnk_SelectAllCompany As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Lnk_DeSelectAllCompany control.
    '''</summary>
    Protected WithEvents Lnk_DeSelectAllCompany As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ReportViewer1 control.
    '''</summary>
    Protected WithEvents ReportViewer1 As Global.Microsoft.Reporting.WebForms.ReportViewer

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#End Region

#Region "Variables Declaration"

    ''' <summary>
    ''' ASP.NET builds a new page object for every request and postback, so these fields start fresh
    ''' each time and nothing stored in them survives to the next postback. Any value needed later
    ''' must be kept in view state, session or a control.
    ''' </summary>
    Dim objError As New ErrorObj
    ''' <summary>
    ''' This stays Nothing until code assigns it during the current request, so read it only after
    ''' it has been set in the same request.
    ''' </summary>
    Dim ReportType As String
    ''' <summary>
    ''' This starts as an empty DataSet with no tables, so code that reads a table by index or name
    ''' before filling it would find none.
    ''' </summary>
    Dim ObjSourceDataset As New DataSet
    ''' <summary>
    ''' This starts with no columns and no rows. Code that walks its rows does nothing until it is
    ''' filled in the same request.
    ''' </summary>
    Dim dtDistinctResult As New DataTable
    ''This variable is used to calculate the Number of Week In Month
    Public Shared NumberOfWeeksinMonth As Integer

#End Region

End Class
