Imports eTimeTrackLiteLibrary
Imports System.IO.File
Imports System.Security.Cryptography
Imports System.Web

Imports System.Text.Encoding


Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Public Shared IsUnderEvalution As Boolean
    Public Shared Diff As Integer
    Public Shared DiffType As String

    ''' <summary>
    ''' Runs on every request, postbacks included: it disposes the shared connection objects and
    ''' records the current URL. Only on a first GET with no AuthToken in session does it treat the
    ''' visitor as signed out. It then turns off caching, ends the session and expires both cookies,
    ''' so going back in the browser cannot show cached pages.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any of the shared objects may be Nothing or already disposed, so each exception is
        ' swallowed and the page still loads.
        Try
            DatabaseConnection.objOLEConnection.Dispose()
            DatabaseConnection.objOLEConnectionTrans.Dispose()
            DatabaseConnection.objOleDBCommand.Dispose()
        Catch ex As Exception

        End Try
        ' CurrentURL is written on every load, before the postback check, so it always holds the
        ' URL of the latest request to this page.
        DatabaseConnection.CurrentURL = Request.Url.ToString

        If Not IsPostBack Then

            If Session("AuthToken") Is Nothing Then


                Response.AddHeader("Pragma", "no-cache")
                Response.CacheControl = "no-cache"
                Response.Cache.SetAllowResponseInBrowserHistory(False)
                Response.Cache.SetCacheability(HttpCacheability.NoCache)
                Response.Cache.SetNoStore()
                Response.Expires = -1



                ' Abandon ends the session at the end of the request, while Clear and RemoveAll
                ' empty it at once for the rest of this request.
                Session.Abandon()
                Session.Clear()
                Session.RemoveAll()
                ' Emits a client-side call to DisableHistory on the page, the signout key keeping
                ' it to one block per response.
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "signout", "DisableHistory()", True)

                ' A cookie is removed by sending it back with an expiry in the past, here twenty
                ' months earlier.
                If Not Request.Cookies("ASP.NET_SessionId") Is Nothing Then
                    Response.Cookies("ASP.NET_SessionId").Value = String.Empty
                    Response.Cookies("ASP.NET_SessionId").Expires = DateTime.Now.AddMonths(-20)
                End If

                Response.Cookies("AuthToken").Value = String.Empty
                Response.Cookies("AuthToken").Expires = DateTime.Now.AddMonths(-20)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the login. It checks the input, chooses how the password is hashed, looks up the
    ''' user and writes an audit entry. It then loads the master settings, runs the license checks,
    ''' issues an AuthToken and redirects to the evaluation page or the main page.
    ''' </summary>
    Protected Sub Btn_Ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Ok.Click

        Dim objError As New Data.Common.ErrorObj
        lbl_InValidError.Text = ""
        Dim objUser As New Data.Admin.User
        ' The login name is trimmed for the empty check, but the password is only tested for being
        ' exactly empty.
        If Trim(txt_LoginName.Text) = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Login Name."
            Return
        End If
        If Txt_Password.Text = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Password."
            Return
        End If


        ' Single quotes are stripped from the login before it is passed to the lookup.
        objUser.Login = txt_LoginName.Text.Replace("'", "")
        ' Preset to 1. CheckForMigratedToOtherCryptography may reset it to 0, and the value picks
        ' the hashing branch below.
        objUser.MigrateToOtherCryptography = 1

        objUser.Password = ""
        Manage.UserManagement.AutoUpdateProductVersion(objError)
        Manage.UserManagement.CheckForMigratedToOtherCryptography(objUser, objError)

        ' When the flag is 0, Password comes from the web service (10 second timeout) and
        ' NewPassword from the local algorithm, so the lookup gets both forms. If the service
        ' returns an empty string, Password stays empty. Any exception, such as a timeout, ends
        ' the login with a retry message.
        If objUser.MigrateToOtherCryptography = 0 Then

            Try


                Dim bSuccess As String = ""
                Dim wsPassword As String = ""

                Dim objDeviceActivationCodeWebService As New DeviceActivationReference.DeviceActivationCodeWebService
                objDeviceActivationCodeWebService.Timeout = 10000
                wsPassword = objDeviceActivationCodeWebService.GetEncryptedMD5Password(Txt_Password.Text.ToString(), bSuccess)

                If wsPassword <> "" Then
                    objUser.APassword = Txt_Password.Text
                    objUser.Password = wsPassword

                    'encryption new algo
                    objUser.NewPassword = Utilities.EncryptPassword.getEncryptedPassword(Txt_Password.Text)


                End If


            Catch eg As Exception
                lbl_InValidError.Text = "Error:-Unable to verify password. Please try again."
                Return
            End Try
        Else

            ' In this branch only the local algorithm is used. The test always passes here,
            ' because an empty password returned earlier.
            If Txt_Password.Text <> "" Then
                objUser.APassword = Txt_Password.Text
                objUser.Password = Utilities.EncryptPassword.getEncryptedPassword(Txt_Password.Text)
            End If

        End If

        ' A fresh ErrorObj keeps messages left by the version update or the migration check from
        ' being read as a login failure. UserId is reset to 0, so a nonzero value afterwards means
        ' the lookup matched a user.
        objError = New Data.Common.ErrorObj
        objUser.UserId = 0
        Manage.UserManagement.GetLoginDetails(objUser, objError)
        ' Every attempt that reaches the lookup writes one audit entry: Failure on an error or no
        ' match, Success otherwise.
        Dim objAuditLog As New Data.Master.AuditLogs
        objAuditLog.AuditLogType = "AdminAuditLogs"
        If objError.Message <> "" Then
            objAuditLog.UserName = txt_LoginName.Text
            objAuditLog.OperationType = "User Log In"
            objAuditLog.Description = "Failure."
            GenerateAuditLog(objAuditLog)
            Manage.AuditLogManagement.AddAuditLogDetails(objAuditLog)
            lbl_InValidError.Text = "Error:-" & objError.Message
            Return
        End If

        If objUser.UserId <> 0 Then

            objAuditLog.UserName = txt_LoginName.Text
            objAuditLog.OperationType = "User Log In"
            objAuditLog.Description = "Success."
            GenerateAuditLog(objAuditLog)
            Manage.AuditLogManagement.AddAuditLogDetails(objAuditLog)

            ' The success entry is already written before this check, so a user with no company
            ' access is still logged as a successful login.
            If objUser.CompanyIdList = "" Then
                lbl_InValidError.Text = "Error:-Can't Login, You dont have any Company Access."
                Return
            End If

            Dim objMasterSettings As New Data.Admin.MasterSettings
            ' objError is reused here, and its message is only checked later, at the valid-license
            ' branch.
            Manage.MasterSettingsManagement.GetMasterSettingsDetails(objMasterSettings, objError, True)

            Try
                ' The stored key is decrypted. If the result contains ";", the second field of the
                ' split becomes the key: "a;b" gives "b", and "a;b;c" also gives "b". If
                ' decryption fails, the stored value is kept.
                Dim strDecryptKeyWithGuid As String = Utilities.Encryption64.Decrypt(objMasterSettings.LiecenecKey, "LICENSE_KEY_PASSPHRASE")
                If strDecryptKeyWithGuid.Contains(";") Then
                    objMasterSettings.LiecenecKey = strDecryptKeyWithGuid.Split(";")(1)
                End If
            Catch ee As Exception

            End Try

            ' ValidateLicenseKey reads the settings from the session, so they must be stored
            ' before that call.
            Session.Add("MasterSettings", objMasterSettings)

            Dim bValidLicense As Boolean = ValidateLicenseKey()

            If bValidLicense = True Then
                If objError.Message <> "" Then

                    lbl_InValidError.Text = objError.Message
                    Return
                End If
                ' A new GUID is written to both the session and an AuthToken cookie. Page_Load
                ' checks for the session copy to decide whether a visitor is signed in.
                Dim m_cGuid As Guid
                m_cGuid = Guid.NewGuid()
                Dim myString As String
                myString = m_cGuid.ToString()

                Session("AuthToken") = myString
                Response.Cookies.Add(New HttpCookie("AuthToken", myString))
                Session.Add("LoginUser", objUser)


                ' IsUnderEvalution and Diff come from the ValidateLicenseKey call just made. On
                ' the hosted-service host, evaluation is refused. Elsewhere, Diff and DiffType go
                ' to the evaluation page in the query string.
                If IsUnderEvalution = True Then
                    If System.Web.HttpContext.Current.Request.Url.ToString.ToLower.Contains("hostedservice.example") Then
                        lbl_InValidError.Text = "Cloud license key is missing"
                        Return
                    End If
                    Response.Redirect("EvalutionPeriod.aspx?Diff=" & Diff & "&DiffType=" & DiffType)
                Else
                    ' For a cloud license past its expiry, the grace is 10 days minus the whole
                    ' days since expiry. Three days past gives nDayLeft 7. An expiry earlier today
                    ' gives 0 days and falls to the "0 days" text, as does anything over 10 days.
                    ' The user then stays on this page with the window, whose OK button is handled
                    ' by btn_EvalutionOk_Click.
                    If objMasterSettings.IsCloud = True Then
                        Try
                            If Now > CDate(objMasterSettings.CloudExpiryDate) Then
                                ' Both dates are cut to yyyy-MM-dd first, so the time of day does
                                ' not change the day count.
                                Dim nMonthDiff As Integer = Math.Abs(DateDiff(DateInterval.Day, CDate(CDate(objMasterSettings.CloudExpiryDate).ToString("yyyy-MM-dd")), CDate(Now.ToString("yyyy-MM-dd"))))

                                Dim nDayLeft As Integer = 10

                                If nMonthDiff > 0 And nMonthDiff <= 10 Then
                                    nDayLeft = nDayLeft - nMonthDiff
                                    lbl_Evalution.Text = "Your cloud hosting service has been expired on " & CDate(objMasterSettings.CloudExpiryDate).ToString("yyyy-MM-dd") & ".<br/>You only have " & nDayLeft & " days grace period.<br/>Kindly renew."
                                    ShowCloudConfirmMessage("")
                                Else
                                    lbl_Evalution.Text = "Your cloud hosting service has been expired on " & CDate(objMasterSettings.CloudExpiryDate).ToString("yyyy-MM-dd") & ".<br/>You only have 0 days grace period.<br/>Kindly renew."
                                    ShowCloudConfirmMessage("")
                                End If
                                Return
                            End If
                        Catch ex As Exception
                            ' Reached when CloudExpiryDate cannot be converted to a date.
                            lbl_Evalution.Text = "Cloud hosting server error.Contact Admin."
                            ShowCloudConfirmMessage("")
                            Return
                        End Try
                    End If
                    ' Reached for a cloud license that has not expired, and for every license that
                    ' is not cloud.
                    Manage.MasterSettingsManagement.UpdateLastAccessedDateForCloud()
                    Response.Redirect("Main.aspx")

                End If
            Else
                ' With an invalid license, the user and token are still stored in the session,
                ' then the update-license window is shown. Its Yes button leads to AboutUs.aspx.
                Session.Add("LoginUser", objUser)
                Dim m_cGuid As Guid
                m_cGuid = Guid.NewGuid()
                Dim myString As String
                myString = m_cGuid.ToString()
                Session("AuthToken") = myString
                Response.Cookies.Add(New HttpCookie("AuthToken", myString))
                If System.Web.HttpContext.Current.Request.Url.ToString.ToLower.Contains("hostedservice.example") Then
                    lbl_InValidError.Text = "Cloud license key is missing"
                    Return
                End If

                ' ShowConfirmMessage always returns True, so this If only serves to show the
                ' window.
                If ShowConfirmMessage("Please Update your license key") = True Then
                End If
            End If
            Return

        Else
            objAuditLog.UserName = txt_LoginName.Text
            objAuditLog.OperationType = "User Log In"
            objAuditLog.Description = "Failure."
            GenerateAuditLog(objAuditLog)
            Manage.AuditLogManagement.AddAuditLogDetails(objAuditLog)
            lbl_InValidError.Text = "Can't Login, Invalid UserName or Password."
            Return
        End If

    End Sub

