Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Text
Imports System.Data
Imports System.Xml.Serialization
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Web.Script.Serialization
Imports eTimeTrackLiteLibrary.Manage

Public Class exchange
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Takes a device request tagged with SN in the query string, reads any POST body, and answers
    ''' with a plain-text line.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.ContentType = "text/plain"
        Try
            Dim SN As String = Request.QueryString("SN")

            If Request.HttpMethod = "POST" Then

                Try


                    Dim SettingsFileFullPath As String = ""
                    Dim nLen As Integer = Request.InputStream.Length
                    ' When the stream length disagrees with the declared length, an error line is
                    ' sent and Response.End stops the page. End raises ThreadAbortException, which
                    ' the handlers rethrow rather than redirect.
                    If Request.InputStream.Length <> Request.ContentLength Then
                        Response.Write("Error Occured" + vbCr)
                        Response.Flush()
                        Response.End()

                    End If


                    ' The buffer is sized to the body. Each Read asks for at most 2048 bytes and
                    ' advances by what it actually returned, so a 5000-byte body takes reads of
                    ' 2048, 2048 and 904.
                    Dim buffer As Byte() = New Byte(nLen - 1) {}
                    Dim rd As Integer = 0
                    Do While rd < nLen
                        rd += Request.InputStream.Read(buffer, rd, Math.Min(2048, nLen - rd))

                    Loop
                    Dim len As Integer = Request.ContentLength

                    ' The body is decoded as ASCII.
                    Dim i As String = System.Text.Encoding.ASCII.GetString(buffer)


                Catch ex As System.Threading.ThreadAbortException
                    ' Rethrowing lets Response.End and Response.Redirect finish their abort
                    ' instead of being handled as failures.
                    Throw
                Catch ex As Exception

                    ' Any other failure during the read sends the client to a redirect instead of
                    ' the OK reply.
                    Response.Redirect("aaaaaaaaaaa.aspx")
                End Try

            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Response.Redirect("aaaaaaaaaaa.aspx")
        End Try
        ' Both non-POST requests and completed POSTs end here with OK and a carriage return.
        Response.Write("OK" + vbCr)
        Response.Flush()
        Response.End()
    End Sub

End Class
