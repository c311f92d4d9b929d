Imports System.Threading
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Admin
Imports System.Web

Partial Class getrequest
    Inherits System.Web.UI.Page

    Private Shared Lock As New Object()
    ''' <summary>
    ''' This one MasterSettings instance is shared by all requests. Each request refills it in
    ''' Page_Load before using it.
    ''' </summary>
    Private Shared ObjMasterSettings As New MasterSettings

    ''' <summary>
    ''' Handles a device poll identified by the SN query value. The handler records the ping,
    ''' decides whether the device is enabled, and writes pending commands as plain text. It
    ''' finishes with an "OK" line and marks unsent commands with a status instead.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim DeviceSerialNo As String = Request.QueryString("SN")

        eTimeTrackLiteLibrary.DatabaseConnection.CurrentURL = Request.Url.ToString


        ' If the ping cannot be stored, for example because the serial number is unknown to the
        ' database, the request is redirected before any command is sent.
        Dim boolpinged As Boolean = UpdateDeviceLastPing(DeviceSerialNo)
        If boolpinged = False Then
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If

        Response.ContentType = "text/plain"

        Response.ContentType = "text/plain"
        Try
            Dim errorObj As New Data.Common.ErrorObj
            Dim DeviceCommands As New ArrayList

            'Get Server Settings
            eTimeTrackLiteLibrary.Manage.MasterSettingsManagement.GetMasterSettingsDetails(ObjMasterSettings, errorObj, False)

            Dim CurrentNow As Date = Now()
            Dim CurrentNowString As String = CurrentNow.ToString("yyyy-MM-dd HH:mm:ss")
            ' The last ping is stored a second time here, in the same "yyyy-MM-dd HH:mm:ss" format
            ' used by UpdateDeviceLastPing.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceLastPingBySerialNumber(DeviceSerialNo, CurrentNowString, errorObj)

            Dim DeviceCommand As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand

            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceCommandsBySerialNumber(DeviceSerialNo, DeviceCommands, errorObj, 1000)
            Dim server_ena_bld As Boolean = False

            Dim device_Id As Integer = 0
            Dim device_DBActivationCode As String = "" 'This code is from DB
            Dim device_SourceActivationCode As String = "" 'This code is from Source
            Dim device_serverenabled As String = "0"
            Dim device_restratcommand As String = "0"
            ' The device id, flags and stored activation code come back through ByRef arguments.
            ' If the id stays 0, the device is never enabled and every fetched command is marked
            ' "W-Error" below.
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(DeviceSerialNo, device_Id, device_serverenabled, device_restratcommand, errorObj, device_DBActivationCode)
            If device_Id <> 0 Then
                Dim response_text As String = ""
                Dim inputTable As New DataTable("SourceTableName")

                'Device Activation Service

                eTimeTrackLiteLibrary.Manage.DeviceManagement.CreateMetaDatatableForDeviceActivationService(inputTable, DeviceSerialNo, ObjMasterSettings)


                'Get Actual Activation code first
                'Then Chk Activation Code

                eTimeTrackLiteLibrary.Manage.ServiceManagement.GetActualDeviceActivationCode(DeviceSerialNo, device_SourceActivationCode)
                ' The web service is consulted only when the stored code differs from the source
                ' code, with a 10-second timeout. A non-empty stored code is then written back to
                ' the device record. Any exception, including a timeout, leaves response_text
                ' empty.
                If device_DBActivationCode <> device_SourceActivationCode Then
                    Try
                        Dim objserv As New DeviceActivationReference.DeviceActivationCodeWebService
                        objserv.Timeout = 10000
                        response_text = objserv.CheckForDeviceActivationCode(inputTable, device_DBActivationCode)
                        If device_DBActivationCode <> "" Then
                            errorObj = New Data.Common.ErrorObj
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceActivationCodeByDeviceId(device_Id, device_DBActivationCode, errorObj)
                        End If

                    Catch ex As Exception
                        response_text = ""
                    End Try
                Else
                    response_text = "Already exists in DB"
                End If

                ' Matching codes give "Already exists in DB" and enable the device. A non-empty
                ' service reply enables it only if the codes now match. An empty reply or a failed
                ' call also enables it.
                If response_text <> "" Then
                    If device_DBActivationCode = device_SourceActivationCode Then
                        server_ena_bld = True
                    End If

                Else
                    'Device is new
                    server_ena_bld = True
                End If


            End If

            ' Disabled devices get every command marked "W-Error". Otherwise a command whose
            ' CreationDate, parsed by CDate, is more than 24 hours old is marked "Time Expired".
            ' For example, a command created 30 hours ago gives a DateDiff of 30, which is over
            ' 24.
            For Each DC As eTimeTrackLiteLibrary.Data.Master.DeviceCommand In DeviceCommands

                If server_ena_bld = True Then 'If device is enabled from server then bld can be sent

                    If DateDiff(DateInterval.Hour, CDate(DC.CreationDate), Date.Now) <= 24 Then
                        ' Before sending, each command has its "UniqueId" placeholder replaced by
                        ' its DeviceCommandId. Face commands also get their face payload appended
                        ' when DBTypeCode is "123".
                        If DC.Title.Contains("Face") Then

                            If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                                DC.DeviceCommand = DC.DeviceCommand & DC.DeviceCommandFace
                                DC.DeviceCommand = DC.DeviceCommand.ToString.Replace("UniqueId", CStr(DC.DeviceCommandId))
                                Response.Write(DC.DeviceCommand)
                            Else
                                DC.DeviceCommand = DC.DeviceCommand.ToString.Replace("UniqueId", CStr(DC.DeviceCommandId))
                                Response.Write(DC.DeviceCommand)
                            End If

                        Else
                            If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                                ' The employee code is taken from the text after the first '=',
                                ' with "FileName" and tabs removed. For example,
                                ' "X=7\tFileName=..." yields "7".
                                If DC.Title.Contains("Add User Pic") Then
                                    Try
                                        Dim BioPhoto As String = ""
                                        Dim Description As String = ""
                                        Dim BioImage As Byte() = Nothing
                                        Dim filename() As String = DC.DeviceCommand.Split("="c)
                                        Dim qs As String = filename(1).ToString.Replace("FileName", "")
                                        qs = qs.Replace(vbTab, "")

                                        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetEmployeeBioPicByEmployeeDeviceCode(qs, Description, errorObj, BioImage)
                                        Try
                                            ' When no picture bytes come back, Convert throws and
                                            ' BioPhoto stays empty, so the command is sent without
                                            ' an image.
                                            BioPhoto = Convert.ToBase64String(BioImage)
                                        Catch ex As Exception
                                        End Try


                                        DC.DeviceCommand = DC.DeviceCommand & BioPhoto & vbLf
                                        DC.DeviceCommand = DC.DeviceCommand.ToString.Replace("UniqueId", CStr(DC.DeviceCommandId))
                                        ' Any other failure in this block, such as command text
                                        ' with no '=', skips writing this command entirely.
                                        Response.Write(DC.DeviceCommand)
                                    Catch ex As Exception

                                    End Try

                                Else
                                    DC.DeviceCommand = DC.DeviceCommand.ToString.Replace("UniqueId", CStr(DC.DeviceCommandId))
                                    Response.Write(DC.DeviceCommand)
                                End If

                            Else
                                DC.DeviceCommand = DC.DeviceCommand.ToString.Replace("UniqueId", CStr(DC.DeviceCommandId))
                                Response.Write(DC.DeviceCommand)
                            End If

                        End If
                    Else
                        'Time Expired
                        Dim past_time_aa As String = "1900-01-01"
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceCommandStatus(DC.DeviceCommandId, "Time Expired", past_time_aa, errorObj)
                    End If
                Else
                    'Device has not activated so command will not be sent ever
                    Dim past_time_aa As String = "1900-01-01"
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceCommandStatus(DC.DeviceCommandId, "W-Error", past_time_aa, errorObj)
                End If


            Next

        Catch ex As Exception
            ' On an unexpected error the message is logged against the device serial. Exit Sub
            ' then skips the final "OK" line, but any commands already written stay in the
            ' response.
            Dim errorObj As New Data.Common.ErrorObj
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceErrorMessage(Request.QueryString("SN"), "from getrequest:-" & ex.Message, ex.Message, Now.ToString("yyyy-MM-dd HH:mm"), errorObj)
            Exit Sub
        End Try


        ' The closing "OK" line is written after all commands. Response.End stops further page
        ' processing, and it sits outside the Try, so its abort is not caught there.
        Response.Write("OK" & vbLf)
        Response.Flush()
        Response.End()

    End Sub

    ''' <summary>
    ''' Returns True only when storing the ping leaves the error message empty.
    ''' </summary>
    Public Function UpdateDeviceLastPing(ByVal SerialNumber As String) As Boolean
        Dim errorObj As New Data.Common.ErrorObj

        Dim CurrentNow As Date = Now()
        Dim CurrentNowString As String = CurrentNow.ToString("yyyy-MM-dd HH:mm:ss")
        eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceLastPingBySerialNumber(SerialNumber, CurrentNowString, errorObj)
        If errorObj.Message <> "" Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
