Imports eTimeTrackLiteLibrary.Data.Admin

Namespace Manage
    ''' <summary>What the third-party integration service (WebAPIService.asmx) asks of the database.</summary>
    Public Class WebAPIServiceManagement
        ''' <summary>IsAuthorised when the user's login and password (in its one-way form) match; UserId is theirs.</summary>
        Public Shared Sub CheckAuthorisedUser(ByRef IsAuthorised As Boolean, UserName As String, EncryptedPassword As String, ByRef objError As ErrorObj, ByRef UserId As Integer)
            Dim objUser As New User With {.Login = If(UserName, ""), .Password = If(EncryptedPassword, "")}
            UserManagement.GetLoginDetails(objUser, objError)
            IsAuthorised = objUser.UserId > 0
            UserId = objUser.UserId
        End Sub

        ''' <summary>The command's status ("Pending", "Sent", ...); "" when there is no such command.</summary>
        Public Shared Sub GetDeviceCommandStatus(DeviceCommandId As Integer, ByRef Status As String, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT Status FROM DeviceCommands WHERE DeviceCommandId=@Id", "@Id", DeviceCommandId)
                Status = If(rows.Rows.Count = 0, "", CStr(rows.Rows(0)(0)))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The punches of the device with this serial number from FromDate to ToDate, oldest first: UserId, LogDate, Direction.</summary>
        Public Shared Sub GetPunchLogs(SerialNumber As String, FromDate As Date, ToDate As Date, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Dim logs As New DataTable()
            Try
                For Each table As String In DeviceManagement.DeviceLogsTables(FromDate, ToDate)
                    logs.Merge(DatabaseConnection.GetTable("SELECT l.UserId, l.LogDate, l.Direction FROM " & table & " l JOIN Devices d ON d.DeviceId=l.DeviceId " &
                        "WHERE d.SerialNumber=@SN AND l.LogDate>=@From AND l.LogDate<=@To ORDER BY l.LogDate", "@SN", SerialNumber, "@From", FromDate, "@To", ToDate))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            objDataSet = New DataSet()
            objDataSet.Tables.Add(logs)
        End Sub
    End Class
End Namespace
