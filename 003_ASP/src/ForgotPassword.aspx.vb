Imports System
Imports System.Web
Imports System.Web.UI
Imports ClosedXML.Excel
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Web.UI.WebControls

Partial Class Admin_ForgotPassword
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Looks up the user for the typed address, stores a fresh GUID against that user, and then
    ''' emails a reset link. Every outcome, whether success, lookup error or mail error, is reported
    ''' only through lblError.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If txt_EmailId.Text <> "" Then
            lblError.Text = ""
            Dim objuser As New Admin.User()
            Dim objerror As New Common.ErrorObj()
            ' CheckValidEmailID fills objuser and objerror by reference. An empty Login afterwards
            ' means no user matched the address.
            UserManagement.CheckValidEmailID(objuser, txt_EmailId.Text, objerror)
            Dim strConfirmationStraing As String = String.Empty
            ' The error check comes before the Login check, so a failed lookup shows its message
            ' instead of "Invalid Email Id."
            If objerror.Message <> "" Then
                lblError.Text = "Error:-" + objerror.Message
                Return
            Else
                lblError.Text = ""
            End If
            If objuser.Login = "" Then
                lblError.Text = "Invalid Email Id."
            Else
                ' Convert.ToString on a Guid gives the default hyphenated 36-character form, which
                ' becomes the one-time code for this request.
                strConfirmationStraing = Convert.ToString(Guid.NewGuid())
                ' The code is stored before the mail goes out, so the link's UCode matches the
                ' saved value. If storing fails, the method returns and no mail is sent.
                UserManagement.UpdateUniqueCodeToValidateForgotPasswordLink(objuser, strConfirmationStraing, objerror)
                If objerror.Message <> "" Then
                    lblError.Text = "Error:-" + objerror.Message
                    Return
                End If
                Dim AdminURL As String = System.Web.Configuration.WebConfigurationManager.AppSettings("SiteURL")
                AdminURL = AdminURL.TrimEnd("/"c)
                Dim FromEmailAddress As String = "(eTimeTrackLite) Forgot Password"
                Dim Body As String = ""
                Body = "Dear User,<br/>"
                Body += "You requested that your user password for the eTimeTrackLite website be sent to you via email.<br/>"
                Body += "Your username is: " + objuser.Login.ToString() + "<br/><br/>"
                Body += "If you want to reset your password, follow the link below or copy and paste the URL into your browser:<br/><br/>"
                ' Each query value is encrypted separately with Encrypt_QueryString, so the link
                ' carries UserId, Email and UCode under those exact keys.
                Body += AdminURL + "/ResetPassword.aspx?UserId=" + Encryption64.Encrypt_QueryString(objuser.UserId.ToString()) + "&Email=" + Encryption64.Encrypt_QueryString(objuser.C1Email.ToString()) + "&UCode=" + Encryption64.Encrypt_QueryString(strConfirmationStraing) + "<br/><br/>"
                Body += "If you did not request this email, you can safely ignore it.<br/><br/>"
                Body += "Thank You,<br/>"
                Body += "eTimeTrackLite Support Team."
                ' Sendmail returns an empty string on success. Any other text is treated as an
                ' error message and shown as is.
                Dim ErrorMsg As String = MailManagement.Sendmail(txt_EmailId.Text, FromEmailAddress, Body, True, False)
                If ErrorMsg = "" Then
                    lblError.Text = "eMail Sent successfully."
                Else
                    lblError.Text = ErrorMsg
                End If
            End If
        Else
            lblError.Text = "Please enter email id"
        End If
    End Sub

    ''' <summary>
    ''' Uses the last path segment of the referrer, so "/Admin/Login.aspx" gives "Login.aspx".
    ''' Direct visits with no referrer are sent to Default.aspx, and Response.Redirect(url) ends the
    ''' response there.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim lasturl As String = ""
        If Not Request.UrlReferrer Is Nothing Then
            lasturl = Request.UrlReferrer.Segments(Request.UrlReferrer.Segments.Length - 1)
        End If
        If lasturl = "" Then
            Response.Redirect("~/Default.aspx")
        End If
        If Not IsPostBack Then
        End If
    End Sub
End Class
