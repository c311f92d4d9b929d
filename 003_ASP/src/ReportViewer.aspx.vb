' Checks that the session and cookie login tokens match, then on the first request binds three
' tables from a session-held DataSet to a local report.
Imports System.Data
Imports Microsoft.Reporting.WebForms

Partial Public Class Reports_ReportViewer
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
    Handles Me.Load
        'checking if user is logged in
        If Not Session("AuthToken") Is Nothing AndAlso Not Request.Cookies("AuthToken") Is Nothing Then
            ' Tokens that are present but differ send the user to the logout page.
            If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' Binding happens only on the first request, not on postbacks.
        If Not IsPostBack Then
            Dim Ds As New DataSet
            ' Without a stored DataSet an empty one is used, so each named table lookup below
            ' returns Nothing.
            If Session("DS") IsNot Nothing Then
                Ds = CType(Session("DS"), DataSet)
            End If
            Dim reportDataSource1 As New ReportDataSource("AttendanceDetails_EmployeeAttendance", Ds.Tables("EmployeeAttendance"))
            Dim reportDataSource2 As New ReportDataSource("AttendanceDetails_ReportDetails", Ds.Tables("ReportDetails"))
            Dim reportDataSource3 As New ReportDataSource("AttendanceDetails_Dates", Ds.Tables("Dates"))
            ' Clearing first leaves exactly these three sources bound.
            Me.ReportViewer1.LocalReport.DataSources.Clear()
            Me.ReportViewer1.LocalReport.DataSources.Add(reportDataSource1)
            Me.ReportViewer1.LocalReport.DataSources.Add(reportDataSource2)
            Me.ReportViewer1.LocalReport.DataSources.Add(reportDataSource3)
            Me.ReportViewer1.LocalReport.ReportPath = "Reports/MonthlyEmployeeScheduler.rdlc"
        End If
    End Sub
End Class
