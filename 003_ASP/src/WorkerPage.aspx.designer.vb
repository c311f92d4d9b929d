Partial Public Class WorkerPage

    '''<summary>
    '''lblRegEmployees control.
    '''</summary>
    Protected WithEvents lblRegEmployees As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblActiveEmployees control.
    '''</summary>
    Protected WithEvents lblActiveEmployees As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPrEmployees control.
    '''</summary>
    Protected WithEvents lblPrEmployees As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblActDevices control.
    '''</summary>
    Protected WithEvents lblActDevices As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblInActDevices control.
    '''</summary>
    Protected WithEvents lblInActDevices As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drp_Location control.
    '''</summary>
    Protected WithEvents drp_Location As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drp_Status control.
    '''</summary>
    Protected WithEvents drp_Status As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txt_Interval control.
    '''</summary>
    Protected WithEvents txt_Interval As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Column2 control.
    '''</summary>
    Protected Column2 As Global.Obout.Grid.Column

    '''<summary>
    '''Column4 control.
    '''</summary>
    Protected Column4 As Global.Obout.Grid.Column

    '''<summary>
    '''Column3 control.
    '''</summary>
    Protected Column3 As Global.Obout.Grid.Column

    '''<summary>
    '''Column7 control.
    '''</summary>
    Protected Column7 As Global.Obout.Grid.Column

    '''<summary>
    '''Column8 control.
    '''</summary>
    Protected Column8 As Global.Obout.Grid.Column

    '''<summary>
    '''Column11 control.
    '''</summary>
    Protected Column11 As Global.Obout.Grid.Column

    '''<summary>
    '''Column9 control.
    '''</summary>
    Protected Column9 As Global.Obout.Grid.Column

    '''<summary>
    '''Column14 control.
    '''</summary>
    Protected Column14 As Global.Obout.Grid.Column

    '''<summary>
    '''Column6 control.
    '''</summary>
    Protected Column6 As Global.Obout.Grid.Column

    '''<summary>
    '''Column12 control.
    '''</summary>
    Protected Column12 As Global.Obout.Grid.Column

    '''<summary>
    '''LastPing_Template control.
    '''</summary>
    Protected WithEvents LastPing_Template As Global.Obout.Grid.GridTemplate

    '''<summary>
    '''DeviceStatus_Template control.
    '''</summary>
    Protected WithEvents DeviceStatus_Template As Global.Obout.Grid.GridTemplate

    '''<summary>
    '''grid_Devices control.
    '''</summary>
    Protected WithEvents grid_Devices As Global.Obout.Grid.Grid

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
