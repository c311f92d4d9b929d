' Lets an operator pick employees and attendance devices, then queues per-device text commands
' that copy each employee's user record, photo and biometric templates onto every selected device.
' Page_Load checks the session token against the AuthToken cookie and fills the filter lists on
' the first request only. It rebinds both grids on every request, so dtUsers and the grid data
' exist before a click handler runs. btn_Upload_Click turns the selected employees into an
' EmployeeId filter, and UploadUsers loops over every employee-device pair, choosing an
' ExecuteDeviceCommands_* method by the device's FaceDeviceType and the checkboxes. Each of those
' methods builds one command, queues it through DeviceManagement.AddDeviceCommand and, for a
' device whose MasterId is "1", queues it again for each slave.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Imports Microsoft.Reporting.WebForms
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary

Partial Class Manage_UploadUsersToMultipleDevice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Projection of the employee grid onto the export columns. PopulateDatagrid rebuilds it, and
    ''' Page_Load calls that on every request, so btnExportToExcel_Click always sees the rows for
    ''' the current filters.
    ''' </summary>
    Private dtUsers As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A request passes only when the session token and the AuthToken cookie both exist and
        ' their values match. A missing value or a mismatch redirects to the logout page.
        If Not Session("AuthToken") Is Nothing AndAlso Not Request.Cookies("AuthToken") Is Nothing Then
            If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' When the session holds no LoginUser, Page_Load binds nothing and returns early.
        If Not Session("LoginUser") Is Nothing Then

            ' LoadStatus must run before PopulateDatagrid, because PopulateDatagrid reads
            ' drp_FilterStatus.SelectedItem.Text, which would be Nothing on an empty list.
            ' Likewise the location list is filled before the device grid reads it.
            If Not Page.IsPostBack = True Then
                LoadStatus()
                LoadFilterLocation()
                CheckPermission()
            End If
            ' Both grids are rebound on postbacks too, so the handlers that run after Page_Load
            ' work against data built from the current dropdown and checkbox values.
            PopulateDatagrid()
            PopulateDeviceDatagrid()
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Status filter with three fixed entries. "All" disables status filtering in PopulateDatagrid;
    ''' the other two are compared with the employee Status column.
    ''' </summary>
    Private Sub LoadStatus()
        Dim status As String()
        status = {"All", "Working", "Resigned"}
        drp_FilterStatus.DataSource = status
        drp_FilterStatus.DataBind()
    End Sub

    ''' <summary>
    ''' A location change only refreshes the device list; the employee grid is untouched.
    ''' </summary>
    Protected Sub drp_FilterLocation_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drp_FilterLocation.SelectedIndexChanged
        PopulateDeviceDatagrid()
    End Sub

    ''' <summary>
    ''' Sends a login whose PermissionNameList lacks "DeviceManagement" to the permissions page. It
    ''' casts Session("LoginUser") without a check, so it relies on Page_Load having confirmed that
    ''' value exists.
    ''' </summary>
    Public Sub CheckPermission()
        Dim oUser As eTimeTrackLiteLibrary.Data.Admin.User
        oUser = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User)
        If Not oUser.PermissionNameList.Contains("DeviceManagement") Then
            Response.Redirect("~/UserPermissions.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Loads employees through EmployeeManagement using the login's CompanyIdList and
    ''' AccessInvisible values, the status filter and the bio-details checkbox. It renames the
    ''' upper-case columns, adds a Base64 photo column when DBTypeCode is "123", binds Dg_Employees
    ''' and rebuilds dtUsers for the export.
    ''' </summary>
    Private Sub PopulateDatagrid()


        Dim dv As New DataView
        Dim dv1 As New DataView
        Dim oErrorObj As New ErrorObj
        Dim Filterexpression As String = ""
        dtUsers = New DataTable()
        Dim dt As New DataTable

        ' Export columns, in output order. Every name must exist in the view, because
        ' DataView.ToTable throws for a column it cannot find, so these must stay in step with the
        ' renames below.
        Dim columns() As String = {"EmployeeCodeInDevice", "EmployeeCode", "EmployeeName", "CompanySName", "DepartmentSName", "Location", "EmployeeDeviceGroup", "EmployeeRFIDNumber", "EmployeeDevicePassword", "FPCount", "PalmCount", "FaceCount", "AIFaceCount"}

        ' EmployeeId>0 is a base condition, so the status clause can be appended with " and ". For
        ' example, Working gives " EmployeeId>0  and Status='Working' ". Single quotes in the
        ' value are doubled so the literal stays well formed.
        Filterexpression = " EmployeeId>0 "
        If drp_FilterStatus.SelectedItem.Text <> "All" Then
            Filterexpression = Filterexpression & " and Status='" & drp_FilterStatus.SelectedValue.Replace("'", "''") & "' "
        End If

        Dim chkboxstatus As Boolean = Chk_ListEmpWithBioDetails.Checked
        ' The library fills dv in place; the last three arguments ("All" and " asc") are passed
        ' through unchanged.
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioDetailsWithFilterExperession(dv, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, Filterexpression, oErrorObj, chkboxstatus, "All", " asc")
        ' The query returns these columns in upper case, and they are renamed to the mixed-case
        ' names the grid, the export list and UploadUsers read (for example EmployeeId and
        ' DeviceExpiryRule). A name that is missing makes Columns(...) return Nothing, so the
        ' rename line throws.
        dv.Table.Columns("PALMCOUNT").ColumnName = "PalmCount"
        dv.Table.Columns("FACECOUNT").ColumnName = "FaceCount"
        dv.Table.Columns("AIFACECOUNT").ColumnName = "AIFaceCount"
        dv.Table.Columns("BIOPHOTO1").ColumnName = "BIOPhoto1"
        dv.Table.Columns("DEVICEEXPIRYRULE").ColumnName = "DeviceExpiryRule"
        dv.Table.Columns("DEVICEEXPIRYSTARTDATE").ColumnName = "DeviceExpiryStartDate"
        dv.Table.Columns("DEVICEEXPIRYENDDATE").ColumnName = "DeviceExpiryEndDate"
        dv.Table.Columns("LOCATION").ColumnName = "Location"
        dv.Table.Columns("EMPLOYEEID").ColumnName = "EmployeeId"
        ' ToTable copies the view into a new table, so the extra column can be added without
        ' touching the table the query returned.
        dt = dv.ToTable
        ' BIOPhoto2 holds the Base64 text of BIOPhotoPic. It is filled only when DBTypeCode is
        ' "123"; otherwise it stays DBNull and UploadUsers reads BIOPhoto1 instead.
        dt.Columns.Add("BIOPhoto2", GetType(String))
        If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
            Dim val As Integer = 0
            Dim strBase64 As String = ""
            ' Each row is converted on its own. A row whose BIOPhotoPic is DBNull or not a byte
            ' array fails the DirectCast and gets "", which UploadUsers treats as having no photo.
            ' For example, the bytes 01 02 03 become "AQID".
            While val < dt.Rows.Count
                Try
                    Dim bytes As [Byte]() = Nothing
                    bytes = DirectCast(dt.Rows(val)("BIOPhotoPic"), [Byte]())
                    strBase64 = Convert.ToBase64String(bytes)
                    dt.Rows(val)("BIOPhoto2") = strBase64
                Catch ex As Exception
                    dt.Rows(val)("BIOPhoto2") = ""
                End Try
                val += 1
            End While
        End If
        ' The grid binds to the widened table, so its selected records carry BIOPhoto2 next to the
        ' original columns.
        dv1 = dt.DefaultView
        Dg_Employees.DataSource = dv1
        Dg_Employees.DataBind()
        ' With distinct set to False, ToTable keeps duplicate rows and keeps only the export
        ' columns, in the order of the columns array.
        dtUsers = dv1.ToTable(False, columns)

        ' dv and dt hold the same rows, so this count decides whether there is anything to export.
        If dv.Count > 0 Then
            btnExportToExcel.Visible = True
        Else
            btnExportToExcel.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Lists devices of the selected FaceDeviceType and, unless the location is "All", of the
    ''' selected DeviceLocation as well. For example, location North with type MUAI gives "
    ''' DeviceLocation='North' AND FaceDeviceType='MUAI'". "DeviceSName" is passed through to
    ''' GetDeviceDetails.
    ''' </summary>
    Public Sub PopulateDeviceDatagrid()

        Dim dv As New DataView
        Dim oErrorObj As New ErrorObj
        Dim Filterexpression As String = ""
        If drp_FilterLocation.Text <> "All" Then
            Filterexpression = " DeviceLocation='" & drp_FilterLocation.Text.Replace("'", "''") & "'"
            Filterexpression = Filterexpression & " AND FaceDeviceType='" & drp_FilterDeviceType.Text.Replace("'", "''") & "'"
        Else
            Filterexpression = " FaceDeviceType='" & drp_FilterDeviceType.Text.Replace("'", "''") & "'"
        End If

        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceDetails(dv, oErrorObj, "DeviceSName", Filterexpression)
        ' The table can be Nothing after a failed lookup. Otherwise the columns are renamed to the
        ' names UploadUsers reads (DeviceId, FaceDeviceType). The grid is bound only when no error
        ' message was set; on error it is left as it was.
        If Not dv.Table Is Nothing Then
            dv.Table.Columns("LASTPING").ColumnName = "LastPing"
            dv.Table.Columns("DEVICEID").ColumnName = "DeviceId"
            dv.Table.Columns("FACEDEVICETYPE").ColumnName = "FaceDeviceType"
            If oErrorObj.Message <> "" Then
            Else
                grid_Devices.DataSource = dv
                grid_Devices.DataBind()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs on the first request only. It inserts "All" at index 0 and then appends each location
    ''' from GetLocationlist. If the lookup reports an error, no items are added, not even "All".
    ''' </summary>
    Public Sub LoadFilterLocation()
        Dim oErrorObj As New ErrorObj
        Dim arrLocation As New ArrayList()
        Manage.DeviceManagement.GetLocationlist(arrLocation, oErrorObj)
        If oErrorObj.Message = "" Then
            drp_FilterLocation.Items.Insert(0, "All")
            For Each arr As String In arrLocation
                drp_FilterLocation.Items.Add(arr)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Has no Handles clause; whatever event calls it only refreshes the device grid.
    ''' </summary>
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As EventArgs)
        PopulateDeviceDatagrid()
    End Sub
    ''' <summary>
    ''' Joins the selected employees' EmployeeId values into an IN list. For example, ids 4, 9 and
    ''' 12 give " EmployeeId in (4,9,12)". The trailing comma is removed at its last index before
    ''' the list is wrapped.
    ''' </summary>
    Protected Sub btn_Upload_Click(sender As Object, e As EventArgs) Handles btn_Upload.Click
        Dim count As Integer = 0
        Dim CoutnOfSelectedEmployee As Integer = 0
        Dim FilterExpression As String = ""
        If Not Dg_Employees.SelectedRecords Is Nothing Then
            For Each dr As Hashtable In Dg_Employees.SelectedRecords
                FilterExpression = FilterExpression & dr("EmployeeId").ToString & ","
                CoutnOfSelectedEmployee += 1
            Next
            If FilterExpression <> "" Then
                FilterExpression = FilterExpression.Remove(FilterExpression.LastIndexOf(","))
                FilterExpression = " EmployeeId in (" & FilterExpression & ")"
                ' A BioType clause is added for the first matching checkbox, so fingerprint takes
                ' precedence over palm when both are checked.
                If chk_FingerPrints.Checked = True Then
                    FilterExpression = FilterExpression & " and BioType = 'Fingerprint'"
                ElseIf chk_Palms.Checked = True Then
                    FilterExpression = FilterExpression & " and BioType = 'Palm'"
                ElseIf chk_Palms.Checked = True Then
                    FilterExpression = FilterExpression & " and BioType = 'Face'"
                End If
            End If
            UploadUsers(FilterExpression)
        End If
        ' The count stays zero when SelectedRecords is Nothing or empty, and the selection prompt
        ' is then shown.
        If CoutnOfSelectedEmployee = 0 Then
            ShowMessage("Please select any employee to upload")
        End If
    End Sub

    ''' <summary>
    ''' Queues commands for every pair of a selected employee and a selected device. Biometric rows
    ''' for all selected employees are loaded once, and each branch narrows them per employee with
    ''' RowFilter. For 2 employees and 3 devices the device branch runs 6 times.
    ''' </summary>
    Sub UploadUsers(ByVal FilterExpression As String)
        Dim dv As New DataView
        Dim oErrorObj As New ErrorObj
        Dim ExistingCount As Integer = 0
        Dim count As Integer = 0
        Dim CountOfSelectedDevices As Integer = 0
        Dim UploadedCount As Integer = 0
        Dim dt_bioFinger As New DataTable
        ' Biometric rows are fetched only when a biometric box is checked. Otherwise dv stays a
        ' DataView with no Table, and the later steps test dv.Table or chk_Face before using it.
        If chk_FingerPrints.Checked = True Or chk_Palms.Checked = True Or chk_Face.Checked = True Then
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeBioWithFilterExperession(dv, FilterExpression, oErrorObj)
            dt_bioFinger = New DataTable
            dt_bioFinger = dv.ToTable
        End If

        Dim fingerCount As Integer = 0
        Dim palmCount As Integer = 0
        Dim faceCount As Integer = 0
        If Not Dg_Employees.SelectedRecords Is Nothing Then
            While count < Dg_Employees.SelectedRecords.Count
                Dim dr As Hashtable = Dg_Employees.SelectedRecords(count)
                Dim UserPin As String = ""
                Dim UserName As String = ""
                Dim passwordforUserPin As String = ""
                Dim deviceGroup As String = ""
                ' Starts as "0" and is passed as the Privilege argument, which becomes Pri= in the
                ' DATA USER command. It takes the record's C7 entry when that cast succeeds; a
                ' failing cast leaves "0".
                Dim UserPicAsBase64 As String = "0"
                Dim UserPicAsBytes As String = ""
                Dim card As String = ""
                Dim FacialInforFid0 As String = ""
                Dim DeviceExpiryRule As String = ""
                Dim DeviceExpiryStartDate As String = ""
                Dim DeviceExpiryEndDate As String = ""

                ' Values are read from the selected record's Hashtable by column name. A DBNull in
                ' any of these uncaught casts throws out of the loop.
                UserPin = CType(dr("EmployeeCodeInDevice"), String)
                UserName = CType(dr("EmployeeName"), String)
                passwordforUserPin = CType(dr("DevicePassword"), String)
                ' The group comes from the page, so every employee in this run gets the same Grp=
                ' value.
                deviceGroup = drp_ToGroup.Text
                card = CType(dr("EmployeeRFIDNumber"), String)
                Dim employeeId As Integer = CType(dr("EmployeeId"), Integer)

                DeviceExpiryRule = CType(dr("DeviceExpiryRule"), String)
                DeviceExpiryStartDate = CType(dr("DeviceExpiryStartDate"), String)
                DeviceExpiryEndDate = CType(dr("DeviceExpiryEndDate"), String)
                Try
                    UserPicAsBase64 = CType(dr("C7"), String)
                Catch ex As Exception

                End Try

                ' An unchecked option blanks the value, so the command carries an empty Passwd= or
                ' Card= field.
                If chk_Password.Checked = False Then
                    passwordforUserPin = ""
                End If
                If chk_Card.Checked = False Then
                    card = ""
                End If

                ' Follows the same DBTypeCode split as PopulateDatagrid: BIOPhoto2 is the Base64
                ' column built there, and BIOPhoto1 is the column as the query returned it.
                If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                    UserPicAsBytes = CType(dr("BIOPhoto2"), String)
                    FacialInforFid0 = UserPicAsBytes.Trim
                Else
                    UserPicAsBytes = CType(dr("BIOPhoto1"), String)
                    FacialInforFid0 = UserPicAsBytes.Trim
                End If

                ' Every selected device receives this employee's commands. The keys read here are
                ' the column names renamed in PopulateDeviceDatagrid.
                If Not grid_Devices.SelectedRecords Is Nothing Then
                    Dim selectedDeviceSerialNumber As String = ""
                    Dim selectedDeviceFaceDevice As String = ""
                    Dim selectedDeviceMasterId As String = ""
                    Dim selectedDeviceID As String = ""
                    For Each drLocation As Hashtable In grid_Devices.SelectedRecords
                        selectedDeviceSerialNumber = drLocation("SerialNumber").ToString()
                        selectedDeviceFaceDevice = drLocation("FaceDeviceType").ToString()
                        selectedDeviceID = drLocation("DeviceId").ToString()

                        selectedDeviceMasterId = drLocation("MasterId").ToString()
                        ' A MUAI device gets a single ADDUSER command. Its face data is this
                        ' employee's row with BioType Face and BioId 121, taken only when Face is
                        ' checked and rows were loaded. Select(...).CopyToDataTable throws when
                        ' nothing matches, and the catch then leaves an empty table, so the
                        ' command goes out without face data.
                        If selectedDeviceFaceDevice = "MUAI" Then
                            Dim datatabletoSend As DataTable = New DataTable
                            Dim datatabletoSend_source As DataTable = New DataTable
                            Try
                                If chk_Face.Checked = True Then
                                    If dv.Count > 0 Then
                                        datatabletoSend_source = dv.ToTable
                                        datatabletoSend = datatabletoSend_source.Select("EmployeeId=" & employeeId & " and BioType='Face' and BioId=121 ").CopyToDataTable()
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ExecuteDeviceCommands_AddUserToMAIDevice(Trim(UserPin), Trim(UserName), card, selectedDeviceSerialNumber, Trim(selectedDeviceMasterId), Trim(selectedDeviceID), datatabletoSend)
                            datatabletoSend_source.Dispose()
                            datatabletoSend.Dispose()
                        Else
                            ' Other device types get their commands queued in this order: user
                            ' record, then photo if chosen, then templates.
                            ExecuteDeviceCommands_AddUser(Trim(UserPin), Trim(UserName), Trim(UserPicAsBase64), Trim(passwordforUserPin), Trim(card), Trim(deviceGroup), selectedDeviceSerialNumber, Trim(selectedDeviceMasterId), Trim(selectedDeviceID), Trim(DeviceExpiryRule), Trim(DeviceExpiryStartDate), Trim(DeviceExpiryEndDate))

                            ' The photo goes out only when the box is checked and the photo text
                            ' is not empty after trimming.
                            If chk_UserPic.Checked = True Then
                                If FacialInforFid0 <> "" Then
                                    ExecuteDeviceCommands_AddUserPic(Trim(UserPin), FacialInforFid0, selectedDeviceSerialNumber, Trim(selectedDeviceMasterId), Trim(selectedDeviceID))
                                End If
                            End If

                            ' dv.Table is Nothing when no biometric box was checked, which skips
                            ' every template upload. Setting RowFilter on the shared dv replaces
                            ' the previous employee's filter, so each pass sees only the current
                            ' employee's rows of one BioType.
                            If Not dv.Table Is Nothing Then

                                ' Only one template kind is sent per run: fingerprint takes
                                ' precedence over palm, and palm over face.
                                If chk_FingerPrints.Checked = True Then

                                    dv.RowFilter = " EmployeeId=" & employeeId & " and BioType='Fingerprint' "

                                    For Each drv As DataRowView In dv
                                        Dim FID As String = ""
                                        Dim FingerprintBio As String = ""
                                        Dim fingerprintVersion As String = ""
                                        ' BioId becomes the finger number and BioVersion the major
                                        ' version. Each row yields its own command, so three
                                        ' stored fingers give three commands per device.
                                        FID = CType(drv("BioId"), String)
                                        FingerprintBio = CType(drv("Bio"), String)
                                        fingerprintVersion = CType(drv("BioVersion"), String)

                                        ExecuteDeviceCommands_AddUserFingerPrint(Trim(UserPin), FID, FingerprintBio, selectedDeviceSerialNumber, Trim(selectedDeviceMasterId), Trim(selectedDeviceID), fingerprintVersion, selectedDeviceFaceDevice)
                                    Next

                                ElseIf chk_Palms.Checked = True Then
                                    dv.RowFilter = " EmployeeId=" & employeeId & " and BioType='Palm' "
                                    For Each drv As DataRowView In dv
                                        Dim PalmID As String = ""
                                        Dim PalmBio As String = ""
                                        Dim PalmVersion As String = ""
                                        PalmID = CType(drv("BioId"), String)
                                        PalmBio = CType(drv("Bio"), String)
                                        PalmVersion = CType(drv("BioVersion"), String)

                                        ExecuteDeviceCommands_AddUserPalm(Trim(UserPin), PalmID, PalmBio, PalmVersion, selectedDeviceSerialNumber, Trim(selectedDeviceMasterId), Trim(selectedDeviceID))
                                    Next
                                ElseIf chk_Face.Checked = True Then
                                    ' Rows are sorted by BioId. A row with BioId 122 is sent as
                                    ' stored; any other row is decrypted with
                                    ' Encryption64.Decrypt, from FaceBio1 joined with FaceBio2
                                    ' when DBTypeCode is "123" and from Bio otherwise.
                                    ' foundAIBioDataRows is always False here, so the FaceTMP skip
                                    ' in ExecuteDeviceCommands_AddUserFace never applies to these
                                    ' calls.
                                    Dim Face As String
                                    Dim foundAIBioDataRows As Boolean = False
                                    foundAIBioDataRows = False

                                    dv.RowFilter = " EmployeeId=" & employeeId & " and BioType='Face' "
                                    dv.Sort = "BioId"
                                    For Each drv As DataRowView In dv
                                        If drv("BioId").ToString <> "122" Then
                                            Dim bio1 As String = ""
                                            Dim bio2 As String = ""
                                            Dim bioFull As String = ""
                                            ' If either FaceBio column is missing or DBNull, the
                                            ' catch leaves bioFull empty, and Decrypt then
                                            ' receives "".
                                            Try
                                                bio1 = CType(drv("FaceBio1"), String)
                                                bio2 = CType(drv("FaceBio2"), String)
                                                bioFull = bio1 & bio2
                                            Catch ex As Exception

                                            End Try
                                            If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                                                Face = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(bioFull, "YOUR_ENCRYPTION_KEY")
                                            Else
                                                Face = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(CType(drv("Bio"), String), "YOUR_ENCRYPTION_KEY")
                                            End If


                                        Else
                                            Face = CType(drv("Bio"), String)
                                        End If

                                        Dim faceid As String = ""
                                        Dim Bio_long As String = ""
                                        Dim Version As String = ""
                                        faceid = CType(drv("BioId"), String)
                                        Version = CType(drv("BioVersion"), String)
                                        Bio_long = Face
                                        ' Inside this call, FID 121 becomes a BIOPHOTO command and
                                        ' any other id becomes a DATA UPDATE FACE command, each
                                        ' sent only to the matching device types.
                                        ExecuteDeviceCommands_AddUserFace(Trim(UserPin), faceid, Face, selectedDeviceSerialNumber, selectedDeviceFaceDevice, Trim(selectedDeviceMasterId), Trim(selectedDeviceID), foundAIBioDataRows, Version)
                                    Next
                                End If
                            End If
                        End If
                        ' Counted once per employee-device pair, so 2 employees and 3 devices give
                        ' 6. Only zero versus non-zero is used below.
                        CountOfSelectedDevices += 1
                    Next
                End If
                count += 1
            End While
            If CountOfSelectedDevices = 0 Then
                ShowMessage("Please select any device to upload")
            Else
                ShowMessage("Command Added Successfully.")
            End If
        End If
    End Sub
    Protected Sub Chk_ListEmpWithBioDetails_CheckedChanged(sender As Object, e As EventArgs) Handles Chk_ListEmpWithBioDetails.CheckedChanged
        PopulateDatagrid()
    End Sub

    ''' <summary>
    ''' JavaScriptStringEncode escapes quotes and line breaks so the text cannot end the alert
    ''' string early. The script is registered under the fixed key "regJSval", and the page emits
    ''' one script per key, so only the first message registered in a request appears.
    ''' </summary>
    Public Sub ShowMessage(ByVal Msg As String)
        Dim strScriptMsg As String = "<script language=JavaScript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(Msg) & "'); </script>"
        Page.RegisterStartupScript("regJSval", strScriptMsg)
    End Sub
    ''' <summary>
    ''' Queues a DATA UPDATE USERPIC command whose SIZE is the length of the photo text; a
    ''' 4000-character string gives SIZE=4000. When DBTypeCode is "123", the content is stored in
    ''' DeviceFaceBio with id "121" and the line ends at Content=. Otherwise the content is inlined
    ''' and followed by a line feed.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserPic(ByVal UserPin As String, BioPhotoContent As String, ByVal SerialNumber As String, ByVal MasterId As String, ByVal DeviceId As String)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim arrLocation As String = ""
        If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
            oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE USERPIC" & " PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & "" & vbTab & "SIZE=" & BioPhotoContent.Length.ToString() & vbTab & "Content="
            oDeviceCommand.DeviceFaceBio = BioPhotoContent
            oDeviceCommand.DeviceFaceBioId = "121"
        Else
            oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE USERPIC" & " PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & "" & vbTab & "SIZE=" & BioPhotoContent.Length.ToString() & vbTab & "Content=" & BioPhotoContent & vbLf
        End If
        oDeviceCommand.Type = "Add User Pic"
        ' A fixed 1900-01-01 and the current minute are passed to AddDeviceCommand as its two time
        ' values.
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then
            ' Nothing is queued when the serial number is empty. If the master's command is
            ' accepted and MasterId is "1", the same command object is queued for each serial
            ' number from GetSlaveDeviceListByMaster.
            oDeviceCommand.Title = oDeviceCommand.Type & " " & UserPin
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
            If oErrorObj.Message <> "" Then
                ShowMessage(oErrorObj.Message)
            Else
                If MasterId = "1" Then
                    Dim dv As New DataView
                    Dim ParentSerialNumber As String = ""
                    oErrorObj = New ErrorObj
                    Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                    For Each drv As DataRowView In dv
                        Dim childSerialNumber = CType(drv("SerialNumber"), String)
                        Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a tab-separated DATA USER line with PIN, name, Pri from the Privilege argument,
    ''' password, card, group and Verify from ddl_Verification. The expiry fields and a closing line
    ''' feed follow, and the line is queued for the device and, for a master, its slaves.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal UserName As String, ByVal Privilege As String, ByVal Password As String, ByVal Card As String, ByVal UserGroup As String, ByVal SerialNumber As String, ByVal MasterId As String, ByVal DeviceId As String, ByVal DeviceExpiryRule As String, ByVal DeviceExpiryStartDate As String, ByVal DeviceExpiryEndDate As String)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim hex As String = ""

        ' The pattern is unanchored, so it matches any card containing at least one letter or
        ' digit. Both "12345" and "A1" are sent unchanged; ConvertToHex is reached only for text
        ' with no letter or digit.
        If Card <> "" Then
            If System.Text.RegularExpressions.Regex.IsMatch(Card, "[a-zA-Z0-9]") = True Then
                hex = Card
            Else
                eTimeTrackLiteLibrary.Utilities.CommonFunctions.ConvertToHex(CInt(Card), hex)
            End If
        End If

        oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA USER" & " PIN=" & UserPin & vbTab & "Name=" & UserName & vbTab & "Pri=" & Privilege & vbTab & "Passwd=" & Password & vbTab & "Card=" & hex & vbTab & "Grp=" & UserGroup & vbTab & "Verify=" & ddl_Verification.SelectedValue
        Try

            ' Rule "0" sends just Expires=0. Any other rule adds StartDatetime and EndDatetime as
            ' yyyy-MM-dd. If either date fails CDate, the catch leaves the command with no Expires
            ' field at all.
            If DeviceExpiryRule <> "0" Then
                oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & vbTab & "Expires=" & DeviceExpiryRule & vbTab & "StartDatetime=" & CDate(DeviceExpiryStartDate).ToString("yyyy-MM-dd") & vbTab & "EndDatetime=" & CDate(DeviceExpiryEndDate).ToString("yyyy-MM-dd")
            Else
                oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & vbTab & "Expires=" & DeviceExpiryRule
            End If
        Catch ex As Exception

        End Try



        ' The line feed closes the command line.
        oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & vbLf

        oDeviceCommand.Type = "Add User"
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then
            oDeviceCommand.Title = oDeviceCommand.Type & " " & UserPin
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
            If oErrorObj.Message <> "" Then
                ShowMessage(oErrorObj.Message)
            Else
                If MasterId = "1" Then  'To execute the commnad on all the slaves of the master
                    Dim dv As New DataView
                    Dim ParentSerialNumber As String = ""
                    oErrorObj = New ErrorObj
                    Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                    For Each drv As DataRowView In dv
                        Dim childSerialNumber = CType(drv("SerialNumber"), String)
                        Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prepares two forms of the same template. CommandAux is a DATA UPDATE BIODATA line with
    ''' Type=1 and ".0" removed from the version, so "10.0" gives MajorVer=10; it is used for
    ''' devices of type "Android". CommandNew is a DATA FP line whose Size is the template text
    ''' length, used for every other device.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFingerPrint(ByVal UserPin As String, ByVal FID As String, ByVal FingerPrint As String, ByVal SerialNumber As String, ByVal MasterId As String, ByVal DeviceId As String, ByVal Version As String, ByVal DeviceFaceType As String)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim len As Integer = FingerPrint.Length
        Dim CommandAux As String = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE BIODATA" & " Pin=" & UserPin & vbTab & "No=" & FID & vbTab & "Index" & "=0" & vbTab & "Valid" & "=1" & vbTab & "Duress" & "=0" & vbTab & "Type=" & "1" & vbTab & "MajorVer=" & Version.Replace(".0", "") & vbTab & "MinorVer=0" & vbTab & "Format=" & "0" & vbTab & "Tmp=" & FingerPrint & vbLf
        Dim CommandNew As String = "C" & ":" & "UniqueId" & ":" & "DATA FP" & " PIN=" & UserPin & vbTab & "FID=" & FID & vbTab & "Valid" & "=1" & vbTab & "Size=" & len.ToString() & vbTab & "TMP=" & FingerPrint & vbLf

        oDeviceCommand.DeviceCommand = CommandNew

        oDeviceCommand.Type = "Add User Fingerprint"
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then
            oDeviceCommand.DeviceCommand = CommandNew
            If DeviceFaceType = "Android" Then
                oDeviceCommand.DeviceCommand = CommandAux
            End If
            oDeviceCommand.Title = "Add User " & UserPin & " Fingerprint " & FID
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
            If oErrorObj.Message <> "" Then
                ShowMessage(oErrorObj.Message)
            Else
                If MasterId = "1" Then  'To execute the commnad on all the slaves of the master
                    Dim dv As New DataView
                    Dim ParentSerialNumber As String = ""
                    oErrorObj = New ErrorObj
                    Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                    For Each drv As DataRowView In dv
                        ' Each slave is matched on its own FaceDeviceType. DeviceCommand is reset
                        ' to CommandNew first because the same object is reused across iterations;
                        ' without the reset, an Android slave's line would carry over to the
                        ' slaves after it.
                        oDeviceCommand.DeviceCommand = CommandNew
                        If drv("FaceDeviceType") = "Android" Then
                            oDeviceCommand.DeviceCommand = CommandAux
                        End If
                        Dim childSerialNumber = CType(drv("SerialNumber"), String)
                        Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' FID 121 becomes a DATA UPDATE BIOPHOTO command for "Android" or "FaceTMP" devices, with the
    ''' face text also stored in DeviceFaceBio. Any other FID becomes a DATA UPDATE FACE command for
    ''' devices whose type contains neither name. DeviceFaceBioId stays "0" unless the 121 path sets
    ''' it.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFace(ByVal UserPin As String, ByVal FID As String, ByVal Face As String, ByVal SerialNumber As String, ByVal DeviceFaceType As String, ByVal MasterId As String, ByVal DeviceId As String, ByVal foundAIBioDataRows As Boolean, ByVal Version As String)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        oDeviceCommand.DeviceFaceBioId = "0"
        oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE FACE" & " PIN=" & UserPin & vbTab & "FID=" & FID & vbTab & "SIZE=1648" & vbTab & "Valid" & "=1" & vbTab & "TMP=" & Face & vbLf

        oDeviceCommand.Type = "Add User Face"
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then
            ' Nothing is queued for an FID of 121 on a device of another type, or for any other
            ' FID on a device whose type contains Android or FaceTMP. A type such as "Android2"
            ' therefore matches neither path.
            If FID = "121" Then
                If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                    oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE BIOPHOTO" & " PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "Type=2" & vbTab & "SIZE=309520" & vbTab & "Content="
                Else
                    oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE BIOPHOTO" & " PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "Type=2" & vbTab & "SIZE=309520" & vbTab & "Content=" & Face & vbLf
                End If
                If DeviceFaceType = "Android" Or DeviceFaceType = "FaceTMP" Then
                    oDeviceCommand.Title = "Add User " & UserPin & " Face " & FID
                    oDeviceCommand.DeviceFaceBio = Face
                    oDeviceCommand.DeviceFaceBioId = "121"
                    ' FaceTMP devices are skipped when foundAIBioDataRows is True, and the slaves
                    ' below follow the same rule.
                    If DeviceFaceType = "FaceTMP" And foundAIBioDataRows = True Then
                    Else
                        Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                    End If
                    If oErrorObj.Message <> "" Then
                        ShowMessage(oErrorObj.Message)
                    Else
                        If MasterId = "1" Then  'To execute the commnad on all the slaves of the master
                            Dim dv As New DataView
                            Dim ParentSerialNumber As String = ""
                            oErrorObj = New ErrorObj
                            Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                            For Each drv As DataRowView In dv
                                Dim childSerialNumber = CType(drv("SerialNumber"), String)
                                If drv("FaceDeviceType") = "Android" Or drv("FaceDeviceType") = "FaceTMP" Then
                                    If drv("FaceDeviceType") = "FaceTMP" And foundAIBioDataRows Then
                                        Continue For
                                    End If
                                    Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                                End If
                            Next
                        End If
                    End If

                End If
            ElseIf DeviceFaceType.Contains("Android") = False AndAlso DeviceFaceType.Contains("FaceTMP") = False Then

                oDeviceCommand.Title = "Add User " & UserPin & " Face " & FID
                Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                If oErrorObj.Message <> "" Then
                    ShowMessage(oErrorObj.Message)
                Else
                    If MasterId = "1" Then  'To execute the commnad on all the slaves of the master
                        Dim dv As New DataView
                        Dim ParentSerialNumber As String = ""
                        oErrorObj = New ErrorObj
                        Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                        For Each drv As DataRowView In dv
                            Dim childSerialNumber = CType(drv("SerialNumber"), String)
                            ' Slaves get the face command only when their type is exactly neither
                            ' "Android" nor "FaceTMP".
                            If Not drv("FaceDeviceType") = "Android" AndAlso Not drv("FaceDeviceType") = "FaceTMP" Then
                                Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Palm templates go out as DATA UPDATE BIODATA with Type=8, No=0 and the palm's BioId as
    ''' Index. For example, BioId 3 with version "12.0" gives Index=3 and MajorVer=12.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserPalm(ByVal UserPin As String, ByVal PalmID As String, ByVal Palm As String, ByVal Version As String, ByVal SerialNumber As String, ByVal MasterId As String, ByVal DeviceId As String)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        oDeviceCommand.DeviceCommand = "C" & ":" & "UniqueId" & ":" & "DATA UPDATE BIODATA" & " Pin=" & UserPin & vbTab & "No=" & "0" & vbTab & "Index" & "=" & PalmID & vbTab & "Valid" & "=1" & vbTab & "Duress" & "=0" & vbTab & "Type=" & "8" & vbTab & "MajorVer=" & Version.Replace(".0", "") & vbTab & "MinorVer=0" & vbTab & "Format=" & "0" & vbTab & "Tmp=" & Palm & vbLf

        oDeviceCommand.Type = "Add User Palm"
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then

            oDeviceCommand.Title = "Add User " & UserPin & " Palm " & PalmID
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
            If oErrorObj.Message <> "" Then
                ShowMessage(oErrorObj.Message)
            Else
                If MasterId = "1" Then  'To execute the commnad on all the slaves of the master
                    Dim dv As New DataView
                    Dim ParentSerialNumber As String = ""
                    oErrorObj = New ErrorObj
                    Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                    For Each drv As DataRowView In dv
                        Dim childSerialNumber = CType(drv("SerialNumber"), String)
                        Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "")
                    Next
                End If
            End If


        End If
    End Sub
    ''' <summary>
    ''' For "MUAI", hides the group, verification, fingerprint, palm, password and picture controls,
    ''' since the ADDUSER command carries none of them. The device grid itself is refreshed by
    ''' Page_Load, which rebinds it on every postback.
    ''' </summary>
    Protected Sub drp_FilterDeviceType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drp_FilterDeviceType.SelectedIndexChanged
        If drp_FilterDeviceType.Text = "MUAI" Then
            lbl_ToGroup.Visible = False
            lb_VerificationMode.Visible = False
            drp_ToGroup.Visible = False
            ddl_Verification.Visible = False
            chk_FingerPrints.Visible = False
            chk_Palms.Visible = False
            chk_Password.Visible = False
            chk_UserPic.Visible = False
        Else
            lbl_ToGroup.Visible = True
            lb_VerificationMode.Visible = True
            drp_ToGroup.Visible = True
            ddl_Verification.Visible = True
            chk_FingerPrints.Visible = True
            chk_Palms.Visible = True
            chk_Password.Visible = True
            chk_UserPic.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a semicolon-separated ADDUSER payload: Base64Encode of the PIN, Base64Encode of the
    ''' name, the card as given, a literal 0, then the decrypted face text when that text is not
    ''' empty. It is queued with "MUAI" as the last argument, for the device and, for a master, its
    ''' slaves.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserToMAIDevice(ByVal UserPin As String, ByVal UserName As String, ByVal Card As String, ByVal SerialNumber As String, ByVal MasterId As String, ByVal DeviceId As String, ByVal objMAIFACEdatatable As DataTable)
        Dim oErrorObj As New ErrorObj
        Dim oDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim RFID As String = ""

        If Card <> "" Then
            RFID = Card
        End If


        oDeviceCommand.Title = "Add User"
        oDeviceCommand.Type = "ADDUSER"
        Dim deviceexpirydateTime As String = "1900-01-01"
        Dim currentDateTime As String = Now.ToString("yyyy-MM-dd HH:mm")

        'Send command to Device.
        If SerialNumber <> "" Then
            oDeviceCommand.Title = oDeviceCommand.Title & " " & UserPin
            oDeviceCommand.DeviceCommand = Utilities.CommonFunctions.Base64Encode(UserPin) & ";"
            oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & Utilities.CommonFunctions.Base64Encode(UserName) & ";"
            oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & Card & ";"
            oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & "0;"

            Try
                ' The table is empty when no face row matched, so no face field is added. Only the
                ' first row is read.
                If objMAIFACEdatatable.Rows.Count > 0 Then
                    Dim msgwithcontent As String = ""
                    Dim strbio1 As String = ""
                    Dim Strbio2 As String = ""
                    Dim strbiofull As String = ""
                    ' If either FaceBio column cannot be read as a string, strbiofull stays empty.
                    Try
                        strbio1 = CType(objMAIFACEdatatable.Rows(0)("FaceBio1"), String)
                        Strbio2 = CType(objMAIFACEdatatable.Rows(0)("FaceBio2"), String)
                        strbiofull = strbio1 & Strbio2
                    Catch ex As Exception

                    End Try
                    ' Uses the same DBTypeCode split as the face loop in UploadUsers: FaceBio1
                    ' joined with FaceBio2 for "123", Bio otherwise.
                    If eTimeTrackLiteLibrary.DatabaseConnection.DBTypeCode = "123" Then
                        msgwithcontent = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(strbiofull, "YOUR_ENCRYPTION_KEY")
                    Else
                        msgwithcontent = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(CType(objMAIFACEdatatable.Rows(0)("Bio"), String), "YOUR_ENCRYPTION_KEY")
                    End If
                    Dim strBase64 As String = msgwithcontent
                    If strBase64 <> "" Then
                        oDeviceCommand.DeviceCommand = oDeviceCommand.DeviceCommand & strBase64 & ";"
                    End If


                End If
            Catch ex As Exception

            End Try
            Manage.DeviceManagement.AddDeviceCommand(SerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "MUAI")

            If oErrorObj.Message <> "" Then
                ShowMessage(oErrorObj.Message)
            Else
                If MasterId = "1" Then
                    Dim dv As New DataView
                    Dim ParentSerialNumber As String = ""
                    oErrorObj = New ErrorObj
                    Manage.DeviceManagement.GetSlaveDeviceListByMaster(dv, DeviceId, oErrorObj)
                    For Each drv As DataRowView In dv
                        Dim childSerialNumber = CType(drv("SerialNumber"), String)
                        Manage.DeviceManagement.AddDeviceCommand(childSerialNumber, oDeviceCommand, currentDateTime, deviceexpirydateTime, oErrorObj, 0, "MUAI")
                    Next
                End If
            End If
        End If
    End Sub

    Protected Sub drp_FilterStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles drp_FilterStatus.SelectedIndexChanged
        PopulateDatagrid()
    End Sub

    ''' <summary>
    ''' Writes dtUsers as tab-separated text under an .xls file name: a header row of column names,
    ''' then the rows sorted by EmployeeCode descending. Nothing is written when dtUsers is empty.
    ''' dtUsers comes from the PopulateDatagrid run in this request's Page_Load.
    ''' </summary>
    Protected Sub btnExportToExcel_Click(sender As Object, e As EventArgs) Handles btnExportToExcel.Click
        Dim dvUsers As DataView
        Dim dtSorted As DataTable
        If dtUsers IsNot Nothing AndAlso dtUsers.Rows.Count > 0 Then

            Response.ClearContent()
            ' The response is cleared and buffered so the download holds only the text written
            ' below.
            Response.Buffer = True
            Response.AddHeader("content-disposition", String.Format("attachment; filename={0}", "EmployeesList.xls"))
            Response.ContentType = "application/excel"
            dvUsers = dtUsers.DefaultView
            dvUsers.Sort = "EmployeeCode Desc"
            dtSorted = dvUsers.ToTable
            Dim sep As String = String.Empty

            For Each dc As DataColumn In dtSorted.Columns
                Response.Write(sep + dc.ColumnName)
                sep = vbTab
            Next

            Response.Write(vbLf)

            For Each dr As DataRow In dtSorted.Rows

                sep = ""
                For i As Integer = 0 To dtSorted.Columns.Count - 1
                    ' DateTime columns are written as yyyy-MM-dd HH:mm:ss. The password column
                    ' becomes Yes or No, with "" and "0" counting as No. The count columns become
                    ' 1 above zero and 0 otherwise, so a FaceCount of 3 writes 1.
                    If dtSorted.Columns(i).DataType.Name.ToLower() = "datetime" Then
                        Dim dtmTemp As DateTime = CDate(Convert.ToString(dr(i)))
                        Response.Write(sep & dtmTemp.ToString("yyyy-MM-dd HH:mm:ss"))
                    ElseIf dtSorted.Columns(i).ColumnName = "EmployeeDevicePassword" Then
                        If Convert.ToString(dr(i)) = "" Or Convert.ToString(dr(i)) = "0" Then
                            Response.Write(sep & "No")
                        Else
                            Response.Write(sep & "Yes")
                        End If

                    ElseIf dtSorted.Columns(i).ColumnName = "PalmCount" Or dtSorted.Columns(i).ColumnName = "FaceCount" Or dtSorted.Columns(i).ColumnName = "AIFaceCount" Then
                        If Convert.ToInt16(dr(i)) > 0 Then
                            Response.Write(sep & "1")
                        Else
                            Response.Write(sep & "0")
                        End If
                    Else
                        ' Trailing backslashes are trimmed, literal \n and \r text is removed, and
                        ' CR and LF characters become spaces, so each record stays on one output
                        ' line.
                        Response.Write(sep & Convert.ToString(dr(i)).TrimEnd("\\").Replace(vbCr, " ").Replace(vbCrLf, " ").Replace("\n", "").Replace("\r", "").Replace(vbCr, " ").Replace(vbLf, " "))
                    End If
                    sep = vbTab
                Next
                Response.Write(vbLf)
            Next

            ' Ending the response stops the page here, so no page markup follows the exported
            ' text.
            Response.End()
        End If


    End Sub

End Class
