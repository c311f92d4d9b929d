Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities

Partial Class Admin_ResetPassword
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only the first GET checks the link, so a bad link shows its message before anything is
    ''' typed. Postbacks skip this because the save handler checks again.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack AndAlso Not CheckLink(New Admin.User()) Then
            lblError.Text = "This link is not valid or has already been used."
        End If
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim objuser As New Admin.User()
        Dim objerror As New Common.ErrorObj()
        ' Checking here also fills objuser's UserId and C1Email from the link, and
        ' ResetForgotPassword needs them alongside the new password.
        If Not CheckLink(objuser) Then
            lblError.Text = "This link is not valid or has already been used."
        ElseIf txt_NewPassword.Text = "" Then
            lblError.Text = "Error:-Please Enter Password."
        ElseIf txt_NewPassword.Text <> txt_ConfirmPassword.Text Then
            lblError.Text = "The passwords do not match."
        Else
            ' Only the encrypted form of the new password goes into the user object.
            objuser.Password = EncryptPassword.getEncryptedPassword(txt_NewPassword.Text)
            UserManagement.ResetForgotPassword(objuser, objerror)
            ' An empty ErrorObj message counts as success.
            lblError.Text = If(objerror.Message <> "", "Error:-" + objerror.Message, "Your password has been changed.")
        End If
    End Sub

    ''' <summary>Reads the user, e-mail address and code from the link (encrypted as ForgotPassword mails them) and checks them against the stored ones.</summary>
    Private Function CheckLink(objuser As Admin.User) As Boolean
        ' Any exception while decrypting the three query values, converting UserId or checking the
        ' link is caught below and returns False.
        Try
            objuser.UserId = CInt(Encryption64.Decrypt(Request.QueryString("UserId"), "ENCRYPTION_KEY_PLACEHOLDER"))
            objuser.C1Email = Encryption64.Decrypt(Request.QueryString("Email"), "ENCRYPTION_KEY_PLACEHOLDER")
            Return UserManagement.CheckForgotPasswordLink(objuser, Encryption64.Decrypt(Request.QueryString("UCode"), "ENCRYPTION_KEY_PLACEHOLDER"), New Common.ErrorObj())
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
