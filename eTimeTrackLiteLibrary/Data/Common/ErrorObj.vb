Namespace Data.Common
    ''' <summary>
    ''' Carries the error text of a library call back to its caller; "" means the call succeeded.
    ''' </summary>
    <Serializable()>
    Public Class ErrorObj
        Public Property Message As String = ""
    End Class
End Namespace
