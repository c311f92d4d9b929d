Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>
    ''' The punches of the manual entry devices (DeviceType 'Manual' or 'Mobile') as department
    ''' heads list, approve and delete them in the employee self service pages.
    ''' </summary>
    Partial Public Class ManualEntryManagement
        Private Const ManualDevices As String = "DeviceType IN ('Manual','Mobile')"

        ''' <summary>The name when it is a monthly punch table's (DeviceLogs_M_YYYY); else an error.</summary>
        Private Shared Function LogTable(name As String) As String
            If Not Regex.IsMatch(If(name, ""), "^DeviceLogs_([1-9]|1[0-2])_[0-9]{4}$") Then Throw New ArgumentException("Invalid log table: " & name)
            Return name
        End Function

        Friend Shared Sub SetApproval(TableName As String, DeviceLogId As Integer, IsApproved As Integer, ApprovedBy As String, Remarks As String)
            If DatabaseConnection.Execute("UPDATE " & LogTable(TableName) & " SET IsApproved=@Approved, ApprovedBy=@By, Remarks=@Remarks WHERE DeviceLogId=@Id",
                    "@Approved", If(IsApproved <> 0, -1, 0), "@By", If(ApprovedBy, ""), "@Remarks", If(Remarks, ""), "@Id", DeviceLogId) = 0 Then
                Throw New ArgumentException("Manual entry " & DeviceLogId & " not found.")
            End If
        End Sub

        ''' <summary>
        ''' The punches of the month of the company's employees from the manual entry devices that
        ''' the filter (over CompanyId, DepartmentId, EmployeeId, DeviceId, IsApproved, DeviceLogId)
        ''' picks, by time: DEVICELOGID, DEVICEID, DEVICESNAME, LOGDATE, ISAPPROVED, TABLENAME,
        ''' FILENAME, Direction, WorkCode, ApprovedBy, Remarks, CreatedDate (when received),
        ''' FromDate and ToDate (its day) and the employee's EmployeeId, EmployeeCode, EmployeeName,
        ''' EmployeeCodeInDevice, DepartmentId.
        ''' </summary>
        Public Shared Sub GetESSEmployeeLogDetailsWithFilterExperession(ByRef objDataView As DataView, CompanyId As Integer, FilterExpression As String, ByRef objError As ErrorObj, Month As String, Year As String)
            Try
                Dim table As String = DeviceManagement.DeviceLogsTable(New Date(CInt(Year), CInt(Month), 1))
                objDataView = DatabaseConnection.GetTable("SELECT * FROM (SELECT l.DeviceLogId AS DEVICELOGID, l.DeviceId AS DEVICEID, d.DeviceSName AS DEVICESNAME, l.LogDate AS LOGDATE, " &
                    "l.IsApproved AS ISAPPROVED, @Table AS TABLENAME, l.FileName AS FILENAME, l.Direction, l.WorkCode, l.ApprovedBy, l.Remarks, " &
                    "IFNULL(l.DownloadDate, l.LogDate) AS CreatedDate, DATE(l.LogDate) AS FromDate, DATE(l.LogDate) AS ToDate, e.EmployeeId, e.EmployeeCode, e.EmployeeName, " &
                    "e.EmployeeCodeInDevice, e.CompanyId, e.DepartmentId FROM " & table & " l JOIN Devices d ON d.DeviceId=l.DeviceId AND d." & ManualDevices &
                    " JOIN Employees e ON e.EmployeeCodeInDevice=l.UserId) v WHERE CompanyId=@Company AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY LOGDATE",
                    "@Company", CompanyId, "@Table", table).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The manual entry devices (Id, and their name, else short name, else serial number) that the filter picks ("" for all).</summary>
        Public Shared Sub GetManualEntriersDeviceList(ByRef DeviceList As ArrayList, ByRef objError As ErrorObj, FilterExpression As String)
            Fill(DeviceList, objError, "SELECT DeviceId, COALESCE(NULLIF(DeviceFName,''), NULLIF(DeviceSName,''), SerialNumber) FROM Devices WHERE " & ManualDevices &
                " AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY 2")
        End Sub

        Public Shared Sub DeleteManualEntryById(ManualEntryId As Integer, ByRef objError As ErrorObj, TableName As String)
            Try
                If DatabaseConnection.Execute("DELETE FROM " & LogTable(TableName) & " WHERE DeviceLogId=@Id", "@Id", ManualEntryId) = 0 Then objError.Message = "Manual entry not found."
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Approves the punch or not, by EntryBy with the remark EntryStatus; its time, direction and device stay as they came.</summary>
        Public Shared Sub UpdateManualEntryByIdESS(objManualEntry As ManualEntry, ByRef objError As ErrorObj)
            Try
                SetApproval(objManualEntry.EntryTableName, objManualEntry.ManualEntryId, objManualEntry.IsApproved, objManualEntry.EntryBy, objManualEntry.EntryStatus)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class WorkCodeManagement
        ''' <summary>The work codes (Id, and their name, else the code).</summary>
        Public Shared Sub GetWorkCodeNamesList(ByRef WorkCodeList As ArrayList, ByRef objError As ErrorObj)
            Fill(WorkCodeList, objError, "SELECT WorkCodeId, IF(WorkCodeName='', WorkCode, WorkCodeName) FROM WorkCodes ORDER BY WorkCode")
        End Sub
    End Class
End Namespace
