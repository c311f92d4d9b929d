Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Web.UI

Partial Public Class Covid19Dashboard
    Inherits System.Web.UI.Page
    Dim objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
    Public Sub New()
        objError = New ErrorObj
    End Sub

    ''' <summary>
    ''' Before anything else, the session "AuthToken" must exist and equal the cookie of the same
    ''' name. A missing value on either side, or a mismatch, redirects to LogOut.aspx, and
    ''' Response.Redirect(url) ends the response there.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.Session("AuthToken") Is Nothing Then
            If Not Request.Cookies("AuthToken") Is Nothing Then
                If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                    Response.Redirect("~/LogOut.aspx")
                End If
            Else
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        ' Reached only when the token check passed. With no "LoginUser" in session, the script
        ' sends the parent window, not just this page, to Default.aspx, and the page stops here.
        If Me.Session("LoginUser") Is Nothing Then Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>") : Exit Sub
        ' Runs on first load only. It fills the day, month and year dropdowns, selects today and
        ' computes the counts. Postbacks keep the selections and recount only through Refresh.
        If Page.IsPostBack = False Then
            lblError.Text = ""
            LoadDateInToDateDrp()
            Drp_DateDD.SelectedValue = Now.Date.Day
            Drp_DateMM.SelectedValue = Now.Date.Month
            Drp_DateYYYY.SelectedValue = Now.Date.Year
            LoadCounts()
        End If
    End Sub
    Private Sub LoadDateInToDateDrp()
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_DateYYYY, Drp_DateMM, Drp_DateDD)
    End Sub
    Private Sub LoadCounts()
        Dim strDate As String
        ' The date is joined from the dropdown texts as year-month-day. An impossible date, such
        ' as day 31 in a 30-day month, makes Convert.ToDateTime throw. On first load nothing
        ' catches this, while Refresh shows the message in lblError.
        strDate = Drp_DateYYYY.SelectedItem.Text & "-" & Drp_DateMM.SelectedItem.Text & "-" & Drp_DateDD.SelectedItem.Text
        ' The hidden fields get a normalised yyyy-MM-dd copy of the date and the threshold text.
        ' The count calls get the raw joined string and the unparsed temperature text.
        Hidden_Date.Value = Convert.ToDateTime(strDate).ToString("yyyy-MM-dd")
        Hidden_Temp.Value = txt_NormalTemp.Text
        anchor_NormalTempCount.InnerText = eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceLogsNormalTempCount(strDate, txt_NormalTemp.Text)
        anchor_HighTempCount.InnerText = eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceLogsHighTempCount(strDate, txt_NormalTemp.Text)
        anchor_WithoutMaskCount.InnerText = eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceLogsWithoutMaskCount(strDate)

    End Sub
    ''' <summary>
    ''' The temperature text must parse as a Decimal before any counting. Empty or non-numeric text
    ''' shows the message, resets the box to 38 and leaves the displayed counts unchanged.
    ''' </summary>
    Protected Sub btn_Refresh_Click(sender As Object, e As EventArgs) Handles btn_Refresh.Click
        lblError.Text = ""
        Try
            Dim tempValue As Decimal
            tempValue = Convert.ToDecimal(txt_NormalTemp.Text)
        Catch ex As Exception
            lblError.Text = "Please enter valid temperature value as input."
            txt_NormalTemp.Text = "38"
            Exit Sub
        End Try
        Try
            LoadCounts()
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try

    End Sub
End Class
