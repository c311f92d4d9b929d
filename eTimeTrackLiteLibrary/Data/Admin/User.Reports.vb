Namespace Data.Admin
    Partial Public Class User
        ''' <summary>Printed on reports; no role is stored for users, so it stays "".</summary>
        Public Property RoleName As String = ""
    End Class
End Namespace
