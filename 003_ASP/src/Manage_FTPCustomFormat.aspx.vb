' Backs a settings page for exporting attendance logs as text files and uploading them over FTP.
' On a first request it checks the session token against the cookie, the license limits and the
' user's permission. It then fills the date and time lists and copies the stored format and
' connection settings into the controls. The save handler maps the controls back into a
' FormatSettings object for the library, and the test button probes the FTP server. The export
' handler pulls one day's logs, builds P10/P20 lines, drops lines already present in a local log
' file and uploads one CSV per day; all messages go through one fixed-key alert script.
Imports System.Text
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Utilities
Imports System.IO

Partial Public Class Manage_FTPCustomFormat
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session and the cookie must both carry an AuthToken and the two must match. If
        ' either is missing or they differ, the user is sent to the logout page. Response.Redirect
        ' with one argument ends the response, so nothing below runs on that path.
        If Not Session("AuthToken") Is Nothing AndAlso Not Request.Cookies("AuthToken") Is Nothing Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If

        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' With no LoginUser in session, the script sets window.parent.location, so the whole
        ' framing page goes to the start page. All setup below is skipped for that request.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Setup runs only on the first request. On postbacks the controls keep their posted
            ' and view-state values, so the click handlers read what the user entered.
            If Not Page.IsPostBack Then
                CheckLicenseKeyLimit()
                CheckPermission()
                ' The calendar and time lists must be filled before any SelectedValue is set on
                ' them. Today's date is preselected first, and the stored last-run date then
                ' overrides it when FTP or SFTP is enabled.
                LoadDateInFromDateDrp()
                LoadTimings()
                DRP_LastRunDateDD.SelectedValue = Now.Date.Day
                DRP_LastRunDateMM.SelectedValue = Now.Date.Month
                DRP_LastRunDateYYYY.SelectedValue = Now.Date.Year
                LoadUploadLogToTxtFileSettings()
                ' The from-date is never touched by the stored settings, so it always opens on
                ' today.
                Drp_FromDateDD.SelectedValue = Now.Date.Day
                Drp_FromDateMM.SelectedValue = Now.Date.Month
                Drp_FromDateYYYY.SelectedValue = Now.Date.Year
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills two independent year/month/day triples, the export from-date and the last-run date,
    ''' through the same shared helper.
    ''' </summary>
    Private Sub LoadDateInFromDateDrp()
        CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)
        CommonFunctions.LoadCalender(DRP_LastRunDateYYYY, DRP_LastRunDateMM, DRP_LastRunDateDD)
    End Sub
    ''' <summary>
    ''' Fills the hour and minute lists that make up the daily run time.
    ''' </summary>
    Public Sub LoadTimings()

        CommonFunctions.LoadTime(Me.drp_HHTime, Me.drp_MMtime)

    End Sub
    ''' <summary>
    ''' Counts employees and devices, then applies one of three rules using the MasterSettings
    ''' already in session. With neither a valid nor a trial license, the page is refused when the
    ''' expiry date has passed, or with more than 5 devices or 200 employees. A trial license
    ''' applies only the count limits. A valid license applies the licensed LDevices and LEmployees
    ''' limits, and only while there are fewer than 990 devices. Example: a valid license with
    ''' LDevices 10 and 12 devices redirects, while 995 devices skips the check.
    ''' </summary>
    Public Sub CheckLicenseKeyLimit()
        Dim TotalEmployee As Integer = 0
        Dim TotalDevices As Integer = 0
        Dim Err As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeAndDeviceCount(TotalEmployee, TotalDevices, Err)
        If Not DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And Not DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            Dim expirydate As Date = DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).ExpiryDate
            ' Both dates are compared as fixed-width yyyy-MM-dd text, which sorts in date order.
            ' An expiry date equal to today still passes.
            If expirydate.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd") Or TotalDevices > 5 Or TotalEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Not DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            If TotalDevices > 5 Or TotalEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            If TotalDevices < 990 Then
                If TotalDevices > DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LDevices Or TotalEmployee > DirectCast(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LEmployees Then
                    Response.Redirect("~/LicenseKeyViolation.aspx")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The permission list must contain the exact entry FTPUploadSettings, otherwise the user is
    ''' sent to the permissions page.
    ''' </summary>
    Public Sub CheckPermission()

        If Not DirectCast(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("FTPUploadSettings") Then
            Response.Redirect("~/UserPermissions.aspx")
        End If

    End Sub
    ''' <summary>
    ''' Gets every stored value through one library call and then reads the locals back. Any value
    ''' the call leaves alone keeps the starting value set here, for example the report type
    ''' "Custom" and the default run times.
    ''' </summary>
    Public Sub LoadUploadLogToTxtFileSettings()

        Dim objFormatSettings As New eTimeTrackLiteLibrary.Data.Master.FormatSettings
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim FTPReportType As String = ""
        Dim lastruntime As String = ""
        Dim settingstype As String = ""
        Dim hostname As String = ""
        Dim username As String = ""
        Dim userpassword As String = ""
        Dim port As String = ""
        Dim directory As String = ""
        Dim enableproxy As String = "0"
        Dim proxyaddress As String = ""
        Dim proxyusername As String = ""
        Dim proxypassword As String = ""
        Dim format_filename As String = ""
        Dim prefixname As String = ""
        Dim fileextension As String = ""
        Dim format_field_sep As String = ""
        Dim format_field1_name As String = ""
        Dim format_field_2_name As String = ""
        Dim format_field_3_name As String = ""
        Dim format_field_4_name As String = ""
        Dim format_field_5_name As String = ""
        Dim format_field_6_name As String = ""
        Dim format_field_7_name As String = ""
        Dim format_field_8_name As String = ""
        Dim format_field_9_name As String = ""
        Dim format_field_1_format As String = ""
        Dim format_field_2_format As String = ""
        Dim format_field_3_format As String = ""
        Dim format_field_4_format As String = ""
        Dim format_field_5_format As String = ""
        Dim format_field_6_format As String = ""
        Dim format_field_7_format As String = ""
        Dim format_field_8_format As String = ""
        Dim format_field_9_format As String = ""
        Dim lbl_Out_dir As String = ""
        Dim txtbox_out_dir As String = ""
        Dim in_dir_txtbox_value As String = ""
        Dim Out_dir_txtbox_value As String = ""
        Dim Break_in_txtbox_value As String = ""
        Dim Break_out_txtbox_value As String = ""
        Dim enablesettings As String = "0"
        Dim dailyruntime As String = "1900-01-01 00:00"

        FTPReportType = "Custom"
        lastruntime = "1900-01-01 00:00"

        Dim EnableFTPSettings, IncludeInoutDirAsColumn, LoadEmpSpecificShiftdata, EnableSendasMailWithOutAtdLogs As Boolean
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetFTPRecordsFormatSettings(EnableFTPSettings, format_filename, prefixname, fileextension, format_field_sep, format_field1_name, format_field_2_name, format_field_3_name, format_field_4_name, format_field_5_name, format_field_6_name, format_field_7_name, format_field_8_name, format_field_9_name, format_field_1_format, format_field_2_format, format_field_3_format, format_field_4_format, format_field_5_format, format_field_6_format, format_field_7_format, format_field_8_format, format_field_9_format, lbl_Out_dir, txtbox_out_dir, in_dir_txtbox_value, Out_dir_txtbox_value, Break_in_txtbox_value, Break_out_txtbox_value, IncludeInoutDirAsColumn, LoadEmpSpecificShiftdata, EnableSendasMailWithOutAtdLogs, enablesettings, settingstype, hostname, username, userpassword, port, directory, enableproxy, proxyaddress, proxyusername, proxypassword, dailyruntime, FTPReportType, lastruntime, objError, objFormatSettings)
        ' If the library reports an error, the message is shown and no control is filled, so the
        ' page shows its markup defaults.
        If objError.Message <> "" Then
            ShowMessage(objError.Message)
        Else
            Dim disablefields As Boolean = False
            drp_FileFormat.Text = format_filename
            Dim idxa As Integer = 0
            Dim idx As Integer = 0
            ' Looks for the option whose text equals the stored file name and selects it. The last
            ' matching option wins, and with no match idx stays 0, so the first option is
            ' selected.
            For Each optterm As Object In drp_FileFormat.Options
                Dim optx As String = drp_FileFormat.Options(idxa).Text

                If optx = format_filename Then
                    idx = idxa

                End If
                idxa = idxa + 1
            Next
            drp_FileFormat.SelectedIndex = idx

            ' The prefix checkbox is ticked only when a prefix is stored. With an empty prefix the
            ' box keeps its markup state.
            If prefixname <> "" Then
                txt_PrefixText.Text = prefixname
                chk_PrefixText.Checked = True
            End If
            txt_FileExtension.Text = fileextension
            drp_FieldSeprator.Text = format_field_sep

            ' The page has eight field rows. Each row's drop-down gets the stored field name and
            ' its first textbox gets the stored format, for example a padding length or a date
            ' pattern.
            drp_DataField1.Text = format_field1_name
            drp_DataField2.Text = format_field_2_name
            drp_DataField3.Text = format_field_3_name
            drp_DataField4.Text = format_field_4_name
            drp_DataField5.Text = format_field_5_name
            drp_DataField6.Text = format_field_6_name
            drp_DataField7.Text = format_field_7_name
            drp_DataField8.Text = format_field_8_name
            txt_DataField1_1.Text = format_field_1_format
            txt_DataField2_1.Text = format_field_2_format
            txt_DataField3_1.Text = format_field_3_format
            txt_DataField4_1.Text = format_field_4_format
            txt_DataField5_1.Text = format_field_5_format
            txt_DataField6_1.Text = format_field_6_format
            txt_DataField7_1.Text = format_field_7_format
            txt_DataField8_1.Text = format_field_8_format


            ' Only the first row whose field is Direction gets the in/out symbols. This overwrites
            ' the format just placed in its first box: box _1 takes the in symbol and box _2 the
            ' out symbol, the same layout btn_Save_Click writes back.
            If drp_DataField1.Text = "Direction" Then
                txt_DataField1_1.Text = in_dir_txtbox_value
                txt_DataField1_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField2.Text = "Direction" Then
                txt_DataField2_1.Text = in_dir_txtbox_value
                txt_DataField2_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField3.Text = "Direction" Then
                txt_DataField3_1.Text = in_dir_txtbox_value
                txt_DataField3_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField4.Text = "Direction" Then
                txt_DataField4_1.Text = in_dir_txtbox_value
                txt_DataField4_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField5.Text = "Direction" Then
                txt_DataField5_1.Text = in_dir_txtbox_value
                txt_DataField5_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField6.Text = "Direction" Then
                txt_DataField6_1.Text = in_dir_txtbox_value
                txt_DataField6_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField7.Text = "Direction" Then
                txt_DataField7_1.Text = in_dir_txtbox_value
                txt_DataField7_2.Text = Out_dir_txtbox_value
            ElseIf drp_DataField8.Text = "Direction" Then
                txt_DataField8_1.Text = in_dir_txtbox_value
                txt_DataField8_2.Text = Out_dir_txtbox_value
            End If


            ' The report type "Custom" selects the custom radio and any other stored value selects
            ' P10P20. The two radios are set as a pair so exactly one stays checked.
            If FTPReportType = "Custom" Then
                rdoCustomReport.Checked = True
                rdoP10P20Report.Checked = False
            Else
                rdoP10P20Report.Checked = True
                rdoCustomReport.Checked = False
            End If

            ' FTP and SFTP share the host, user, password, port and directory boxes. Only FTP
            ' restores the proxy fields, and SFTP forces the proxy box off. Any other stored type
            ' ticks chkEnable but leaves the radios and boxes as they are.
            If enablesettings = "1" Then
                chkEnable.Checked = True
                If settingstype = "FTP" Then
                    rdoFTP.Checked = True
                    txt_HostName.Text = hostname
                    txt_UserName.Text = username
                    txt_Password.Text = userpassword
                    txt_Port.Text = port
                    txt_Directory.Text = directory
                    If enableproxy = "1" Then
                        chk_Proxy.Checked = True
                        txt_Proxyaddress.Text = proxyaddress
                        txt_ProxyUserName.Text = proxyusername
                        txt_ProxyPassword.Text = proxypassword
                    Else
                        chk_Proxy.Checked = False
                        txt_Proxyaddress.Text = ""
                        txt_ProxyUserName.Text = ""
                        txt_ProxyPassword.Text = ""
                    End If
                    ' The last-run time is parsed with CDate under the server culture. Day and
                    ' month are assigned as numbers and the year as four-digit text. SelectedValue
                    ' must name an existing item or the assignment throws, so these forms must
                    ' match the values LoadCalender puts in the lists.
                    DRP_LastRunDateDD.SelectedValue = CDate(lastruntime).Day
                    If (CDate(lastruntime).ToString("MM").Length = 1) Then
                        DRP_LastRunDateMM.SelectedValue = "0" & CDate(lastruntime).ToString("MM")
                    Else
                        DRP_LastRunDateMM.SelectedValue = CDate(lastruntime).Month
                    End If
                    DRP_LastRunDateYYYY.SelectedValue = CDate(lastruntime).ToString("yyyy")
                    ' Only the hour and minute of the daily run time are used, and its date part
                    ' is ignored. For example, a stored time of 07:05 selects "07" and "05", so
                    ' the hour and minute lists must use two-digit values.
                    drp_HHTime.SelectedValue = CDate(dailyruntime).ToString("HH")
                    drp_MMtime.SelectedValue = CDate(dailyruntime).ToString("mm")
                ElseIf settingstype = "SFTP" Then
                    rdoSFTP.Checked = True
                    chk_Proxy.Checked = False
                    txt_HostName.Text = hostname
                    txt_UserName.Text = username
                    txt_Password.Text = userpassword
                    txt_Port.Text = port
                    txt_Directory.Text = directory
                    DRP_LastRunDateDD.SelectedValue = CDate(lastruntime).Day
                    If (CDate(lastruntime).ToString("MM").Length = 1) Then
                        DRP_LastRunDateMM.SelectedValue = "0" & CDate(lastruntime).ToString("MM")
                    Else
                        DRP_LastRunDateMM.SelectedValue = CDate(lastruntime).Month
                    End If
                    DRP_LastRunDateYYYY.SelectedValue = CDate(lastruntime).ToString("yyyy")
                    drp_HHTime.SelectedValue = CDate(dailyruntime).ToString("HH")
                    drp_MMtime.SelectedValue = CDate(dailyruntime).ToString("mm")
                End If
            Else
                ' When the settings are disabled, only the checkbox is cleared. The connection
                ' boxes and the last-run lists keep their defaults.
                chkEnable.Checked = False
            End If


        End If

    End Sub

    ''' <summary>
    ''' Validation depends on the transport radio. FTP and SFTP both need host, user and password,
    ''' and SFTP also needs a port. With neither radio checked, nothing here is validated. Each
    ''' failure shows a single message and returns before anything is saved.
    ''' </summary>
    Protected Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click
        Dim validationStatus As String = ""
        If rdoFTP.Checked Then
            validationStatus = ValidateFTPDetails()
            If validationStatus <> "" Then
                ShowMessage(validationStatus)
                Exit Sub
            End If
        ElseIf rdoSFTP.Checked Then
            validationStatus = ValidateFTPDetails()
            If validationStatus <> "" Then
                ShowMessage(validationStatus)
                Exit Sub
            End If
            If txt_Port.Text = "" Then
                ShowMessage("Please enter the Port")
                Exit Sub
            End If
        End If
        ' Every property is first reset to blanks, "0" or the default time so each has a defined
        ' value, then overwritten from the controls below. The three database status flags go
        ' through their own string form and keep the values the new object already had.
        Dim objSettings As New eTimeTrackLiteLibrary.Data.Master.FormatSettings
        objSettings.UploadlogToTxtFile = "True"
        objSettings.FileName = ""
        objSettings.PrefixFileName = ""
        objSettings.FileExtenstion = ""
        objSettings.FieldSeperator = ""
        objSettings.Field_1_Name = ""
        objSettings.Field_2_Name = ""
        objSettings.Field_3_Name = ""
        objSettings.Field_4_Name = ""
        objSettings.Field_5_Name = ""
        objSettings.Field_6_Name = ""
        objSettings.Field_7_Name = ""
        objSettings.Field_8_Name = ""
        objSettings.Field_9_Name = ""
        objSettings.Field_1_Format = ""
        objSettings.Field_2_Format = ""
        objSettings.Field_3_Format = ""
        objSettings.Field_4_Format = ""
        objSettings.Field_5_Format = ""
        objSettings.Field_6_Format = ""
        objSettings.Field_7_Format = ""
        objSettings.Field_8_Format = ""
        objSettings.Field_9_Format = ""
        objSettings.Out_Dir_lbl_Name = ""
        objSettings.Out_Dir_txtBox_name = ""
        objSettings.In_Dir_txtbox_Value = ""
        objSettings.Out_Dir_txtbox_Value = ""
        objSettings.BreakIn_txtbx_value = ""
        objSettings.BreakOut_txtbx_value = ""
        objSettings.SqlStatus = CBool(objSettings.SqlStatus.ToString())
        objSettings.MSAccessStatus = CBool(objSettings.MSAccessStatus.ToString())
        objSettings.OracleStatus = CBool(objSettings.OracleStatus.ToString())
        objSettings.EnableFTPSettings = "0"
        objSettings.SettingsType = ""
        objSettings.HostName = ""
        objSettings.UserName = ""
        objSettings.UserPassword = ""
        objSettings.Port = "0"
        objSettings.Directory = ""
        objSettings.EnableProxy = "0"
        objSettings.ProxyAddress = ""
        objSettings.ProxyUserName = ""
        objSettings.ProxyPassword = ""

        objSettings.DailyRunTime = "1900-01-01 00:00"
        objSettings.LastRunTime = "1900-01-01 00:00"

        ' For a custom report the file extension is required. An unticked prefix box clears the
        ' prefix text, so a leftover prefix is never saved.
        If Me.rdoCustomReport.Checked Then
            'Validations
            If Me.txt_FileExtension.Text = "" Then
                ShowMessage("Enter file extension(example: txt")
                Exit Sub
            End If
            If Me.chk_PrefixText.Checked = False Then
                Me.txt_PrefixText.Text = ""
            End If
        End If
        ' The file name, prefix, extension, separator and all eight field rows are saved whatever
        ' the report type is.
        objSettings.UploadlogToTxtFile = True
        objSettings.FileName = Me.drp_FileFormat.Text
        objSettings.PrefixFileName = Me.txt_PrefixText.Text
        objSettings.FileExtenstion = Me.txt_FileExtension.Text
        objSettings.FieldSeperator = Me.drp_FieldSeprator.Text
        objSettings.Field_1_Name = Me.drp_DataField1.Text
        objSettings.Field_2_Name = Me.drp_DataField2.Text
        objSettings.Field_3_Name = Me.drp_DataField3.Text
        objSettings.Field_4_Name = Me.drp_DataField4.Text
        objSettings.Field_5_Name = Me.drp_DataField5.Text
        objSettings.Field_6_Name = Me.drp_DataField6.Text
        objSettings.Field_7_Name = Me.drp_DataField7.Text
        objSettings.Field_8_Name = Me.drp_DataField8.Text
        objSettings.Field_1_Format = Me.txt_DataField1_1.Text
        objSettings.Field_2_Format = Me.txt_DataField2_1.Text
        objSettings.Field_3_Format = Me.txt_DataField3_1.Text
        objSettings.Field_4_Format = Me.txt_DataField4_1.Text
        objSettings.Field_5_Format = Me.txt_DataField5_1.Text
        objSettings.Field_6_Format = Me.txt_DataField6_1.Text
        objSettings.Field_7_Format = Me.txt_DataField7_1.Text
        objSettings.Field_8_Format = Me.txt_DataField8_1.Text
        objSettings.DailyRunTime = "1900-01-01 00:00"
        'This is for any Direction filed was selected with in/- and out/+ direction values
        If Me.drp_DataField1.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir1"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol1"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField1_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField1_1.Text
        ElseIf Me.drp_DataField2.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir2"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol2"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField2_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField2_1.Text
        ElseIf Me.drp_DataField3.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir3"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol3"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField3_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField3_1.Text
        ElseIf Me.drp_DataField4.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir4"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol4"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField4_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField4_1.Text
        ElseIf Me.drp_DataField5.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir5"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol5"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField5_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField5_1.Text
        ElseIf Me.drp_DataField6.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir6"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol6"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField6_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField6_1.Text
        ElseIf Me.drp_DataField7.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir7"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol7"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField7_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField7_1.Text
        ElseIf Me.drp_DataField8.Text = "Direction" Then
            objSettings.Out_Dir_lbl_Name = "lbl_Out_Dir8"
            objSettings.Out_Dir_txtBox_name = "txt_OutDirSymbol8"
            objSettings.Out_Dir_txtbox_Value = Me.txt_DataField8_2.Text
            objSettings.In_Dir_txtbox_Value = Me.txt_DataField8_1.Text
        End If

        If Me.rdoCustomReport.Checked = True Then
            objSettings.FTPReportType = "Custom"
        Else
            objSettings.FTPReportType = "P10P20"
        End If
        ' When enabled, LastRunTime is saved as the selected year, month and day values joined by
        ' hyphens. For FTP the daily run time is hour:minute prefixed with the same fixed date
        ' used as the default, so it can be parsed back with CDate on load.
        If chkEnable.Checked Then
            objSettings.EnableFTPSettings = "1"
            If rdoFTP.Checked Then
                objSettings.SettingsType = "FTP"
                objSettings.HostName = txt_HostName.Text
                objSettings.UserName = txt_UserName.Text
                objSettings.UserPassword = txt_Password.Text
                objSettings.Port = txt_Port.Text
                objSettings.Directory = txt_Directory.Text
                If chk_Proxy.Checked Then
                    objSettings.EnableProxy = "1"
                    objSettings.ProxyAddress = txt_Proxyaddress.Text
                    objSettings.ProxyUserName = txt_ProxyUserName.Text
                    objSettings.ProxyPassword = txt_ProxyPassword.Text
                Else
                    objSettings.EnableProxy = "0"
                    objSettings.ProxyAddress = ""
                    objSettings.ProxyUserName = ""
                    objSettings.ProxyPassword = ""
                End If
                objSettings.LastRunTime = DRP_LastRunDateYYYY.SelectedValue & "-" & DRP_LastRunDateMM.SelectedValue & "-" & DRP_LastRunDateDD.SelectedValue
                objSettings.DailyRunTime = drp_HHTime.SelectedValue & ":" & drp_MMtime.SelectedValue
                objSettings.DailyRunTime = "1900-01-01" & " " & objSettings.DailyRunTime
            ElseIf rdoSFTP.Checked Then
                objSettings.SettingsType = "SFTP"
                objSettings.EnableProxy = "0"
                objSettings.HostName = txt_HostName.Text
                objSettings.UserName = txt_UserName.Text
                objSettings.UserPassword = txt_Password.Text
                objSettings.Port = txt_Port.Text
                objSettings.Directory = txt_Directory.Text
                objSettings.LastRunTime = DRP_LastRunDateYYYY.SelectedValue & "-" & DRP_LastRunDateMM.SelectedValue & "-" & DRP_LastRunDateDD.SelectedValue
                objSettings.DailyRunTime = drp_HHTime.SelectedValue & ":" & drp_MMtime.SelectedValue
                objSettings.EnableProxy = "0"
                objSettings.ProxyAddress = ""
                objSettings.ProxyUserName = ""
                objSettings.ProxyPassword = ""
            Else
                objSettings.SettingsType = ""
                objSettings.HostName = ""
                objSettings.UserName = ""
                objSettings.UserPassword = ""
                objSettings.Port = ""
                objSettings.Directory = ""
                objSettings.EnableProxy = "0"
                objSettings.ProxyAddress = ""
                objSettings.ProxyUserName = ""
                objSettings.ProxyPassword = ""
            End If

        Else
            objSettings.EnableFTPSettings = "0"
            objSettings.HostName = ""
            objSettings.UserName = ""
            objSettings.UserPassword = ""
            objSettings.Port = ""
            objSettings.Directory = ""
            objSettings.EnableProxy = "0"
            objSettings.ProxyAddress = ""
            objSettings.ProxyUserName = ""
            objSettings.ProxyPassword = ""
        End If
        ' A blank port is stored as "0". This covers the disabled branch, the no-transport branch
        ' and an FTP save with an empty port box.
        If objSettings.Port = "" Then
            objSettings.Port = "0"
        End If
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' Success is judged only by an empty error message after the library call.
        eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveFTPFormatSettings(objSettings, objError)
        If objError.Message = "" Then
            ShowMessage("Saved successfully.")
        Else
            ShowMessage(objError.Message)
        End If
    End Sub

    ''' <summary>
    ''' Only FTP performs a real probe. With neither radio checked, the user is asked to pick one.
    ''' </summary>
    Protected Sub btn_TestConnection_Click(sender As Object, e As EventArgs) Handles btn_TestConnection.Click
        If rdoFTP.Checked Then
            FTPTestConnection()
        ElseIf rdoSFTP.Checked Then
            SFTPTestConnection()
        Else
            ShowMessage("Select FTP/SFTP to Test Connection")
        End If
    End Sub
    ''' <summary>
    ''' Returns the first missing field's message, checked in the order host, user, password, or an
    ''' empty string when all three have text. Callers treat the empty string as success. Whitespace
    ''' counts as filled.
    ''' </summary>
    Public Function ValidateFTPDetails() As String

        'Validations
        If txt_HostName.Text = "" Then
            Return "Please enter the Host Name"
        End If
        If txt_UserName.Text = "" Then
            Return "Please enter the User Name"
        End If
        If txt_Password.Text = "" Then
            Return "Please enter the Password"
        End If
        Return ""
    End Function
    Private Sub FTPTestConnection()
        Dim validationStatus As String = ValidateFTPDetails()
        If validationStatus <> "" Then
            ShowMessage(validationStatus)
            Exit Sub
        End If
        ' The credentials apply to the probe below. Because its address is an absolute ftp URI,
        ' the BaseAddress is not used to resolve it.
        Dim client As New System.Net.WebClient
        Dim host As String = txt_HostName.Text
        Dim user As String = txt_UserName.Text
        Dim pass As String = txt_Password.Text
        client.BaseAddress = "ftp://" & host
        client.Credentials = New System.Net.NetworkCredential(user, pass)
        ' As in the upload routine, the proxy address is typed without a scheme and "http://" is
        ' added here.
        If chk_Proxy.Checked Then
            Dim ProxyAddress = "http://" & txt_Proxyaddress.Text
            Dim ProxyUserName = txt_ProxyUserName.Text
            Dim ProxyPassword = txt_ProxyPassword.Text
            Dim webProxy = New System.Net.WebProxy()
            webProxy.Address = New Uri(ProxyAddress)
            webProxy.Credentials = New Net.NetworkCredential(ProxyUserName, ProxyPassword)
            client.Proxy = webProxy
        End If
        Try
            Dim SourceFile As New FileInfo("test.txt")
            Dim Directory = txt_Directory.Text
            Dim address As String = "ftp://" & host & "/" & Directory & "/" & SourceFile.Name
            ' Opening and closing the download stream succeeds only if the login works and the
            ' file exists. A missing file is handled in the catch block.
            Dim stream As IO.Stream = client.OpenRead(address)
            stream.Close()
            If client.IsBusy Then

            End If
            ShowMessage("FTP connection success.")
        Catch ex As Exception
            ' A "file not found" reply (550; Mono words it "(550) 550 Failed to open file") means the
            ' server accepted the login and only the probe file is absent, so it is reported as a
            ' successful connection.
            If ex.Message.ToLower().Contains("file not found") OrElse ex.Message.Contains("(550)") Then
                ShowMessage("FTP connection success.")
            Else
                ShowMessage(ex.Message)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Checks the same required fields as FTP plus the port, and shows a message only when one of
    ''' them is missing.
    ''' </summary>
    Private Sub SFTPTestConnection()
        Dim validationStatus As String = ValidateFTPDetails()
        If validationStatus <> "" Then
            ShowMessage(validationStatus)
            Exit Sub
        End If
        If txt_Port.Text = "" Then
            ShowMessage("Please enter the Port")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Exports a single day, because dtTo is set to the chosen from-date. Device 1 is always
    ''' excluded, and so is the mobile device when one exists. Any failure looking up the mobile
    ''' device is swallowed and leaves its id at 0, so only device 1 is excluded.
    ''' </summary>
    Protected Sub btn_Export_Click(sender As Object, e As EventArgs) Handles btn_Export.Click
        Dim MobileDeviceId As Integer = 0
        Try

            Dim objError2 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim objDev As New eTimeTrackLiteLibrary.Data.Master.Device

            objDev.DeviceId = 0
            Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetMobileDeviceId(objDev, objError2)
            MobileDeviceId = objDev.DeviceId
        Catch ex As Exception

        End Try
        Dim validationStatus As String = ""
        validationStatus = ValidateFTPDetails()
        If validationStatus <> "" Then
            ShowMessage(validationStatus)
            Exit Sub
        End If
        If txt_Directory.Text = "" Then
            ShowMessage("Enter directory name.")
            Exit Sub
        End If
        ' The settings file path and the current request URL are passed to the library together
        ' with the filter.
        Dim SettingFilePath = AppDomain.CurrentDomain.BaseDirectory & "\" & "Settings.txt"
        ' Joins the display texts of the three from-date lists with hyphens. CDate must be able to
        ' parse the result under the server culture, or the export throws.
        Dim fdate As String = Drp_FromDateYYYY.SelectedItem.Text & "-" & Drp_FromDateMM.SelectedItem.Text & "-" & Drp_FromDateDD.SelectedItem.Text
        ' Unless the enable box is ticked, nothing is exported and no message is shown.
        If chkEnable.Checked Then
            Dim dtFrom As Date = CDate(fdate)
            Dim objError4 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim dtTo As String = fdate
            Dim dvAttmLogsSource As New DataView
            Dim objError5 As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim dvAttLogs As New DataView
            Dim filter As String = ""

            If MobileDeviceId > 0 Then
                ' With mobile device id 7, the filter covers that day from 00:00 to 23:59:59 with
                ' DeviceId not in(1,7). Without a mobile device it uses DeviceId <> 1.
                filter = " Logdate>=#" & fdate & " 00:00# and Logdate<=#" & dtTo & " 23:59:59# and DeviceId not in(1," & MobileDeviceId & ") "
            Else
                filter = " Logdate>=#" & fdate & " 00:00# and Logdate<=#" & dtTo & " 23:59:59# and DeviceId <> 1 "
            End If
            eTimeTrackLiteLibrary.Manage.ServiceManagement.GetEmployeeLogsForCustomExport(dvAttLogs, "", filter, objError5, fdate, dtTo, SettingFilePath, System.Web.HttpContext.Current.Request.Url.ToString())
            If objError4.Message = "" Then
                If dvAttLogs.Count() > 0 Then
                    Dim logdt As Date = CDate(fdate)
                    ' Walks day by day from the from-date to dtTo, one pass here because they are
                    ' equal. Each day with rows gets its own file named MUMBAI_ plus the day in
                    ' ddMMyyyy form, with a .csv extension, under the application base folder.
                    While logdt <= CDate(dtTo)
                        Dim dt As DataTable = dvAttLogs.ToTable()
                        Dim dv As New DataView(dt, " Logdate>=#" & logdt.ToString("yyyy-MM-dd 00:00") & "# and Logdate<=#" & logdt.ToString("yyyy-MM-dd 23:59") & "# ", "", DataViewRowState.CurrentRows)
                        If dv.Count() > 0 Then
                            Dim cnt As Integer = 0
                            Dim strb As New System.Text.StringBuilder
                            Dim MUMBAIZONEFILE As String = AppDomain.CurrentDomain.BaseDirectory & "\MUMBAI" & "_" & logdt.ToString("ddMMyyyy") & ".csv"
                            While dv.Count() > cnt
                                Dim SerialNumber As String = ""
                                ' A missing column or a null value in SerialNumber or DeviceFName
                                ' is caught and leaves the value blank.
                                Try
                                    SerialNumber = dv(cnt)("SerialNumber")
                                Catch ex As Exception

                                End Try
                                Dim DeviceName As String = ""
                                Try
                                    DeviceName = dv(cnt)("DeviceFName")
                                Catch ex As Exception

                                End Try
                                Dim EmpCodeInDevice As String = dv(cnt)("UserId")
                                Dim EmployeeCode As String = dv(cnt)("EmployeeCode")
                                Dim punchdatetime As String = dv(cnt)("LogDate")
                                Dim DeviceSName As String = dv(cnt)("DeviceSName")
                                Dim DeviceSNameint As Integer = 0
                                Dim DeviceSNamehgp As String = ""
                                ' The user id is left-padded with zeros to 8 characters, so 123
                                ' becomes 00000123. Longer ids are kept whole.
                                If EmpCodeInDevice.Length < 8 Then
                                    DeviceSNamehgp = EmpCodeInDevice.PadLeft(8, "0")
                                Else
                                    DeviceSNamehgp = EmpCodeInDevice
                                End If
                                ' DeviceSName is padded to 4 characters only when it parses as an
                                ' integer shorter than 4 digits, so "7" becomes "0007" and "05"
                                ' becomes "0005". Non-numeric names make CInt throw, and they are
                                ' kept as they are.
                                Try
                                    DeviceSNameint = CInt(DeviceSName)
                                    If DeviceSNameint.ToString.Length < 4 Then
                                        DeviceSName = DeviceSName.PadLeft(4, "0")
                                    End If
                                Catch ex As Exception

                                End Try
                                Dim direction As String = dv(cnt)("Direction")
                                Dim Logdirection As String
                                ' A direction of "in" maps to P10 and "out" to P20. Any other
                                ' direction marks the row, and it is skipped entirely.
                                If direction = "in" Then
                                    Logdirection = "P10"
                                ElseIf direction = "out" Then
                                    Logdirection = "P20"
                                Else
                                    Logdirection = "altinout"
                                End If
                                ' Each line is the P10/P20 code, then the 4-character device name,
                                ' the punch date (yyyyMMdd) and time (HHmmss), the current date
                                ' and time in the same forms, and the 8-character user id twice.
                                ' With short ids and device names the line is 3+4+8+6+8+6+8+8 = 51
                                ' characters.
                                Dim LogFormat As String = ""
                                If Logdirection <> "altinout" Then
                                    LogFormat = LogFormat & Logdirection
                                    LogFormat = LogFormat & DeviceSName
                                    LogFormat = LogFormat & CDate(punchdatetime).ToString("yyyyMMdd")
                                    LogFormat = LogFormat & CDate(punchdatetime).ToString("HHmmss")
                                    LogFormat = LogFormat & Now.ToString("yyyyMMdd")
                                    LogFormat = LogFormat & Now.ToString("HHmmss")
                                    LogFormat = LogFormat & DeviceSNamehgp
                                    LogFormat = LogFormat & DeviceSNamehgp
                                    ' A line that already appears in the Logs file named by the
                                    ' file-format drop-down is dropped.
                                    If CheckDuplicateValue(LogFormat, drp_FileFormat.Text) = False Then
                                        ' A newline goes before every kept line except when the
                                        ' row index is 0, so rows are joined without a trailing
                                        ' separator.
                                        If cnt = 0 Then
                                            strb.Append(LogFormat)
                                        Else
                                            strb.AppendLine()
                                            strb.Append(LogFormat)
                                        End If
                                    End If
                                End If

                                cnt += 1
                            End While
                            ' Each day's file is uploaded even when every line was dropped, in
                            ' which case it holds only a newline.
                            UploadAttLogsFileOnFTPServer(MUMBAIZONEFILE, strb.ToString())
                        End If
                        ' DateAdd moves to the next calendar day, which ends the loop after dtTo.
                        logdt = DateAdd(DateInterval.Day, 1, logdt)
                    End While
                    ShowMessage("File exported.")
                Else
                    ShowMessage("Logs not exists")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The file is written and uploaded only when rdoFTP is checked. Any earlier local copy is
    ''' deleted first and the new one is removed after upload. A failure, or SFTP, which has no
    ''' upload here, is shown first, so the caller's later "File exported." is not.
    ''' </summary>
    Public Sub UploadAttLogsFileOnFTPServer(ByVal SourceFileName As String, sb As String)
        Try
            If rdoFTP.Checked Then
                Dim client As New System.Net.WebClient
                Dim SourceFile As New FileInfo(SourceFileName)
                Dim host As String = txt_HostName.Text
                Dim user As String = txt_UserName.Text
                Dim pass As String = txt_Password.Text
                client.Credentials = New System.Net.NetworkCredential(user, pass)
                If chk_Proxy.Checked Then
                    Dim ProxyAddress = "http://" & txt_Proxyaddress.Text
                    Dim ProxyUserName = txt_ProxyUserName.Text
                    Dim ProxyPassword = txt_ProxyPassword.Text
                    Dim webProxy = New System.Net.WebProxy()
                    webProxy.Address = New Uri(ProxyAddress)
                    webProxy.Credentials = New Net.NetworkCredential(ProxyUserName, ProxyPassword)
                    client.Proxy = webProxy
                End If
                Dim Directory = txt_Directory.Text
                Dim address As String = "ftp://" & host & "/" & Directory & "/" & SourceFile.Name
                ' Any earlier local copy is removed, so the file written next holds only this
                ' export.
                If System.IO.File.Exists(SourceFileName) = True Then
                    File.Delete(SourceFileName)
                End If
                Dim fs As FileStream
                Dim m_streamWriter As StreamWriter
                If System.IO.File.Exists(SourceFileName) = False Then
                    ' Append mode creates the file when it is absent, and the seek to its end
                    ' keeps writes after any existing content.
                    fs = New FileStream(SourceFileName, FileMode.Append, FileAccess.Write)
                    m_streamWriter = New StreamWriter(fs)
                    m_streamWriter.BaseStream.Seek(0, SeekOrigin.[End])
                Else
                    fs = New FileStream(SourceFileName, FileMode.Truncate, FileAccess.Write)
                    m_streamWriter = New StreamWriter(fs)
                    m_streamWriter.BaseStream.Seek(0, SeekOrigin.[End])
                End If
                ' WriteLine adds a final newline after the content. The writer and the stream are
                ' closed before the upload so the file can be read.
                m_streamWriter.WriteLine(sb.ToString())
                m_streamWriter.Close()
                fs.Close()
                client.UploadFile(address, SourceFileName)

                ' The local copy is removed only after a successful upload. If UploadFile throws,
                ' the catch block shows the error and the file stays.
                If System.IO.File.Exists(SourceFileName) = True Then
                    File.Delete(SourceFileName)
                End If


            Else
                ShowMessage("File not exported: SFTP upload is not supported.")
            End If
        Catch ex As Exception
            ShowMessage(ex.Message)
        End Try
    End Sub
    Public Sub LoadLogRecords()

    End Sub
    ''' <summary>
    ''' Appends one field's value plus the separator to LogFormat, which is passed by reference,
    ''' choosing the value from the row's drop-down text. Numeric-style fields are padded to the
    ''' length in the row's first textbox. For Punch Date Time that box holds a .NET date format
    ''' string. For Direction the two boxes hold the in and out symbols. Example: Employee Code 45
    ''' with length 6 and Comma appends "000045,".
    ''' </summary>
    Public Function CreateFormat(ByVal objDropDownList As System.Web.UI.WebControls.DropDownList, ByVal objTextBoxField As System.Web.UI.WebControls.TextBox, ByVal objTextField2 As System.Web.UI.WebControls.TextBox, ByVal DeviceId As String, ByVal DeviceName As String, ByVal EmployeeCodeinDevice As String, ByVal EmployeeCode As String, ByVal PunchDateTime As String, ByVal LogDirection As String, ByVal DeviceDirection As String, ByRef LogFormat As String)
        Dim fieldseparator As String = Me.drp_FieldSeprator.Text
        Dim sepa As String = ""
        ' An unrecognised separator name leaves the separator empty, the same as None.
        If fieldseparator = "Comma" Then
            sepa = ","
        ElseIf fieldseparator = "Space" Then
            sepa = " "
        ElseIf fieldseparator = "Tab" Then
            sepa = vbTab
        ElseIf fieldseparator = "None" Then
            sepa = ""
        End If
        If objDropDownList.Text = "Device SerialNumber" Then
            LogFormat = LogFormat & FormatFieldValue(DeviceId, objTextBoxField.Text) & sepa
        ElseIf objDropDownList.Text = "Device Name" Then
            LogFormat = LogFormat & FormatFieldValue(DeviceName, objTextBoxField.Text) & sepa
        ElseIf objDropDownList.Text = "Employee Code" Then
            LogFormat = LogFormat & FormatFieldValue(EmployeeCode, objTextBoxField.Text) & sepa
        ElseIf objDropDownList.Text = "Employee Device Code" Then
            LogFormat = LogFormat & FormatFieldValue(EmployeeCodeinDevice, objTextBoxField.Text) & sepa
        ElseIf objDropDownList.Text = "Punch Date Time" Then
            LogFormat = LogFormat & CDate(PunchDateTime).ToString(objTextBoxField.Text) & sepa
        ElseIf objDropDownList.Text = "Direction" Then

            Dim DirectionIn As String = objTextBoxField.Text
            Dim Directionout As String = objTextField2.Text
            ' For "inout" devices, LogDirection 0 writes the in symbol and 1 writes the out
            ' symbol. Values 2 and 3 add nothing, not even the separator.
            If DeviceDirection = "inout" Then
                If LogDirection = 0 Then
                    LogFormat = LogFormat & DirectionIn & sepa
                ElseIf LogDirection = 1 Then
                    LogFormat = LogFormat & Directionout & sepa
                ElseIf LogDirection = 3 Then
                ElseIf LogDirection = 2 Then

                End If
            ElseIf DeviceDirection = "altinout" Then

                Dim punchdirection As String = ""
                Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' For "altinout" devices, the library looks up the employee's last direction
                ' before this punch, and the opposite symbol is written: after "in" comes the out
                ' symbol. When neither "in" nor "out" comes back, nothing is appended.
                punchdirection = eTimeTrackLiteLibrary.Manage.DeviceManagement.GetLastDirection(PunchDateTime, EmployeeCodeinDevice, objError)
                If punchdirection = "in" Then

                    LogFormat = LogFormat & Directionout & sepa

                ElseIf punchdirection = "out" Then

                    LogFormat = LogFormat & DirectionIn & sepa

                End If

            ElseIf DeviceDirection = "in" Then
                LogFormat = LogFormat & DirectionIn & sepa
            ElseIf DeviceDirection = "out" Then
                LogFormat = LogFormat & Directionout & sepa
            End If

        ElseIf objDropDownList.Text = "Time in Minutes" Then
            Dim TimeinMinutes As String = ""
            ' Minutes since midnight, so a punch at 09:30 gives 9*60+30 = 570. That becomes "0570"
            ' when the length box holds 4.
            TimeinMinutes = FormatFieldValue(CInt(CDate(PunchDateTime).ToString("HH")) * 60 + CInt(CDate(PunchDateTime).ToString("mm")), objTextBoxField.Text)
            LogFormat = LogFormat & TimeinMinutes & sepa
        ElseIf objDropDownList.Text = "Reserved Field" Then
            ' The reserved field's textbox text is written as it is, with no padding.
            Dim ReservedField As String = objTextBoxField.Text
            LogFormat = LogFormat & ReservedField & sepa
        End If
    End Function
    ''' <summary>
    ''' Pads with leading zeros up to the given length and never truncates. So "45" with "6" gives
    ''' "000045", while "1234567" with "4" is unchanged. An empty length returns the value as it is,
    ''' and a non-numeric length makes CInt throw.
    ''' </summary>
    Public Function FormatFieldValue(ByVal FieldValue As String, Fieldlength As String) As String
        If Fieldlength <> "" Then
            FieldValue = FieldValue.PadLeft(CInt(Fieldlength), "0")
        End If
        Return FieldValue
    End Function
    Public Sub ExportToFile(ByVal LogFormat As String, ByVal FileName As String)

    End Sub
    ''' <summary>
    ''' Returns True only when some line of Logs\FileName under the application base folder equals
    ''' LogFormat exactly, and it creates the Logs folder if needed. The resolved path must stay
    ''' inside that folder, so a name that climbs out with ".." returns False. A missing or
    ''' unreadable file, or any other exception, also returns False, which means the caller keeps
    ''' the line.
    ''' </summary>
    Public Function CheckDuplicateValue(ByVal LogFormat As String, ByVal FileName As String) As Boolean
        If Not Directory.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "Logs") Then
            Directory.CreateDirectory(System.AppDomain.CurrentDomain.BaseDirectory & "Logs")
        End If
        Dim LogsFolder As String = System.IO.Path.GetFullPath(System.AppDomain.CurrentDomain.BaseDirectory & "Logs").TrimEnd(System.IO.Path.DirectorySeparatorChar)
        Dim Path As String = System.AppDomain.CurrentDomain.BaseDirectory & "Logs" & "\" & FileName
        Dim b As Boolean = False
        Dim icount As Integer = 0
        Try
            Path = System.IO.Path.GetFullPath(Path)
            If Not Path.StartsWith(LogsFolder & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
            Using sr As StreamReader = File.OpenText(Path)

                Dim ss As String = sr.ReadLine()
                ' Reads the file line by line and stops at the first exact match. The Using block
                ' closes the reader on every exit.
                While (ss IsNot Nothing)
                    If ss = LogFormat Then
                        Return True
                    End If
                    ss = sr.ReadLine()
                End While
                sr.Dispose()
                sr.Close()
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The message is JavaScript-encoded inside an alert. Every call uses the same key "regJSval",
    ''' so only the first message registered in a request is emitted and later calls are ignored.
    ''' </summary>
    Public Sub ShowMessage(ByVal Msg As String)
        Dim scrpt As String = "<script language=JavaScript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(Msg) + "'); </script>"
        Page.RegisterStartupScript("regJSval", scrpt)
    End Sub

End Class
