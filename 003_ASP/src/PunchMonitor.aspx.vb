Imports System
Imports System.Web
Imports System.Web.UI
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data

Partial Class PunchMonitor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The Load handler does nothing, so the page renders only what its markup declares.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