#Region "validation"
    ''' <summary>
    ''' Returns True at once for a valid license that is expired or a trial. Otherwise it decides
    ''' from the days left until ExpiryDate. From 1 to 30 days it sets evaluation mode. At 0 days,
    ''' over 30 days or Blocked, it falls back to the trial file on disk. It also sets the shared
    ''' IsUnderEvalution, Diff and DiffType that Btn_Ok_Click reads.
    ''' </summary>
    Private Function ValidateLicenseKey() As Boolean
        'CHECK FOR VALID LICENSE KEY
        Dim nMaxCount, nCurrentCount As Integer
        Dim bValidLicense As Boolean
        Dim bIsExpired As Boolean
        ' IsTrialLicense is reset on the session copy, and IsUnderEvalution is reset on each call
        ' so an earlier result does not carry over.
        DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsTrialLicense = False
        bValidLicense = DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).IsValidLicense
        IsUnderEvalution = False
        Dim bIsTrialLicense As Boolean = False

        Dim strKey As String = DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).LiecenecKey
        Dim strActivationCode As String = DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).ActivationCode

        Dim bIsCloud As Boolean = False
        Dim bvalidlicense1 As Boolean = Manage.MasterSettingsManagement.ValidateLicense(strKey, strActivationCode, nMaxCount, nCurrentCount, bIsTrialLicense, bIsExpired, bIsCloud)

        ValidateLicenseKey = False
        If bvalidlicense1 And bIsExpired = True Then
            Return True
        ElseIf bvalidlicense1 And bIsTrialLicense = True Then
            Return True
        ElseIf Not (bvalidlicense1 And bIsExpired) Then
            ' Whole days between ExpiryDate and today, forced to 0 once expiry has passed. With
            ' expiry 12 days ahead, Diff is 12, so the else branch sets evaluation mode. DiffType
            ' is not set on that path.
            Diff = Math.Abs(DateDiff(DateInterval.Day, CDate(DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).ExpiryDate), CDate(Now.ToString("yyyy-MM-dd"))))


            If CDate(DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).ExpiryDate) < Now Then Diff = 0

            If Diff = 0 Or Diff > 30 Or DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).LicenseStatus = "Blocked" Then
                If System.Web.HttpContext.Current.Request.Url.ToString.ToLower.Contains("hostedservice.example") Then
                    Return False
                End If

                Try
                    Dim nLeftTrialDays As Integer = 0, nLeftLoginAttempts As Integer = 0, strError As String = ""
                    ' 200 is the login-attempt allowance written when the trial file is first
                    ' created.
                    ReadTrialLicenseFile(nLeftTrialDays, nLeftLoginAttempts, 200, strError, "")
                    If strError <> "" Then
                        ShowMessage(strError)
                    End If

                    ' Trial days from 1 to 7 give Evaluation mode with that many days. Otherwise,
                    ' remaining login attempts above 0 give LoginCount mode, and 0 attempts fail
                    ' the license.
                    If nLeftTrialDays <= 0 Or nLeftTrialDays > 7 Then

                        If nLeftLoginAttempts <= 0 Then
                            Return False
                        Else
                            Diff = nLeftLoginAttempts
                            DiffType = "LoginCount"
                            IsUnderEvalution = True
                            bValidLicense = True
                            Return bValidLicense
                        End If
                    Else
                        Diff = nLeftTrialDays
                        DiffType = "Evaluation"
                        IsUnderEvalution = True
                        bValidLicense = True
                        Return bValidLicense
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Else
                IsUnderEvalution = True
                bValidLicense = True
                Return bValidLicense
            End If
        Else
            Return bValidLicense
        End If

    End Function
    ''' <summary>
    ''' Shows a browser alert through a startup script. The fixed key "regJSval" allows only one
    ''' such alert per response.
    ''' </summary>
    Public Sub ShowMessage(ByVal Msg As String)

        Dim strJavaScriptMsg As String = "<script language=JavaScript> alert('" & Msg & "'); </script>"

        Me.Page.RegisterStartupScript("regJSval", strJavaScriptMsg)
    End Sub
    ''' <summary>
    ''' Keeps the trial state in Random.dat in the application base folder, as one encrypted line
    ''' "yyyy-MM-dd_N": the trial end date and the login attempts. On first use it writes an end
    ''' date 7 days ahead with the default attempts. Later reads take the days left, as in
    ''' ValidateLicenseKey, and N. An end date 3 days ahead with "_200" gives 3 days and 200
    ''' attempts.
    ''' </summary>
    Private Sub ReadTrialLicenseFile(ByRef nLeftTrialDays As Integer, ByRef nLeftLoginAttempts As Integer, nDefaultLoginAttempts As Integer, ByRef strError As String, Optional ByRef StoredLicenseDetails As String = "")
        Dim myFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory & "\Random.dat"
        strError = ""


        If Not System.IO.File.Exists(myFilePath) Then
            Dim dtNow As DateTime = Now()
            Dim dtNew As DateTime = dtNow.AddDays(7)
            Dim s As String = dtNew.ToString("yyyy-MM-dd") + "_" + nDefaultLoginAttempts.ToString()
            StoredLicenseDetails = s
            s = Utilities.Encryption64.Encrypt(s, "TRIAL_FILE_PASSPHRASE")


            System.IO.File.Create(myFilePath).Dispose()
            Dim objWriter As IO.StreamWriter
            objWriter = My.Computer.FileSystem.OpenTextFileWriter(myFilePath, False)
            objWriter.WriteLine(s)
            objWriter.Close()
            System.IO.File.SetAttributes(myFilePath, IO.FileAttributes.Hidden)
            nLeftTrialDays = 7
            nLeftLoginAttempts = nDefaultLoginAttempts
        Else
            ' The file is made Normal before reading and set back to Hidden afterwards, in both
            ' the try and the finally.
            System.IO.File.SetAttributes(myFilePath, IO.FileAttributes.Normal)
            nLeftLoginAttempts = 0
            nLeftTrialDays = 0
            Try
                ' More than one line counts as tampering. An empty file gives a Nothing line and
                ' is caught by the empty-string test.
                Dim arrLines As Integer = IO.File.ReadAllLines(myFilePath).Length
                If arrLines <= 1 Then
                    Dim objReader As System.IO.StreamReader = System.IO.File.OpenText(myFilePath)
                    Dim s As String = objReader.ReadLine()
                    objReader.Close()
                    objReader.Dispose()

                    If String.IsNullOrEmpty(s) Or String.IsNullOrWhiteSpace(s) Then
                        nLeftLoginAttempts = 0
                        nLeftTrialDays = 0
                        strError = "File manipulation detected."
                    Else
                        Try
                            Dim strText As String = Utilities.Encryption64.Decrypt(s, "TRIAL_FILE_PASSPHRASE")
                            StoredLicenseDetails = strText
                            Dim arrText() As String = strText.Split("_")
                            Dim nDiff As Integer = Math.Abs(DateDiff(DateInterval.Day, CDate(arrText(0).ToString), CDate(Now.ToString("yyyy-MM-dd"))))
                            If CDate(arrText(0).ToString) < Now Then nDiff = 0
                            nLeftTrialDays = nDiff
                            nLeftLoginAttempts = CInt(arrText(1))
                        Catch ex As Exception
                            ' A decryption failure, a missing "_" part or a bad date or number
                            ' leaves both outputs at 0.
                            strError = "File manipulation detected."
                        End Try
                    End If

                Else
                    strError = "File manipulation detected."
                End If
                System.IO.File.SetAttributes(myFilePath, IO.FileAttributes.Hidden)
            Catch
            Finally
                System.IO.File.SetAttributes(myFilePath, IO.FileAttributes.Hidden)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Msg is ignored. The call only makes the update-license window visible when the page renders.
    ''' </summary>
    Public Function ShowConfirmMessage(ByVal Msg As String) As Boolean
        wnd_UpdateLicesnseMessageWindow.Visible = True
        wnd_UpdateLicesnseMessageWindow.VisibleOnLoad = True

        Return True
    End Function

