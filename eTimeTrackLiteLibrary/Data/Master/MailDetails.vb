Namespace Data.Master
    ''' <summary>The SMTP server that mail goes through; SMTPPassword is kept encrypted.</summary>
    <Serializable()>
    Public Class MailDetails
        Public Property email As String = ""
        Public Property SMTPHost As String = ""
        Public Property Port As Integer
        Public Property EnableSSL As Boolean
        Public Property SMTPUserName As String = ""
        Public Property SMTPPassword As String = ""
    End Class
End Namespace
