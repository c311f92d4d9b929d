Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

Public Class SignInTests

    ''' <summary>
    ''' Loads Default.aspx before posting so the post carries that page's hidden fields. Unlike
    ''' WebSession.SignIn, it stops wherever the login post lands, which leaves the evaluation
    ''' notice for the caller.
    ''' </summary>
    Private Shared Function AdminSignIn(password As String) As WebSession
        Dim browser As New WebSession()
        browser.Get("Default.aspx")
        browser.Post(Fields("txt_LoginName", "admin", "Txt_Password", password, "Btn_Ok", "Login"))
        Return browser
    End Function

    <Fact>
    Public Sub AdminLoginRefusesThenTakesTheEvaluationPathToTheMainPage()
        Dim browser As New WebSession()
        browser.Get("Default.aspx")
        ' The site is expected to treat a login name of a single space as empty and answer with
        ' the missing-name message.
        browser.Post(Fields("txt_LoginName", " ", "Txt_Password", "x", "Btn_Ok", "Login"))
        Assert.Equal("Error:-Please Enter Login Name.", browser.Text("lbl_InValidError"))

        ' Counts the failure rows before the bad login so the check compares a difference. It
        ' holds however many rows earlier runs left in AuditLogs.
        Dim failures = CLng(WebSession.Sql("SELECT COUNT(*) FROM AuditLogs WHERE Description='Failure.'"))
        ' Each sign-in starts a fresh session with new cookies, so the refusal above does not
        ' carry over.
        browser = AdminSignIn("wrong")
        Assert.Equal("Can't Login, Invalid UserName or Password.", browser.Text("lbl_InValidError"))
        Assert.Equal(failures + 1, CLng(WebSession.Sql("SELECT COUNT(*) FROM AuditLogs WHERE Description='Failure.'")))

        ' A correct login stops first at the evaluation notice. The pattern accepts either of its
        ' two wordings, e.g. "will be expired in 12 days".
        browser = AdminSignIn("admin")
        Assert.Contains("EvalutionPeriod.aspx?Diff=", browser.Url)
        Assert.Matches("(login attempts remaining|will be expired in \d+ days)", browser.Text("lbl_Evalution"))
        ' Only confirming the notice reaches main.aspx. Opening UserPermissions.aspx afterwards
        ' shows that the session really is signed in.
        browser.Post(Fields("btn_EvalutionOk", "OK"))
        Assert.EndsWith("/main.aspx", browser.Url)
        browser.Get("UserPermissions.aspx")
        Assert.Contains("UserPermissions.aspx", browser.Url)
    End Sub

    <Fact>
    Public Sub LogOutEndsTheSession()
        Dim browser = AdminSignIn("admin")
        browser.Get("UserPermissions.aspx")
        Assert.Contains("UserPermissions.aspx", browser.Url)
        ' HttpClient follows redirects, and Store records the final address. So after logging out,
        ' the protected page is expected to send the session back to a LogOut.aspx address.
        browser.Get("LogOut.aspx")
        browser.Get("UserPermissions.aspx")
        Assert.Contains("LogOut.aspx", browser.Url)
    End Sub

    <Fact>
    Public Sub EmployeeLoginNeedsTheCaptcha()
        ' Deletes any row a previous run left before inserting again. The password is stored in
        ' the library's encrypted form, which is what the login compares against.
        WebSession.Sql("DELETE FROM Employees WHERE LoginName='ess1'")
        WebSession.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, LoginName, LoginPassword) VALUES ('E1', 'Ess One', 'ess1', @Password)",
                       "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw1"))
        Dim browser As New WebSession()
        browser.Get("EmployeeLogin.aspx")
        ' A wrong code is refused even with the right name and password, and the refused page
        ' shows a fresh code.
        browser.Post(Fields("txt_LoginName", "ess1", "Txt_Password", "pw1", "CaptchaControl1", "wrong", "Btn_Ok", "Login"))
        Assert.Equal("Invalid Code", browser.Text("lbl_InValidError"))

        ' Each character of the code sits in its own styled b element, and the characters are
        ' joined in page order. For example, "<b style=..>A</b><b style=..>7</b>" gives "A7".
        Dim code = String.Concat(Regex.Matches(browser.Html, "<b style=""[^""]*"">(.)</b>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
        browser.Post(Fields("txt_LoginName", "ess1", "Txt_Password", "pw1", "CaptchaControl1", code, "Btn_Ok", "Login"))
        Assert.EndsWith("/Manage/EmployeeAttendanceLogs.aspx", browser.Url)
    End Sub

    <Fact>
    Public Sub ForgotPasswordMailsALinkThatResetsThePasswordOnce()
        ' Clears any user left by an earlier run, then gives the new user a known mail address and
        ' old password.
        WebSession.Sql("DELETE FROM Users WHERE Login='reset1'")
        WebSession.Sql("INSERT INTO Users (Login, Password, CompanyIdList, C1Email) VALUES ('reset1', @Password, '1', 'reset1@localhost')",
                       "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("old1"))
        ' Port 0 lets the system pick a free port. The chosen port is read back and written to
        ' MailDetails, so the site's mail comes to this listener.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        WebSession.Sql("UPDATE MailDetails SET SMTPHost='127.0.0.1', Port=@Port", "@Port", CType(listener.LocalEndpoint, IPEndPoint).Port)
        ' Receives on another task because the site sends the mail during the post below, which
        ' blocks this thread.
        Dim received = Task.Run(Function() ReceiveOneMail(listener))

        Dim browser As New WebSession()
        browser.Get("Default.aspx")
        browser.Get("ForgotPassword.aspx")
        browser.Post(Fields("txt_EmailId", "nobody@localhost", "btnSave", "Submit"))
        Assert.Equal("Invalid Email Id.", browser.Text("lblError"))

        browser.Post(Fields("txt_EmailId", "reset1@localhost", "btnSave", "Submit"))
        Assert.Equal("eMail Sent successfully.", browser.Text("lblError"))
        ' Waits up to ten seconds for the conversation to end with QUIT or a closed connection.
        Assert.True(received.Wait(10000))
        listener.Stop()
        Assert.Contains("RCPT TO:<reset1@localhost>", received.Result)
        ' Removes quoted-printable soft line breaks (an "=" at a line's end) so a link split over
        ' lines is joined again. The match stops at whitespace or "<".
        Dim link = Regex.Match(received.Result.Replace("=" & vbCrLf, ""), "http\S*/ResetPassword\.aspx\?UserId=[^<\s]*").Value

        browser.Get(link)
        ' A refused empty password must leave the account unchanged, so the old password still
        ' signs in.
        browser.Post(Fields("txt_NewPassword", "", "txt_ConfirmPassword", "", "btnSave", "Submit"))
        Assert.Equal("Error:-Please Enter Password.", browser.Text("lblError"))
        Assert.EndsWith("/main.aspx", WebSession.SignIn("reset1", "old1").Url)
        browser.Post(Fields("txt_NewPassword", "new1", "txt_ConfirmPassword", "new2", "btnSave", "Submit"))
        Assert.Equal("The passwords do not match.", browser.Text("lblError"))
        browser.Post(Fields("txt_NewPassword", "new1", "txt_ConfirmPassword", "new1", "btnSave", "Submit"))
        Assert.Equal("Your password has been changed.", browser.Text("lblError"))
        Assert.EndsWith("/main.aspx", WebSession.SignIn("reset1", "new1").Url)
        ' After the change, only the new password works.
        Assert.Equal("Can't Login, Invalid UserName or Password.", WebSession.SignIn("reset1", "old1").Text("lbl_InValidError"))
        ' Opening the same link a second time is refused, so a link resets the password once.
        browser.Get(link)
        Assert.Equal("This link is not valid or has already been used.", browser.Text("lblError"))
    End Sub

    ''' <summary>Plays an SMTP server for one message and answers the whole conversation.</summary>
    Private Shared Function ReceiveOneMail(listener As TcpListener) As String
        ' AutoFlush sends each reply before the next read, and CRLF endings are what SMTP expects.
        Using client = listener.AcceptTcpClient(), stream = client.GetStream(),
              reader As New IO.StreamReader(stream), writer As New IO.StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim log As New Text.StringBuilder()
            writer.WriteLine("220 localhost")
            Dim inData = False
            ' Every client line is logged, the message body included, so the caller can search the
            ' log for RCPT TO and the link. The loop ends on QUIT or when the client closes the
            ' connection.
            Do
                Dim line = reader.ReadLine()
                If line Is Nothing Then Exit Do
                log.AppendLine(line)
                If inData Then
                    ' While inside DATA, lines get no reply until the lone "." that ends the
                    ' message.
                    If line = "." Then inData = False : writer.WriteLine("250 OK")
                ElseIf line.StartsWith("DATA") Then
                    inData = True : writer.WriteLine("354 go on")
                ElseIf line.StartsWith("QUIT") Then
                    writer.WriteLine("221 bye") : Exit Do
                Else
                    writer.WriteLine("250 OK")
                End If
            Loop
            Return log.ToString()
        End Using
    End Function

    <Fact>
    Public Sub LicenseKeyViolationAndUserPermissionsShowTheirMessages()
        ' Both pages are fetched straight after the login post, without confirming the evaluation
        ' notice.
        Dim browser = AdminSignIn("admin")
        browser.Get("LicenseKeyViolation.aspx")
        Assert.Contains("license key", browser.Text("lblPermission"))
        browser.Get("UserPermissions.aspx")
        Assert.Contains("permission", browser.Text("lblPermission"))
    End Sub
End Class