#End Region
    ''' <summary>
    ''' Flags the session with IsExpired before sending the user to AboutUs.aspx.
    ''' </summary>
    Protected Sub Btn_LicenseYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_LicenseYes.Click

        Session("IsExpired") = "11"
        Response.Redirect("AboutUs.aspx")

    End Sub
    ''' <summary>
    ''' Recomputes the whole days since cloud expiry. From 1 to 10 days, it records access and opens
    ''' Main.aspx. Otherwise it logs out. Redirect passes False here because the default ends the
    ''' response with a ThreadAbortException, which the Catch would turn into a logout.
    ''' </summary>
    Protected Sub btn_EvalutionOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_EvalutionOk.Click
        Try

            Dim nMonthDiff As Integer = Math.Abs(DateDiff(DateInterval.Day, CDate(DirectCast(Session("MasterSettings"), Data.Admin.MasterSettings).CloudExpiryDate), CDate(Now.ToString("yyyy-MM-dd"))))

            If nMonthDiff > 0 And nMonthDiff <= 10 Then
                Manage.MasterSettingsManagement.UpdateLastAccessedDateForCloud()
                Response.Redirect("Main.aspx", False)
            Else
                Response.Redirect("LogOut.aspx")
            End If
        Catch ex As Exception
            Response.Redirect("LogOut.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Msg is ignored. The call only makes the grace-period window visible, with the text already
    ''' placed in lbl_Evalution.
    ''' </summary>
    Public Function ShowCloudConfirmMessage(ByVal Msg As Object) As Boolean

        wnd_EvalutionPeriodMessageWindow.Visible = True
        wnd_EvalutionPeriodMessageWindow.VisibleOnLoad = True
    End Function
    ''' <summary>
    ''' Opens the forgot-password popup through a client-side OpenPopUpWindow call.
    ''' </summary>
    Protected Sub lnkForgotPasswprd_Click(sender As Object, e As EventArgs) Handles lnkForgotPasswprd.Click

        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "OpenWin", "<script>OpenPopUpWindow()</script>")

    End Sub

    ''' <summary>
    ''' Fills the client IP, a second-resolution timestamp and the request URL. The caller sets the
    ''' user, operation and description, then saves the entry.
    ''' </summary>
    Private Sub GenerateAuditLog(ByRef objAuditLog As Data.Master.AuditLogs)

        Dim strIPAddress As String = Utilities.CommonFunctions.GetIpAddress()
        objAuditLog.IPAddress = strIPAddress

        objAuditLog.LogDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        objAuditLog.URLDetail = Request.Url.AbsoluteUri.ToString()
    End Sub
End Class
