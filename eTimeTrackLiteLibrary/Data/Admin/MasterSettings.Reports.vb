Namespace Data.Admin
    Partial Public Class MasterSettings
        ''' <summary>The day of the month on which an attendance month begins, as "1" to "28".</summary>
        Public Property AttendanceYearStartDate As String = "1"
        ''' <summary>Punches closer than this many minutes to the one before count once.</summary>
        Public Property MinDiffBetweenTwoPunch As Integer
    End Class
End Namespace
