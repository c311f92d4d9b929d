Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Public Class AuditLogManagement
        ''' <summary>
        ''' Writes one AuditLogs row, passing each of the seven columns as a name and value pair in
        ''' the order of the column list; nothing catches here, so a failing insert throws to the
        ''' caller.
        ''' </summary>
        Public Shared Sub AddAuditLogDetails(objAuditLog As AuditLogs)
            DatabaseConnection.Execute("INSERT INTO AuditLogs (AuditLogType, UserName, OperationType, Description, IPAddress, LogDateTime, URLDetail) VALUES (@Type, @User, @Operation, @Description, @IP, @Time, @URL)",
                "@Type", objAuditLog.AuditLogType, "@User", objAuditLog.UserName, "@Operation", objAuditLog.OperationType, "@Description", objAuditLog.Description,
                "@IP", objAuditLog.IPAddress, "@Time", objAuditLog.LogDateTime, "@URL", objAuditLog.URLDetail)
        End Sub
    End Class
End Namespace
