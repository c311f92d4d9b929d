Namespace Data.Master
    ''' <summary>One audit row: who did what, from where, and when.</summary>
    <Serializable()>
    Public Class AuditLogs
        Public Property AuditLogType As String = ""
        Public Property UserName As String = ""
        Public Property OperationType As String = ""
        Public Property Description As String = ""
        Public Property IPAddress As String = ""
        Public Property LogDateTime As String = ""
        Public Property URLDetail As String = ""
    End Class
End Namespace
