Namespace Data.Common
    ''' <summary>One entry of a pick list: the record's id and the name shown for it.</summary>
    <Serializable()>
    Public Class RecordList
        Public Property Id As Integer
        Public Property Name As String = ""
    End Class
End Namespace
