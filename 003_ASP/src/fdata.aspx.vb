Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.IO
Imports System.Xml.Serialization
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common

Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Web.Script.Serialization
Imports System.Threading

Public Class fdata
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' These Shared fields hold one value per application domain, common to every request of this
    ''' page.
    ''' </summary>
    Shared oParallelDatabaseDetails As ParallelDatabaseDetails
    Private Shared ErrorMessage As String = ""
    Private Shared [Lock] As New Object()
    Private Shared Working As Boolean = False
    Private Shared WorkingTime As Date = "1900-01-01"
    Private Shared IsWebServiceOrApplication As String = ""

    ''' <summary>
    ''' Reads a device's POST body and, when a PhotoStamp query value is present, stores it as an
    ''' attendance photo. It then replies OK. Without PhotoStamp the body is read and discarded.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.ContentType = "text/plain"
        Try
            Dim SN As String = Request.QueryString("SN")
            If Request.HttpMethod = "POST" Then

                ' Read may return fewer bytes than asked, so the offset advances by each actual
                ' count until the whole body is in the buffer.
                Dim nLen As Integer = Request.InputStream.Length
                Dim buffer As Byte() = New Byte(nLen - 1) {}
                Dim rd As Integer = 0
                Do While rd < nLen
                    rd += Request.InputStream.Read(buffer, rd, nLen - rd)
                Loop

                Try

                    Dim SettingsFileFullPath As String = ""
                    Dim SettingsFileName As String = ""
                    Dim Rootpath As String = AppDomain.CurrentDomain.BaseDirectory
                    Rootpath = Rootpath.Substring(1, Rootpath.LastIndexOf(IO.Path.DirectorySeparatorChar))
                    ' Scans the application base folder for names ending in Settings.txt and keeps
                    ' only the one named exactly Settings.txt. If none exists, the path stays
                    ' empty and is passed on as such.
                    SettingsFileName = AppDomain.CurrentDomain.BaseDirectory + ""
                    Dim di As New System.IO.DirectoryInfo(SettingsFileName)
                    Dim files As System.IO.FileInfo() = di.GetFiles("*Settings.txt")
                    For Each file As System.IO.FileInfo In files

                        If file.Name = "Settings.txt" Then
                            SettingsFileFullPath = file.FullName
                        End If
                    Next
                    Dim DeviceManage As New eTimeTrackLiteLibrary.Manage.DeviceManagement
                    Dim PhotoStamp As String = ""
                    If Request.QueryString("PhotoStamp") IsNot Nothing Then
                        ' With PhotoStamp=12 and SN=ABC the name is "PhotoStamp12_ABC_" followed
                        ' by local time in yyyy_MM_dd_HH_mm_ss_fffffff, down to ten-millionths of
                        ' a second.
                        PhotoStamp = "PhotoStamp" + Request.QueryString("PhotoStamp").ToString() + "_" + SN + "_" + Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff")
                        ' Hands the name, the raw body bytes, the settings path and the full
                        ' request URL to the library for storage.
                        ServiceManagement.AddAttendancePhotoToDB(PhotoStamp, buffer, SettingsFileFullPath, System.Web.HttpContext.Current.Request.Url.ToString())

                    End If
                Catch ex As Exception
                    ' A failure in lookup or storage redirects instead of replying OK.
                    Response.Redirect("aaaaaaaaaaa.aspx")

                End Try

            End If
        Catch ex As Exception
            Response.Redirect("aaaaaaaaaaa.aspx")
        End Try
        ' Every request that is not redirected gets OK plus a carriage return, and Response.End
        ' stops further page processing.
        Response.Write("OK" + vbCr)
        Response.Flush()
        Response.End()
    End Sub

End Class
