Imports System.IO
Imports Newtonsoft.Json

Partial Public Class DeviceUsersPost
    Inherits System.Web.UI.Page
    Private Shared Lock As New Object()
    Private Shared ObjMasterSettings As New eTimeTrackLiteLibrary.Data.Admin.MasterSettings

    ''' <summary>
    ''' Answers a device upload of user records with a JSON status of "1" (accepted) or "0"
    ''' (rejected) as plain text. The body must be a JSON array, and the raw body text, not the
    ''' parsed list, is passed to AddUsersToDB under a timestamped name. Any exception in the Try
    ''' block, such as malformed JSON, sets status "0" instead of failing the request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objerrorobj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Response.ContentType = "text/plain"
        eTimeTrackLiteLibrary.DatabaseConnection.CurrentURL = Request.Url.ToString()
        Dim DeviceCode As String = Request.QueryString("DeviceCode")

        Dim ObjReturnStatusResponse As New eTimeTrackLiteLibrary.Utilities.ReturnStatusResponse
        Try
            Dim SettingsFile As String = ""
            Dim ErrorXmlFilePath As String = ""
            Dim ServicePath As String = System.AppDomain.CurrentDomain.BaseDirectory
            ServicePath = ServicePath.Substring(1, ServicePath.LastIndexOf(IO.Path.DirectorySeparatorChar))
            ErrorXmlFilePath = System.AppDomain.CurrentDomain.BaseDirectory & ""
            Dim ObjDirectoryInfo As DirectoryInfo = New DirectoryInfo(ErrorXmlFilePath)
            ' The pattern also matches names such as "XSettings.txt", so only an exact
            ' "Settings.txt" is kept; if none exists, SettingsFile stays empty.
            Dim Files() As System.IO.FileInfo = ObjDirectoryInfo.GetFiles("*Settings.txt")
            For Each File As System.IO.FileInfo In Files
                If File.Name = "Settings.txt" Then
                    SettingsFile = File.FullName
                End If
            Next
            Dim Message As String = ""

            objerrorobj = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim postdata As String = ""

            Dim Len As Int64 = Request.InputStream.Length
            Dim APPB As Integer
            ' A body whose stream length differs from the declared Content-Length gets a plain
            ' error line, and the response is ended.
            If Request.InputStream.Length <> Request.ContentLength Then
                Response.Write("Error Occured" & vbCr)
                Response.Flush()
                Response.End()
            End If
            ' VB array bounds give the upper index, so Len - 1 makes the buffer exactly Len bytes;
            ' an empty body gives a zero-length array.
            Dim buffer(Len - 1) As Byte
            ' Reads at most 2048 bytes at a time and advances APPB by the count actually returned.
            ' For example, a 5000-byte body is read as 2048, 2048 and 904 bytes.
            Do While APPB < Len
                APPB += Request.InputStream.Read(buffer, APPB, Math.Min(2048, buffer.Length - APPB))
            Loop
            postdata = System.Text.Encoding.UTF8.GetString(buffer)

            Dim DeviceUsers As New List(Of eTimeTrackLiteLibrary.Utilities.UsersData)
            ' The parsed list is used only for its count in the check below.
            DeviceUsers = JsonConvert.DeserializeObject(Of List(Of eTimeTrackLiteLibrary.Utilities.UsersData))(postdata)

            Dim DeviceUsersFilePath As String = ""

            ' DeviceCode becomes part of a name, so any character invalid in file names rejects
            ' the upload, as does an empty array.
            If DeviceUsers.Count > 0 AndAlso DeviceCode.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 Then
                ObjReturnStatusResponse.Status = "1"
                ' Gives "deviceusers_" plus the code plus a timestamp down to ten-millionths of a
                ' second, so repeated uploads from one device get distinct names.
                DeviceUsersFilePath = "deviceusers_" & DeviceCode & "_" & Now().ToString("yyyy_MM_dd_HH_mm_ss_fffffff")
                eTimeTrackLiteLibrary.Manage.ServiceManagement.AddUsersToDB(DeviceUsersFilePath, postdata, SettingsFile, System.Web.HttpContext.Current.Request.Url.ToString, "MUAI")
            Else
                ObjReturnStatusResponse.Status = "0"
            End If
        Catch ex As Exception
            ObjReturnStatusResponse.Status = "0"
        End Try
        Dim Data As String = JsonConvert.SerializeObject(ObjReturnStatusResponse)
        Response.Write(Data)
        Response.Flush()
        Response.End()
    End Sub

    ''' <summary>
    ''' Builds one ADDUSER command for a user and queues that same command object for every device
    ''' row in the view. The fields are joined by ";": Base64 pin, Base64 name, card, a literal 0,
    ''' and then decrypted face data when there is any.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserToMAIDevice(ByVal UserPin As String, ByVal UserName As String, ByVal Card As String, ByVal Face As String, ByVal objdataview As DataView)
        Dim ObjErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim ObjDeviceCommand As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim Pin As String = ""
        If Card <> "" Then
            Pin = Card
        End If

        ObjDeviceCommand.Title = "Add User"
        ObjDeviceCommand.Type = "ADDUSER"
        Dim VersionSentDate As String = "1900-01-01"
        Dim Daterang As DateTime = Now()
        ' Creation time is kept only to the minute, while the version-sent value is a fixed
        ' placeholder date.
        Dim CreatedDate As String = Daterang.ToString("yyyy-MM-dd HH:mm")
        ObjDeviceCommand.Title += " " & UserPin
        ObjDeviceCommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) & ";"
        ObjDeviceCommand.DeviceCommand += eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserName) & ";"
        ObjDeviceCommand.DeviceCommand += Card & ";"
        ObjDeviceCommand.DeviceCommand += "0;"
        ' A failed decryption is swallowed, so the command is still queued without the face field.
        Try
            If Face <> "" Then
                Dim FaceData As String = ""
                FaceData = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(Face, "YOUR_ENCRYPTION_KEY")
                Dim abc As String = FaceData
                If abc <> "" Then
                    ObjDeviceCommand.DeviceCommand += abc & ";"
                End If
            End If
        Catch ex As Exception

        End Try

        ' Each row must expose a SerialNumber column, which selects the device that receives the
        ' command.
        For Each row As System.Data.DataRowView In objdataview
            Dim SerialNumber As String = row("SerialNumber")
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, ObjDeviceCommand, CreatedDate, VersionSentDate, ObjErrorObj, 0, "MUAI")
        Next

    End Sub
End Class
