Partial Public Class TESTCloud
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            lbl_Captcha.Text = GenerateRandomCode()
        End If
    End Sub
    Private Function GenerateRandomCode() As String
        Dim s As String = ""
        Dim r As New Random() ' creating random object
        Dim randomnumber1 As Integer = r.Next(1, 99) ' storing the random number
        Dim randomnumber2 As Integer = r.Next(1, 99) ' storing the random number
        Dim addition As Integer = randomnumber1 + randomnumber2 ' for addition solution

        s = randomnumber1.ToString + " + " + randomnumber2.ToString + " = " '' to display on label
        Session("CaptchaResult") = addition '' to check at button click for further

        Return s
    End Function

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub
End Class
