Imports System.Web
Imports System.Web.UI
Imports eTimeTrackLiteLibrary
Partial Class LogOut
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs at PreLoad, before Load. The no-cache, no-store and immediate-expiry headers stop the
    ''' browser from showing this or earlier pages from cache.
    ''' </summary>
    Protected Sub Page_PreLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreLoad
        ' Added to stop cache from browser
        Response.AddHeader("Pragma", "no-cache")
        Response.CacheControl = "no-cache"
        Response.Cache.SetAllowResponseInBrowserHistory(False)
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
        Response.Cache.SetNoStore()
        Response.Expires = -1
        ' Abandon ends the session after this request, while Clear and RemoveAll empty it at once
        ' for the rest of the request.
        Session.Abandon()
        Session.Clear()
        Session.RemoveAll()
        ClientScript.RegisterClientScriptBlock(Me.[GetType](), "signout", "DisableHistory()", True)
        ' Blanking the cookie and dating its expiry 20 months back makes the browser discard it.
        ' The AuthToken cookie below gets the same treatment.
        If Request.Cookies("ASP.NET_SessionId") IsNot Nothing Then
            Response.Cookies("ASP.NET_SessionId").Value = String.Empty
            Response.Cookies("ASP.NET_SessionId").Expires = DateTime.Now.AddMonths(-20)
        End If
        If Request.Cookies("AuthToken") IsNot Nothing Then
            Response.Cookies("AuthToken").Value = String.Empty
            Response.Cookies("AuthToken").Expires = DateTime.Now.AddMonths(-20)
        End If
    End Sub
End Class
