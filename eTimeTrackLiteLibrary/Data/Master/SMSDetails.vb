Namespace Data.Master
    ''' <summary>The absentee SMS alert: when it runs and the gateway it sends through.</summary>
    <Serializable()>
    Public Class SMSDetails
        Public Property SMSForAbsentees As Boolean
        Public Property LastRunDate As String = ""
        Public Property AbsentBeginTime As String = ""
        Public Property AbsentEndTime As String = ""
        ''' <summary>The gateway's URL, with {MobileNo} and {Message} where they go.</summary>
        Public Property SMSURL As String = ""
        ''' <summary>The text sent, with {EmployeeName} and {Date} where they go.</summary>
        Public Property AbsentMessage As String = ""
    End Class
End Namespace
