Imports System.Web

Namespace Utilities
    Public Class CommonFunctions
        ''' <summary>The address of the client of the current web request, behind a proxy too.</summary>
        Public Shared Function GetIpAddress() As String
            Dim request As HttpRequest = HttpContext.Current.Request
            Dim forwarded As String = request.ServerVariables("HTTP_X_FORWARDED_FOR")
            Return If(String.IsNullOrEmpty(forwarded), request.ServerVariables("REMOTE_ADDR"), forwarded.Split(","c)(0).Trim())
        End Function
    End Class
End Namespace
