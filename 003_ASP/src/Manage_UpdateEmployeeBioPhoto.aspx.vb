Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Public Partial Class Manage_UpdateEmployeeBioPhoto
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the photo bytes for the current request only; as a plain field it is not kept across
    ''' postbacks.
    ''' </summary>
    Public pic As Byte()
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            btnClearLogo.Visible = False
            EmployeeId.Value = 0
            Try
                ' If a query value is missing, the exception is swallowed; when that happens here,
                ' the label stays empty and the id stays 0, so no photo is loaded.
                lbl_EmployeeName.Text = Server.HtmlEncode(Request.QueryString("EmployeeCode").ToString() & ":" & Request.QueryString("EmployeeName").ToString())
                EmployeeId.Value = Request.QueryString("EmployeeId").ToString()
            Catch ex As Exception
            End Try

            LoadEmployeeBioDetails(EmployeeId.Value)
        End If
    End Sub

    Private Sub LoadEmployeeBioDetails(ByVal EmployeeId As String)
        ' The string id is compared numerically with 0, and id 0 skips the lookup.
        If EmployeeId <> 0 Then
            Dim err As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

            Dim barr As Byte() = Nothing
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioPhotoById(EmployeeId, barr, err)
            If barr IsNot Nothing Then
                pic = barr
                ' An empty stored photo leaves the preview and the clear button unchanged.
                If pic.Length = 0 Then
                    Exit Sub
                End If
                ' The stored bytes are embedded as a base64 data URI, so the image needs no
                ' separate request.
                EmployeeBioPhoto.ImageUrl = "data:image/jpg;base64," & Convert.ToBase64String(pic)
                btnClearLogo.Visible = True
            End If
        End If
    End Sub
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim errObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        pic = Nothing
        If fileUploadImg.HasFile Then

            Try
                ' Decoding first rejects uploads that are not images, since the exception reaches
                ' the catch below.
                Dim imgGraphics As Drawing.Image = Drawing.Image.FromStream(fileUploadImg.PostedFile.InputStream)

                Dim Height As Integer = imgGraphics.Height
                Dim Width As Integer = imgGraphics.Width
                imgGraphics.Dispose()

                ' The size in KB comes from the posted byte count; for example, 51200 bytes gives
                ' 50.00, which gets compressed below, and 1000 KB (1,024,000 bytes) or more is
                ' refused.
                Dim imgSizeInKb As Decimal = Math.Round((CDec(fileUploadImg.PostedFile.ContentLength) / 1024), 2)
                If imgSizeInKb >= 1000 Then
                    lblError.Text = "File size must be less than 1000KB(1MB)."
                    Exit Sub
                End If

                pic = fileUploadImg.FileBytes

                ' The uploaded bytes are decoded and re-encoded as JPEG, so the stored photo is
                ' JPEG whatever format was uploaded.
                Dim m As New MemoryStream(pic, 0, pic.Length)
                m.Write(pic, 0, pic.Length)
                m.Position = 0
                Dim image As Drawing.Image = Drawing.Image.FromStream(m)
                m = New MemoryStream()
                image.Save(m, Imaging.ImageFormat.Jpeg)
                image.Dispose()

                ' The re-encoded stream is copied back into pic, which is resized to the stream
                ' length.
                ReDim pic(m.Length - 1)
                m.Position = 0
                m.Read(pic, 0, m.Length)
                ' The threshold uses the original upload size rather than the re-encoded size, and
                ' only uploads of 50 KB or more get the quality-20 pass in Compress.
                If imgSizeInKb >= 50 Then
                    pic = Compress(pic)

                End If
                EmployeeBioPhoto.ImageUrl = "data:image/jpg;base64," & Convert.ToBase64String(pic)
            Catch ex As Exception
                lblError.Text = "Error occured while uploading employee bio photo"
                Exit Sub
            End Try

            Dim photo As String = ""

            ' The library receives the photo as a base64 string, not raw bytes.
            photo = Convert.ToBase64String(pic, 0, pic.Length)

            eTimeTrackLiteLibrary.Manage.EmployeeManagement.UpdateEmployeeBioPhoto(Me.EmployeeId.Value, photo, errObj)
            If errObj.Message <> "" Then
                lblError.Text = errObj.Message
            Else
                lblError.Text = "Employee bio photo updated Successfully. "
                ' Reloading from storage makes the preview and the clear button reflect what was
                ' saved.
                LoadEmployeeBioDetails(Me.EmployeeId.Value)

            End If

        Else
            lblError.Text = "BioPhoto is mandatory to update."
            Exit Sub
        End If


    End Sub

    Protected Sub btnClearLogo_Click(sender As Object, e As EventArgs) Handles btnClearLogo.Click
        Try
            ' This clears only the on-page preview; this handler does not change the stored photo.
            EmployeeBioPhoto.ImageUrl = Nothing

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Decodes data and re-saves it as JPEG at quality 20 when a codec is found, or with the
    ''' default JPEG save when none is found.
    ''' </summary>
    Public Function Compress(ByVal data() As Byte) As Byte()

        Dim myImageCodecInfo As ImageCodecInfo
        Dim myEncoder As Encoder
        Dim myEncoderParameter As EncoderParameter
        Dim myEncoderParameters As EncoderParameters
        myImageCodecInfo = GetEncoder(ImageFormat.Jpeg)

        Using inStream As New MemoryStream(data)
            Using outStream As New MemoryStream()

                Using myImage As Image = Image.FromStream(inStream)
                If myImageCodecInfo Is Nothing Then
                    myImage.Save(outStream, Imaging.ImageFormat.Jpeg)
                Else
                    myEncoder = System.Drawing.Imaging.Encoder.Quality
                    myEncoderParameters = New EncoderParameters(1)

                    ' Save the image as a JPEG file with a low quality level.
                    myEncoderParameter = New EncoderParameter(myEncoder, 20L)
                    myEncoderParameters.Param(0) = myEncoderParameter
                    myImage.Save(outStream, myImageCodecInfo, myEncoderParameters)

                End If
                End Using

                ' ToArray returns the whole buffer whatever the stream position, so reading after
                ' the image is disposed is fine.
                Return outStream.ToArray()
            End Using
        End Using
    End Function
    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo

        ' Looks up the codec whose FormatID equals the format's GUID among the list from
        ' GetImageDecoders, and returns Nothing when none matches.
        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

        Dim codec As ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next codec
        Return Nothing

    End Function
End Class
