' Imports employee photos in bulk from uploaded image files, each named after an employee code.
' Page_Load lets the page run only when the session token matches the cookie token, a user is
' logged in and that user holds the ImportEmployeeBioPhotos permission. On OK,
' ImportEmployeeBioPhoto goes through every posted file and checks its extension and size. It
' shrinks larger images through Compress and stores the Base64 text against the employee found by
' the file name. Each failed file adds a row to a table shown in GridView1, and ShowMessage
' reports the result as a browser alert.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage

Partial Class Utilities_ImportEmployeeBioPhoto
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only the keys are consulted, as a list of allowed extensions compared after lower-casing, so
    ''' "PHOTO.JPG" passes.
    ''' </summary>
    Private Shared ReadOnly ImageMimeDictionary As IDictionary(Of String, String) =
        New Dictionary(Of String, String) From {{".bmp", "image/bmp"},
                                                {".gif", "image/gif"}, {".jpe", "image/jpeg"}, {".jpeg", "image/jpeg"},
                                                {".jpg", "image/jpeg"}, {".png", "image/png"}}

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Lets the browser pick several files in one input; the import loops over every entry of
        ' Request.Files.
        fileup_Employee.Attributes("multiple") = "multiple"

        ' A missing token on either side, or two tokens that differ, sends the user to the logout
        ' page; Response.Redirect with one argument ends the response, so the checks below then do
        ' not run.
        If (Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing) Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        If (Session("LoginUser") Is Nothing) Then
            ' With no logged-in user, the script moves the parent window to the start page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            CheckPermission()
        End If
    End Sub

    Public Sub CheckPermission()
        Dim objUser As Admin.User = CType(Session("LoginUser"), Admin.User)
        Dim perlist As IList = objUser.PermissionNameList

        If (perlist.Contains("ImportEmployeeBioPhotos") = False) Then
            Response.Redirect("~/UserPermissions.aspx")

        End If
    End Sub

    Protected Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
        ImportEmployeeBioPhoto()
    End Sub

    Public Sub ImportEmployeeBioPhoto()
        ' Error report: one row per failed file, holding the code taken from its file name and the
        ' message.
        Dim dt As New DataTable()
        Dim dc_ECode As New DataColumn("EmployeeCode", GetType(String))
        Dim dc_Err As New DataColumn("Error", GetType(String))

        dt.Columns.Add(dc_ECode)
        dt.Columns.Add(dc_Err)

        Dim iCount As Integer

        iCount = 0
        Dim i As Integer

        For i = 0 To Request.Files.Count - 1
            Dim file As HttpPostedFile = Request.Files(i)
            ' Empty entries, such as an unused file input, are skipped and not counted, so iCount
            ' counts only real uploads.
            If (file.ContentLength > 0) Then
                iCount = iCount + 1

                Dim isError As Boolean = False
                Dim outMsg As String = ""

                Dim objEmployee As New Master.Employee
                Dim _file As HttpPostedFile = file

                Try
                    Dim fileName As String = Path.GetFileName(_file.FileName)
                    Dim fileExt As String = Path.GetExtension(fileName)
                    Dim objError As New ErrorObj

                    ' Reset to 0 so that a lookup which finds no employee leaves the id at 0, and
                    ' the file is reported as not existing.
                    objEmployee.EmployeeId = 0
                    ' The file name without its extension is the employee code, so "E1001.jpg"
                    ' looks up "E1001".
                    objEmployee.EmployeeCode = Path.GetFileNameWithoutExtension(fileName)

                    If ImageMimeDictionary.ContainsKey(fileExt.ToLower()) Then
                        'Validate File size
                        Dim fsize As Decimal = Math.Round(_file.ContentLength / 1024, 2)
                        If fsize >= 1000 Then
                            outMsg = "File  size must be less than 1000KB(1MB)."
                            isError = True
                           
                            ' Leaves the Try block at once; control reaches the check after End
                            ' Try, which records the size error.
                            Exit Try
                        End If

                        Dim ImageStream As System.IO.Stream

                        ImageStream = _file.InputStream

                        Dim reader As BinaryReader = New BinaryReader(ImageStream)
                        Dim bArr() As Byte = reader.ReadBytes(ImageStream.Length)

                        ' Files of 50KB or more are re-encoded by Compress, so their stored photo
                        ' is JPEG whatever the uploaded format; smaller files keep their original
                        ' bytes.
                        If fsize >= 50 Then
                            bArr = Compress(bArr)
                        End If

                        Dim bioImage As String = ""
                        bioImage = Convert.ToBase64String(bArr, 0, bArr.Length)
                        EmployeeManagement.getEmployeeIdbyEmployeeCode(objEmployee, objError)
                        If objEmployee.EmployeeId > 0 Then
                            objError = New ErrorObj
                            EmployeeManagement.UpdateEmployeeBioPhoto(objEmployee.EmployeeId, bioImage, objError)
                            If objError.Message <> "" Then
                                outMsg = objError.Message
                                isError = True
                            End If
                        Else
                            outMsg = "Employee not exists."
                            isError = True
                        End If
                    Else
                        outMsg = "Invalid image file"
                        isError = True
                    End If
                Catch ex As Exception
                    outMsg = ex.ToString()
                    isError = True
                End Try
                If isError = True Then
                    dt.Rows.Add(objEmployee.EmployeeCode, outMsg)
                End If
            End If
        Next
        If dt.Rows.Count > 0 Then
            GridView1.DataSource = dt
            GridView1.DataBind()
            btnDisplayError.Style.Add("display", "inline")
        Else
            GridView1.DataSource = Nothing
            GridView1.DataBind()
            btnDisplayError.Style.Add("display", "none")
        End If

        If iCount > 0 Then
            If dt.Rows.Count <= 0 Then
                ShowMessage("Total " & iCount & " Employees Bio Photo Imported Successfully.")
            Else
                ' The \n stays a literal backslash-n in the VB string and becomes a line break
                ' inside the JavaScript alert string.
                ShowMessage("Some Error Occured while import.\nClick on Display Error button")
            End If
        Else
            ShowMessage("No files selected.")
        End If
        iCount = 0
    End Sub
    ''' <summary>
    ''' Decodes the image bytes and saves them again as JPEG at quality 20, or with the default JPEG
    ''' settings when GetEncoder finds no codec.
    ''' </summary>
    Function Compress(ByVal data As Byte()) As Byte()

        Dim jgpEncoder As ImageCodecInfo = GetEncoder(ImageFormat.Jpeg)
        Using mstream As New System.IO.MemoryStream(data)
            Using Output As New System.IO.MemoryStream()
                Using img As Drawing.Image = Drawing.Image.FromStream(mstream)
                If jgpEncoder Is Nothing Then
                    'No matching codec found. Save image in jpg format
                    img.Save(Output, ImageFormat.Jpeg)
                Else
                    'Save image using jpg codec with quality of 20%
                    Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                    Dim myEncoderParameters As New EncoderParameters(1)
                    Dim myEncoderParameter As New EncoderParameter(myEncoder, 20L)
                    myEncoderParameters.Param(0) = myEncoderParameter
                    img.Save(Output, jgpEncoder, myEncoderParameters)
                End If
                End Using
                Return Output.ToArray()
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns the first installed codec whose FormatID equals the format's Guid, or Nothing if
    ''' none matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As System.Drawing.Imaging.ImageFormat) As ImageCodecInfo

        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()
        Dim codec As ImageCodecInfo

        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next codec
        Return Nothing

    End Function
    Sub ShowMessage(ByVal Msg As String)

        ' Registered under a fixed key; RegisterStartupScript ignores a second registration with
        ' the same key, so each request shows at most one alert.
        Dim strmsg As String = "<script language=JavaScript> alert('" & Msg & "'); </script>"
        Page.RegisterStartupScript("regJSval", strmsg)

    End Sub

End Class
