Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>What the downloader service (WebService.asmx) asks of devices: lookup by name and the connectivity log.</summary>
    Partial Public Class DeviceManagement
        ''' <summary>The id of the device with this short name; an unknown name is an error.</summary>
        Public Shared Sub GetDeviceIdByName(DeviceSName As String, ByRef DeviceId As Integer, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT DeviceId FROM Devices WHERE DeviceSName=@Name ORDER BY DeviceId LIMIT 1", "@Name", If(DeviceSName, ""))
                If rows.Rows.Count = 0 Then
                    objError.Message = "Device " & DeviceSName & " is not registered."
                Else
                    DeviceId = CInt(rows.Rows(0)(0))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Records the device's status as reported at LogTime (yyyy-MM-dd HH:mm:ss) by Source.</summary>
        Public Shared Sub AddDeviceConnectivityStatus(LogTime As String, DeviceId As String, ByRef Status As String, Source As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("INSERT INTO DeviceConnectivityLogs (DeviceId, LogTime, Status, Source) VALUES (@Id, @Time, @Status, @Source)",
                    "@Id", CInt(Val(DeviceId)), "@Time", CDate(LogTime), "@Status", If(Status, ""), "@Source", Source)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' The connectivity log, newest first, narrowed by a filter in the pages' dialect:
        ''' DeviceConnectivityLogId, DeviceId, DeviceSName, SerialNumber, LogTime, Status, Source.
        ''' </summary>
        Public Shared Sub GetDeviceConnectivityLogStatusWithFilterExpression(ByRef objDataView As DataView, FilterExpression As String, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM (SELECT l.DeviceConnectivityLogId, l.DeviceId, IFNULL(d.DeviceSName,'') DeviceSName, IFNULL(d.SerialNumber,'') SerialNumber, " &
                    "l.LogTime, l.Status, l.Source FROM DeviceConnectivityLogs l LEFT JOIN Devices d ON d.DeviceId=l.DeviceId) v WHERE " & DatabaseConnection.AccessFilter(FilterExpression) &
                    " ORDER BY LogTime DESC, DeviceConnectivityLogId DESC")
                rows.TableName = "DeviceConnectivityLogs"
                objDataView = rows.DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
