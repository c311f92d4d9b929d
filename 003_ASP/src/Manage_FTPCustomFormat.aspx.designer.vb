Partial Public Class Manage_FTPCustomFormat

    '''<summary>
    '''MyHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyHeader As Global.header

    '''<summary>
    '''rdoCustomReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCustomReport As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoP10P20Report control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoP10P20Report As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Option1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option1 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''Option2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option2 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''Option3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option3 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''Option4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option4 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''Option5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option5 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''Option6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Option6 As Global.DrameTec.Combobox.Option

    '''<summary>
    '''drp_FileFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_FileFormat As Global.DrameTec.Combobox.Combobox

    '''<summary>
    '''pnlExport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlExport As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chk_PrefixText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_PrefixText As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_PrefixText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_PrefixText As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_FileExtension control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_FileExtension As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_FieldSeprator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_FieldSeprator As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_DataField1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField1_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField1_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField1_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField1_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField1_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField1_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField2_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField2_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField2_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField2_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField2_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField2_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField2_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField2_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField3_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField3_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField3_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField3_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField3_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField3_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField3_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField3_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField4 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField4_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField4_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField4_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField4_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField4_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField4_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField4_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField4_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField5 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField5_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField5_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField5_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField5_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField5_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField5_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField5_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField5_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField6 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField6_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField6_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField6_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField6_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField6_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField6_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField6_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField6_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField7 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField7_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField7_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField7_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField7_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField7_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField7_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField7_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField7_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drp_DataField8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_DataField8 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_DataField8_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField8_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField8_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField8_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_DataField8_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DataField8_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_DataField8_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_DataField8_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkEnable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnable As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''rdoFTP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoFTP As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoSFTP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoSFTP As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txt_HostName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_HostName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_UserName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_UserName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_Password control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Password As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_Directory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Directory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_Port control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Port As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProxy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProxy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chk_Proxy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_Proxy As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblProxyAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProxyAddress As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_Proxyaddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Proxyaddress As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProxyUserName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProxyUserName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_ProxyUserName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ProxyUserName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProxyPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProxyPassword As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_ProxyPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ProxyPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btn_TestConnection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_TestConnection As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DRP_LastRunDateYYYY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRP_LastRunDateYYYY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DRP_LastRunDateMM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRP_LastRunDateMM As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DRP_LastRunDateDD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRP_LastRunDateDD As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''trLastRunDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trLastRunDate As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''drp_HHTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_HHTime As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_MMtime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drp_MMtime As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''tblSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblSettings As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''pnlSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSettings As Global.System.Web.UI.WebControls.Panel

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
    '''btn_Export control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_Export As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tblManualExport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblManualExport As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''btn_Save control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_Save As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ReportProtoType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReportProtoType As Global.DrameTec.Window.Window

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
