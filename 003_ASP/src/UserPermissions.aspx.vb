Imports System.Web.UI
Imports DrameTec.Window
Imports System.Resources

Public Class UserPermissions
    Inherits System.Web.UI.Page
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Runs in PreLoad, ahead of any Load handler. A missing or mismatched "AuthToken" in session
    ''' or cookie sends the user to LogOut.aspx before the page does any work.
    ''' </summary>
    Protected Sub Page_PreLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreLoad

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

    End Sub
End Class
