Imports System.Net
Imports System.Net.Mail
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Public Class MailManagement
        ''' <summary>
        ''' A failure only sets objError.Message and leaves the fields of objMailDetails as they
        ''' were.
        ''' </summary>
        Public Shared Sub GetMailDetails(ByRef objMailDetails As MailDetails, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.ReadSettingsRow("MailDetails", objMailDetails)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Sends a mail from the address in the mail settings through their SMTP server; answers
        ''' "" when it is sent, else the error's text. Several addresses are separated by commas.
        ''' </summary>
        Public Shared Function Sendmail(MailTo As String, Subject As String, Body As String, IsBodyHtml As Boolean, IsHighPriority As Boolean) As String
            Try
                Dim details As New MailDetails
                Dim objError As New ErrorObj
                GetMailDetails(details, objError)
                ' Without readable settings no send is tried, and the settings error's text is the
                ' result.
                If objError.Message <> "" Then Return objError.Message
                ' Both the message and the client are disposed at End Using, even when Send
                ' throws.
                Using message As New MailMessage(details.email, MailTo, Subject, Body), client As New SmtpClient(details.SMTPHost, details.Port)
                    message.IsBodyHtml = IsBodyHtml
                    If IsHighPriority Then message.Priority = MailPriority.High
                    client.EnableSsl = details.EnableSSL
                    ' With an empty SMTPUserName no credentials are set; otherwise the stored
                    ' password is decrypted first.
                    If details.SMTPUserName <> "" Then
                        client.Credentials = New NetworkCredential(details.SMTPUserName, Encryption64.Decrypt(details.SMTPPassword, "MAIL_PASSWORD_KEY_PLACEHOLDER"))
                    End If
                    client.Send(message)
                End Using
                Return ""
            Catch ex As Exception
                ' Any failure, such as a bad address or a refused send, comes back as its text
                ' instead of an exception.
                Return ex.Message
            End Try
        End Function
    End Class
End Namespace
