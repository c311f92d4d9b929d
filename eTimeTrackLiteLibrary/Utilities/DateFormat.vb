Namespace Utilities
    Public Class DateFormat
        ''' <summary>Minutes as hh:mm: 0 gives "00:00", 135 "02:15", -5 "-00:05".</summary>
        Public Function ConvertMinuteToProperFormat(Minutes As Integer) As String
            Dim sign As String = If(Minutes < 0, "-", "")
            ' The sign is split off first because \ and Mod keep a negative's sign, so -5 would
            ' otherwise give "00:-05".
            Minutes = Math.Abs(Minutes)
            ' Hours are not capped at two digits: 6000 gives "100:00".
            Return sign & (Minutes \ 60).ToString("00") & ":" & (Minutes Mod 60).ToString("00")
        End Function
    End Class
End Namespace
