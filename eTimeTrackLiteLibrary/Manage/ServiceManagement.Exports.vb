Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The settings and data of Global's exports: the parallel database, the daily FTP export and the absentee SMS.</summary>
    Partial Public Class ServiceManagement
        Public Shared Sub GetParallelDatabaseDetailsForWeb(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.GetParallelDatabaseDetails(objDetails, objError)
        End Sub

        Public Shared Sub GetFTPRecordsFormatGlobalPage(ByRef objError As ErrorObj, ByRef objSettings As FormatSettings, sSource As String, URL As String)
            Try
                DatabaseConnection.ReadSettingsRow("FormatSettings", objSettings)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetSMSDetails(ByRef objError As ErrorObj, ByRef objSMSDetails As SMSDetails, sSource As String, URL As String)
            Try
                DatabaseConnection.ReadSettingsRow("SMSDetails", objSMSDetails)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Marks the daily FTP export as run now.</summary>
        Public Shared Sub UpdateFTPUploadSettings(ByRef objError As ErrorObj, sSource As String, URL As String)
            Try
                DatabaseConnection.Execute("UPDATE FormatSettings SET LastRunTime=@Now", "@Now", Now.ToString("yyyy-MM-dd HH:mm:ss"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' The punches from FromDate to ToDate (yyyy-MM-dd) with their device and employee:
        ''' SerialNumber, DeviceFName, DeviceSName, DeviceId, UserId (the code in the device),
        ''' EmployeeCode, LogDate, Direction; narrowed by Filter as a DataView row filter.
        ''' </summary>
        Public Shared Sub GetEmployeeLogsForCustomExport(ByRef objDataView As DataView, CompanyId As String, Filter As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String, sSource As String, URL As String)
            Try
                Dim logs As New DataTable()
                Dim month As New Date(CDate(FromDate).Year, CDate(FromDate).Month, 1)
                While month <= CDate(ToDate)
                    logs.Merge(DatabaseConnection.GetTable("SELECT d.SerialNumber, d.DeviceFName, d.DeviceSName, l.DeviceId, l.UserId, IFNULL(e.EmployeeCode, '') AS EmployeeCode, l.LogDate, l.Direction " &
                        "FROM " & DeviceManagement.DeviceLogsTable(month) & " l JOIN Devices d ON d.DeviceId=l.DeviceId LEFT JOIN Employees e ON e.EmployeeCodeInDevice=l.UserId " &
                        "WHERE l.LogDate>=@From AND l.LogDate<@To ORDER BY l.LogDate", "@From", CDate(FromDate), "@To", CDate(ToDate).AddDays(1)))
                    month = month.AddMonths(1)
                End While
                objDataView = New DataView(logs, Filter, "LogDate", DataViewRowState.CurrentRows)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The id of the device that stands for punches from the mobile app ("0" when there is none).</summary>
        Public Shared Sub GetMobileDeviceId(ByRef DeviceId As String, sSource As String, URL As String)
            Dim rows As DataTable = DatabaseConnection.GetTable("SELECT DeviceId FROM Devices WHERE DeviceType='Mobile' ORDER BY DeviceId LIMIT 1")
            DeviceId = If(rows.Rows.Count = 0, "0", rows.Rows(0)(0).ToString())
        End Sub

        ''' <summary>
        ''' The direction of the employee's punch before this one on the same day, "out" when it
        ''' is the day's first, so that punches alternate in and out.
        ''' </summary>
        Public Shared Function GetLastDirection(PunchDateTime As Date, EmployeeCodeInDevice As String, ByRef objError As ErrorObj, sSource As String, URL As String) As String
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT LogDate FROM " & DeviceManagement.DeviceLogsTable(PunchDateTime) &
                    " WHERE UserId=@User AND LogDate>=@Day AND LogDate<@Punch ORDER BY LogDate", "@User", EmployeeCodeInDevice, "@Day", PunchDateTime.Date, "@Punch", PunchDateTime)
                Return If(rows.Rows.Count Mod 2 = 1, "in", "out")
            Catch ex As Exception
                objError.Message = ex.Message
                Return ""
            End Try
        End Function
    End Class
End Namespace
