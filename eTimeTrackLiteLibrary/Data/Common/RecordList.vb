Namespace Data.Common
    ''' <summary>One entry of a name list bound to a list control (Id as value, Name as text); Valuename carries a figure for it.</summary>
    <Serializable()>
    Public Class RecordList
        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Valuename As String = ""
    End Class
End Namespace
