Partial Public Class EmployeeLogin
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Rejects the login on a captcha error, a blank name or a blank password, then looks up the
    ''' employee using the encrypted password. A library error message or an EmployeeId of 0 means
    ''' the login fails. On success, a fresh GUID is stored in both the session and an AuthToken
    ''' cookie so the two can be paired, and the employee object is kept in the session.
    ''' </summary>
    Protected Sub Btn_Ok_Click(sender As Object, e As EventArgs) Handles Btn_Ok.Click

        Dim ObjErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        If CaptchaControl1.ErrorMessage <> "" Then
            lbl_InValidError.Text = "Invalid Code"
            Exit Sub
        End If

        Dim ObjEmployee As New eTimeTrackLiteLibrary.Data.Master.Employee
        If Trim(txt_LoginName.Text) = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Login Name."
            Exit Sub
        End If

        ' Unlike the login name, the password is not trimmed, so a password made only of spaces
        ' passes this check.
        If Txt_Password.Text = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Password."
            Exit Sub
        End If

        ObjEmployee.LoginName = txt_LoginName.Text
        If Txt_Password.Text <> "" Then
            ObjEmployee.LoginPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(Txt_Password.Text)
        End If

        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeLoginDetails(ObjEmployee, ObjErrorObj)
        If ObjErrorObj.Message <> "" Then
            lbl_InValidError.Text = "Error:-" & ObjErrorObj.Message
            Exit Sub
        End If

        If ObjEmployee.EmployeeId = 0 Then
            lbl_InValidError.Text = "Error:-Can't Login, Invalid Login Details."
            Exit Sub
        End If

        Dim myString As String = Guid.NewGuid().ToString()
        Session("AuthToken") = myString
        Response.Cookies.Add(New HttpCookie("AuthToken", myString))
        Session.Add("LoginEmployee", ObjEmployee)
        Response.Redirect("Manage/EmployeeAttendanceLogs.aspx")
    End Sub
End Class
