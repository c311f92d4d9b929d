' Shows a trial-expiry notice and, when the user confirms it, updates a hidden encrypted file in
' the application's base directory that holds a trial end date and a remaining login count.
' Page_Load builds the notice from the first two query-string values. The OK click reads the
' session's MasterSettings and, for the 200-employee setting, calls WriteTrialLicenseFile, which
' first calls ReadTrialLicenseFile to load or create the file. Both file methods share the same
' path, the same plain text format "date_count" and the same passphrase, so they must change
' together. The click ends by marking the session as a trial licence and redirecting to the main
' page.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System
Imports System.IO
Imports System.Web.HttpServerUtility
Imports System.Web.UI.HtmlControls.HtmlGenericControl
Imports System.Web.UI.WebControls.Image
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Utilities

Partial Class Admin_EvalutionPeriod
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' Query-string values are read by position, so the caller must pass the count first
            ' and the type second.
            Dim nLeftTrialDays As String = CType(Request.QueryString(0), String)
            Dim strType As String = CType(Request.QueryString(1), String)
            If strType = "LoginCount" Then
                ' The count is HTML-encoded because it comes straight from the URL into the label.
                lbl_Evalution.Text = "You have " & Server.HtmlEncode(nLeftTrialDays) & " login attempts remaining,before your software expires!"
            Else
                lbl_Evalution.Text = "Evaluation period will be expired in " & Server.HtmlEncode(nLeftTrialDays) & " days."
            End If



            wnd_EvalutionPeriodMessageWindow.Visible = True
            wnd_EvalutionPeriodMessageWindow.VisibleOnLoad = True

        End If
    End Sub


    Protected Sub btn_EvalutionOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_EvalutionOk.Click
        Try
            Dim MasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings = CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings)

            ' Only the 200-employee setting uses up a login attempt; a missing session value
            ' throws here and is swallowed by the Catch below.
            If MasterSettings.LEmployees = 200 Then
                Dim nLeftLoginAttempts As Integer = 0
                Dim nLeftTrialDays As Integer = 0
                Dim strError As String = ""
                WriteTrialLicenseFile(nLeftTrialDays, nLeftLoginAttempts, 200, strError)
                If strError <> "" Then
                    ShowMessage(strError)
                End If
            End If
        Catch ex As Exception

        End Try

        ' This runs whether the update above succeeded or threw.
        CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense = True
        Response.Redirect("~/main.aspx")

    End Sub

    Public Sub ShowMessage(ByVal Msg As String)
        ' Msg is placed inside a single-quoted JavaScript string, so the message text must not
        ' contain a single quote.
        Dim sb As String = "<script language=JavaScript> alert('" & Msg & "'); </script>"
        Me.Page.RegisterStartupScript("regJSval", sb)
    End Sub

    Private Sub WriteTrialLicenseFile(ByRef nLeftTrialDays As Integer, ByRef nLeftLoginAttempts As Integer, ByVal nDefaultLoginAttempts As Integer, ByRef strError As String)
        Dim strFile As String = AppDomain.CurrentDomain.BaseDirectory & "\Random.dat"
        strError = ""
        nLeftLoginAttempts = 0
        nLeftTrialDays = 0
        Dim StoredLicenseDetails As String = ""
        ' Reading first creates the file if it is absent, giving 7 days and so no decrement. It
        ' also fills StoredLicenseDetails with the decrypted date_count text.
        ReadTrialLicenseFile(nLeftTrialDays, nLeftLoginAttempts, nDefaultLoginAttempts, strError, StoredLicenseDetails)
        ' Attempts are used up only outside the 1–7 day window. Example: a stored past date with
        ' count 200 gives 0 days, so the file is rewritten with the same date and 199. At 0 the
        ' count stays 0.
        If nLeftTrialDays <= 0 Or nLeftTrialDays > 7 Then
            If nLeftLoginAttempts > 0 Then
                nLeftLoginAttempts = nLeftLoginAttempts - 1
            Else
                nLeftLoginAttempts = 0
            End If
            Try

                ' If the read failed, StoredLicenseDetails is empty, CDate throws, and the Catch
                ' leaves the file unchanged.
                Dim parts As String() = StoredLicenseDetails.Split("_"c)
                Dim StartDate As Date = CDate(parts(0))
                Dim sData As String = StartDate.ToString("yyyy-MM-dd") & "_" & nLeftLoginAttempts.ToString
                sData = Encryption64.Encrypt(sData, "TRIAL_FILE_PASSPHRASE")
                ' The Hidden attribute is cleared before writing and set again afterwards.
                File.SetAttributes(strFile, IO.FileAttributes.Normal)
                Dim objWriter As StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter(strFile, False)
                objWriter.WriteLine(sData)
                objWriter.Close()
                File.SetAttributes(strFile, IO.FileAttributes.Hidden)

            Catch ex As Exception
            End Try
        Else
            nLeftLoginAttempts = nLeftLoginAttempts

        End If


    End Sub

    Private Sub ReadTrialLicenseFile(ByRef nLeftTrialDays As Integer, ByRef nLeftLoginAttempts As Integer, ByVal nDefaultLoginAttempts As Integer, ByRef strError As String, Optional ByRef StoredLicenseDetails As String = "")
        Dim strFile As String = AppDomain.CurrentDomain.BaseDirectory & "\Random.dat"
        strError = ""
        If Not File.Exists(strFile) Then
            Dim dDate As Date = Now
            ' A new file stores an end date seven days ahead, together with the full attempt
            ' count.
            Dim dStartDate As Date = dDate.AddDays(7)
            Dim sData As String = dStartDate.ToString("yyyy-MM-dd") & "_" & nDefaultLoginAttempts.ToString
            StoredLicenseDetails = sData
            sData = Encryption64.Encrypt(sData, "TRIAL_FILE_PASSPHRASE")
            File.Create(strFile).Dispose()
            Dim objWriter As StreamWriter
            objWriter = My.Computer.FileSystem.OpenTextFileWriter(strFile, False)
            objWriter.WriteLine(sData)
            objWriter.Close()
            File.SetAttributes(strFile, IO.FileAttributes.Hidden)
            nLeftTrialDays = 7
            nLeftLoginAttempts = nDefaultLoginAttempts
        Else
            ' Hidden is removed for reading and set again by the Finally block on every exit path.
            File.SetAttributes(strFile, IO.FileAttributes.Normal)
            ' Zeros are returned if any check below fails. An exception outside the inner Try
            ' returns without setting strError.
            nLeftLoginAttempts = 0
            nLeftTrialDays = 0
            Try
                Dim NumberOfLinestext As Integer = File.ReadAllLines(strFile).Length
                ' A valid file holds exactly one encrypted line; more lines are reported as
                ' tampering.
                If NumberOfLinestext <= 1 Then
                    Dim reader As IO.StreamReader
                    Dim sRead As String
                    reader = IO.File.OpenText(strFile)
                    sRead = reader.ReadLine
                    reader.Close()
                    reader.Dispose()

                    If String.IsNullOrEmpty(sRead) Or String.IsNullOrWhiteSpace(sRead) Then
                        nLeftLoginAttempts = 0
                        nLeftTrialDays = 0
                        strError = "File manipulation detected."
                    Else
                        Try
                            Dim strtext As String = Encryption64.Decrypt(sRead, "TRIAL_FILE_PASSPHRASE")
                            StoredLicenseDetails = strtext
                            Dim parts As String() = strtext.Split("_"c)
                            Dim nLeftDays As Integer = 4, StartDate As Date
                            StartDate = CDate(parts(0).ToString)
                            ' Days left is the absolute DateDiff, in the interval given by casting
                            ' nLeftDays, between the stored end date and today at midnight.
                            Dim dwLeftDays As Integer = CInt(Math.Abs(DateDiff(CType(nLeftDays, DateInterval), StartDate, CDate(Now.ToString("yyyy-MM-dd")))))
                            ' The end date parses to midnight, so once that day has begun it is
                            ' earlier than Now and days left becomes 0. Example: an end date three
                            ' days ahead gives 3, and the end day itself gives 0.
                            If CDate(parts(0).ToString) < Now Then
                                dwLeftDays = 0
                            End If
                            nLeftTrialDays = dwLeftDays
                            ' A missing or non-numeric count throws and is reported as tampering.
                            nLeftLoginAttempts = CInt(parts(1))
                        Catch ex As Exception
                            strError = "File manipulation detected."
                        End Try
                    End If

                Else
                    strError = "File manipulation detected."
                End If
                File.SetAttributes(strFile, IO.FileAttributes.Hidden)
                Return
            Catch ex As Exception
                Return
            Finally
                File.SetAttributes(strFile, IO.FileAttributes.Hidden)
            End Try


        End If

    End Sub


End Class
