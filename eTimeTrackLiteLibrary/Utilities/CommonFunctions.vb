Imports System.Web

Namespace Utilities
    Partial Public Class CommonFunctions
        ''' <summary>The address of the client of the current web request, behind a proxy too.</summary>
        Public Shared Function GetIpAddress() As String
            Dim request As HttpRequest = HttpContext.Current.Request
            Dim forwarded As String = request.ServerVariables("HTTP_X_FORWARDED_FOR")
            Return If(String.IsNullOrEmpty(forwarded), request.ServerVariables("REMOTE_ADDR"), forwarded.Split(","c)(0).Trim())
        End Function

        Public Shared Function Base64Encode(PlainText As String) As String
            Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(If(PlainText, "")))
        End Function

        ''' <summary>A card number as the devices take it, in hexadecimal.</summary>
        Public Shared Sub ConvertToHex(CardNumber As Integer, ByRef HexValue As String)
            HexValue = CardNumber.ToString("X")
        End Sub

        Public Shared Function ValidateNumeric(Value As Object) As Boolean
            Return IsNumeric(Value)
        End Function

        ''' <summary>The OLE DB provider named on the first line of SQLType.txt in the base directory, "sqloledb" by default.</summary>
        Public Shared Sub GetSQLProviderType(ByRef SQLType As String)
            SQLType = "sqloledb"
            Dim fileName As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SQLType.txt")
            If IO.File.Exists(fileName) Then SQLType = IO.File.ReadAllLines(fileName).FirstOrDefault()
        End Sub
    End Class
End Namespace
