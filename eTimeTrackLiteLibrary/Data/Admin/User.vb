Namespace Data.Admin
    ''' <summary>An administrator account: its login, password forms, companies and permissions.</summary>
    <Serializable()>
    Public Class User
        ''' <summary>
        ''' The reset page fills this from the decrypted UserId query value before it checks the
        ''' link.
        ''' </summary>
        Public Property UserId As Integer
        Public Property Login As String = ""
        ''' <summary>
        ''' The reset page puts the encrypted form of the new password here, not the typed text.
        ''' </summary>
        Public Property Password As String = ""
        Public Property APassword As String = ""
        Public Property NewPassword As String = ""
        Public Property MigrateToOtherCryptography As Integer
        Public Property CompanyIdList As String = ""
        Public Property AccessInvisible As Boolean
        Public Property PermissionNameList As New ArrayList()
        ''' <summary>
        ''' The reset page fills this from the link's decrypted Email value.
        ''' </summary>
        Public Property C1Email As String = ""
    End Class
End Namespace
