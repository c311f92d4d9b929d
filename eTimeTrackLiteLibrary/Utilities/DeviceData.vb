Namespace Utilities
    ''' <summary>A punch as a face terminal posts it (JSON).</summary>
    Public Class LogData
        Public Property UserCode As String = ""
        Public Property PunchDate As String = ""
        Public Property VerificationMode As String = ""
    End Class

    ''' <summary>A user as a face terminal posts it (JSON); code and name are Base64.</summary>
    Public Class UsersData
        Public Property UserCode As String = ""
        Public Property UserName As String = ""
        Public Property CardNumber As String = ""
        Public Property UserPhotoBase64string As String = ""
    End Class

    Public Class ReturnStatusResponse
        Public Property Status As String = ""
    End Class
End Namespace
