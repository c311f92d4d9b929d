Imports System.IO
Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Web.UI

Partial Public Class UploadPhotoToAndroidDevice
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    ''' <summary>
    ''' Reads the whole file into memory and returns it as Base64 text. A missing or locked file
    ''' throws here, and the outer catch in btn_Upload_Click reports it.
    ''' </summary>
    Protected Shared Function GetBase64StringForImage(imgPath As String) As String
        Dim imageBytes As Byte() = System.IO.File.ReadAllBytes(imgPath)
        Dim base64String As String = Convert.ToBase64String(imageBytes)
        Return base64String
    End Function
    ''' <summary>
    ''' Walks every file under the folder in txt_Path, subfolders included. Each image file goes
    ''' through four service calls: employee lookup by device code, device-user link, bio record,
    ''' and face image. The first call that sets objError.Message stops the whole loop, and images
    ''' already processed stay stored.
    ''' </summary>
    Protected Sub btn_Upload_Click(sender As Object, e As EventArgs) Handles btn_Upload.Click
        lbl_Error.Text = ""
        Try
            ' A missing or invalid folder throws here, and the outer catch shows the full
            ' exception text.
            Dim files As String() = Directory.GetFiles(txt_Path.Text, "*.*", SearchOption.AllDirectories)

            Dim counter As Integer = 1
            For Each file As String In files
                ' The extension test ignores case and is anchored at the end, so "A.JPG" passes
                ' and "a.jpg.txt" does not.
                If Regex.IsMatch(file, "\.(jpeg|jpg|png|gif)$", RegexOptions.IgnoreCase) Then

                    Dim photoPath As String = file
                    Dim photoName As String = System.IO.Path.GetFileName(file)
                    ' The device code is the text before the first dot: "1025.jpg" gives "1025",
                    ' and "12.face.png" gives "12".
                    Dim fileNameParts As String() = photoName.Split(".")
                    Dim _deviceCode As String = fileNameParts(0).ToString
                    Dim plateEncodePath As String = ""
                    plateEncodePath = GetBase64StringForImage(photoPath)


                    '****start add *********
                    Dim objError As New ErrorObj
                    Dim infoMessage As String = ""
                    Dim deviceCombination As String = "0"
                    Dim companycode As String = ""
                    Dim sectorcode As String = ""
                    Dim tempBioTemplate = ""
                    Dim imageextension As String = "9"
                    Dim AL_DeviceTimeZone As New ArrayList
                    Dim dv As New DataView
                    Dim obj_employee As New Employee
                    ''start
                    objError = New ErrorObj
                    obj_employee.DeviceCode = _deviceCode
                    ' Removes line feeds, then leading and trailing spaces, from the code taken
                    ' from the file name.
                    obj_employee.DeviceCode = Trim(obj_employee.DeviceCode.Replace(vbLf, ""))

                    obj_employee.EmployeeName = obj_employee.DeviceCode ' employee_name
                    companycode = ""
                    sectorcode = 0
                    obj_employee.DeviceExpiryRule = 0
                    obj_employee.DeviceExpirySartDate = "2000-01-01"
                    obj_employee.DeviceExpiryEndDate = "2025-01-01"

                    Dim _Employee As Integer = 0
                    Dim _errStatus As Integer = CInt(deviceCombination)
                    Dim retValue As Integer = CInt(deviceCombination)
                    Dim sectorName As String = ""
                    Dim _DeviceExpiryRule As Integer = 0
                    '*******Now Insert the data ******
                    Dim deviceCode = obj_employee.DeviceCode
                    Dim deviceType = 1
                    Dim globalPageRequestURL = System.Web.HttpContext.Current.Request.Url.ToString()
                    Dim deviceId = txt_DeviceId.Text
                    ' Looks up the employee by device code with _Employee, objError and retValue
                    ' passed in. The calls that follow use _Employee as the employee id for this
                    ' image.
                    ServiceManagement.getEmployeeIdbyDeviceCodeForWeb("", deviceCode, deviceType, _Employee, objError, retValue, globalPageRequestURL, deviceId,
                                                        0, sectorName, _DeviceExpiryRule)
                    If objError.Message <> "" Then
                        lbl_Error.Text = objError.Message
                        Exit Sub
                    End If

                    objError = New ErrorObj
                    ' sectorcode is a String that was assigned 0, so "0" is passed as the sector.
                    ServiceManagement.InsertToDeviceUsers("", txt_DeviceId.Text, _Employee, sectorcode, objError, System.Web.HttpContext.Current.Request.Url.ToString)
                    If objError.Message <> "" Then
                        lbl_Error.Text = objError.Message
                        Exit Sub
                    End If


                    '***** This all is for Bio T1 or FFT*****
                    Dim ImageString As String = ""
                    Dim intBioData As Integer = 0
                    Dim _deviceType As String = ""
                    objError = New ErrorObj
                    ' Saves the employee's bio record with the expiry rule and dates set above. At
                    ' this point tempBioTemplate is still empty and imageextension is "9".
                    ' Application("GlobalPageRequestURL") must be set, otherwise .ToString throws
                    ' and the outer catch reports it.
                    ServiceManagement.SaveEmployeeBioForWeb("", _Employee, obj_employee.EmployeeName, infoMessage, companycode, sectorcode, AL_DeviceTimeZone,
                                                 tempBioTemplate, imageextension, objError,
                                                Application("GlobalPageRequestURL").ToString, dv, obj_employee.DeviceCode, obj_employee.DeviceExpiryRule.ToString,
                                              obj_employee.DeviceExpirySartDate,
                                              obj_employee.DeviceExpiryEndDate, -1)
                    If objError.Message <> "" Then
                        lbl_Error.Text = objError.Message
                        Exit Sub
                    End If

                    '*****End of T1/FFT*****
                    '*****Also Save the Images in T1 using db call through vb which is function call in sqlAcess *********
                    Dim modelAttendanceObject_UserPhoto As New List(Of BioDataBioTemplate)
                    Dim test As New BioDataBioTemplate
                    objError = New ErrorObj

                    ' _deviceType is a String, so 121 is stored as "121" and later becomes the
                    ' template's BiodataIndex.
                    _deviceType = 121 'if value is 121 then only 1 image is allowed
                    '*****For android image saved in table biodatabiotemplate
                    Try
                        intBioData = 309520
                    Catch ex As Exception
                        intBioData = 309520
                    End Try
                    ' intBioData is 309520, which is not below 700, so the version becomes "10".
                    If intBioData < 700 Then
                        imageextension = "9"
                    Else
                        imageextension = "10"
                    End If

                    ImageString = plateEncodePath
                    Dim encodString As String = ImageString
                    ' The Base64 image text is encrypted with Encryption64 and stored as the face
                    ' template.
                    tempBioTemplate = Encryption64.Encrypt(encodString, "YOUR_ENCRYPTION_KEY")
                    test.Biotype = "Face"
                    test.Version = imageextension
                    test.BiodataIndex = _deviceType
                    test.BiodataTemplate = tempBioTemplate
                    ' The list holds a single face entry, so each image file gives one template
                    ' for its employee.
                    modelAttendanceObject_UserPhoto.Add(test)

                    objError = New ErrorObj

                    Dim fileName As String = ""
                    ServiceManagement.SaveEmployeeAndroidFace("", _Employee, modelAttendanceObject_UserPhoto, objError, System.Web.HttpContext.Current.Request.Url.ToString, dv, obj_employee.DeviceCode)
                    If objError.Message <> "" Then
                        lbl_Error.Text = objError.Message
                        Exit Sub
                    End If
                    ''end 
                    '****end add *****


                    counter = counter + 1
                End If
            Next

            ' Shown only when every image passed all four calls, and also when the folder held no
            ' matching images.
            lbl_Error.Text = "Add to database success!"
        Catch ex As Exception
            lbl_Error.Text = ex.ToString

        End Try



    End Sub
End Class
