Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Data
Imports Obout.Grid
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data.Common
Imports Master = eTimeTrackLiteLibrary.Data.Master

Partial Public Class Manage_EmployeeDeviceLogs
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both the session token and the cookie must be present and equal. If either is missing or
        ' they differ, the request goes to the logout page, and Response.Redirect ends the current
        ' response there.
        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If

        ' Every later step casts Session("LoginEmployee"). Without it, the script sends the parent
        ' window to the default page, and Exit Sub stops before any of those casts can run.
        If Session("LoginEmployee") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
            Exit Sub
        End If

        ' Setup runs only on the first request. On postbacks the dropdowns, hidden fields and grid
        ' keep their view-state values, so handlers see what the user picked.
        If Not Page.IsPostBack Then

            hdn_EmployeeName.Value = (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeName

            ' A non-empty department list marks the user as a department head. hdn_LoginEmpName is
            ' set only in this branch, and GenerateTemplates and InsertRecord later use it as the
            ' approver's name.
            If (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeDepartmentList.Count > 0 Then
                hdn_IsDepartmentHead.Value = "true"
                hdn_DepartmentHeadId.Value = (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeId
                hdn_LoginEmpName.Value = (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeName
            Else
                hdn_IsDepartmentHead.Value = "false"
                hdn_DepartmentHeadId.Value = "0"
            End If

            ' The current year and month are the defaults. Together they pick the monthly log
            ' table that PopulateDatagrid queries and that DeleteRecord deletes from.
            txt_Year.Text = Now.Year
            drp_SelectMonth.SelectedValue = Now.Month

            ' The dropdowns are filled before PopulateDatagrid because GetFilterExpression reads
            ' drp_FilterDevice.SelectedValue, and that value comes from the "All" entry LoadDevice
            ' inserts.
            LoadDevice()
            LoadWorkCode()
            LoadDeviceForManualEntries()
            LoadTimings()
            LoadValueInFromAndToDate()
            ' The date and begin-time pickers start locked. InsertRecord reads their values to
            ' build the entry's date and time.
            drp_yyyyFromDate.Disabled = True
            drp_mmFromDate.Disabled = True
            drp_ddFromDate.Disabled = True
            drp_HHBeginTime.Enabled = False
            drp_mmBeginTime.Enabled = False

            PopulateDatagrid()

        End If

    End Sub
    ''' <summary>
    ''' Fills the year, month and day pickers that InsertRecord combines into the entry date.
    ''' </summary>
    Sub LoadValueInFromAndToDate()
        CommonFunctions.LoadCalender(drp_yyyyFromDate, drp_mmFromDate, drp_ddFromDate)
    End Sub
    ''' <summary>
    ''' Fills the hour and minute pickers that InsertRecord appends to the entry date.
    ''' </summary>
    Sub LoadTimings()
        CommonFunctions.LoadTime(drp_HHBeginTime, drp_mmBeginTime)
    End Sub

    ''' <summary>
    ''' Builds the row filter and checks the year text. It then asks the data layer for the
    ''' company's logs for the chosen month and year, and binds the result to the grid. A bad year
    ''' or a data-layer error returns without rebinding, so the grid keeps showing its earlier rows.
    ''' </summary>
    Private Sub PopulateDatagrid()
        Dim err As New ErrorObj()
        Dim objDataView As New DataView()
        Dim FilterExp As String = GetFilterExpression()
        Dim LogYear As String = ""
        If Not TryGetLogYear(LogYear) Then
            Exit Sub
        End If
        Manage.ManualEntryManagement.GetESSEmployeeLogDetailsWithFilterExperession(objDataView, DirectCast(Session("LoginEmployee"), Master.Employee).CompanyId, FilterExp, err, drp_SelectMonth.SelectedValue.ToString(), LogYear)

        If err.Message <> "" Then
        Else

            'For changing the column names

            objDataView.Table.Columns.Item("ISAPPROVED").ColumnName = "IsApproved"
            ' The renamed columns are the keys btn_UpdateSave1_Click reads from each selected grid
            ' record (DeviceId, DeviceSName, DeviceLogId, TableName, IsApproved, LogDate). If a
            ' column with the upper-case name is absent, Item returns nothing and that line fails.
            objDataView.Table.Columns.Item("DEVICEID").ColumnName = "DeviceId"
            objDataView.Table.Columns.Item("DEVICESNAME").ColumnName = "DeviceSName"
            objDataView.Table.Columns.Item("LOGDATE").ColumnName = "LogDate"
            objDataView.Table.Columns.Item("DEVICELOGID").ColumnName = "DeviceLogId"
            objDataView.Table.Columns.Item("TABLENAME").ColumnName = "TableName"
            objDataView.Table.Columns.Item("FILENAME").ColumnName = "FileName"

            Dg_EmployeeLogRecords.DataSource = objDataView
            Dg_EmployeeLogRecords.DataBind()

        End If
    End Sub

    ''' <summary>
    ''' NumberStyles.None accepts digits only: no sign, no separators, and no inner spaces once Trim
    ''' has run. Reformatting the parsed value normalises it, so " 0042 " yields "42", while "-5" or
    ''' "1,000" return False. On failure LogYear is left as the caller passed it.
    ''' </summary>
    Private Function TryGetLogYear(ByRef LogYear As String) As Boolean
        Dim YearValue As Integer
        If Integer.TryParse(txt_Year.Text.Trim(), NumberStyles.None, CultureInfo.InvariantCulture, YearValue) Then
            LogYear = YearValue.ToString(CultureInfo.InvariantCulture)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills drp_DeviceName, whose selected value InsertRecord stores as the entry's DeviceId. On
    ''' an error or an empty list the dropdown is not bound.
    ''' </summary>
    Private Sub LoadDeviceForManualEntries()
        Dim err As New ErrorObj()
        Dim Listrecords As New ArrayList()
        Manage.ManualEntryManagement.GetManualEntriersDeviceList(Listrecords, err, "")
        If err.Message <> "" Then
        Else
            If Listrecords.Count > 0 Then
                drp_DeviceName.DataSource = Listrecords
                drp_DeviceName.DataValueField = "Id"
                drp_DeviceName.DataTextField = "Name"
                drp_DeviceName.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the work-code list whenever the call reports no error, even if the list is empty.
    ''' InsertRecord takes drp_WorkCode.SelectedValue from it.
    ''' </summary>
    Sub LoadWorkCode()
        Dim err As New ErrorObj()
        Dim Listrecords As New ArrayList()
        Manage.WorkCodeManagement.GetWorkCodeNamesList(Listrecords, err)

        If err.Message = "" Then
            drp_WorkCode.DataSource = Listrecords
            drp_WorkCode.DataValueField = "Id"
            drp_WorkCode.DataTextField = "Name"
            drp_WorkCode.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Builds a DataView-style row filter. For company 3, departments 5 and 7, user 9, device 2 and
    ''' status Approved, the result is " CompanyId=3 and  DepartmentId in(5,7) and
    ''' EmployeeId&lt;&gt;9 and  DeviceId = 2 and   IsApproved= -1 and   DeviceLogId &gt;0 ".
    ''' </summary>
    Function GetFilterExpression() As String

        Dim FilterExp As String = " CompanyId=" & DirectCast(Session("LoginEmployee"), Master.Employee).CompanyId & " and "
        Dim departmentList As New ArrayList()
        departmentList = (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeDepartmentList

        FilterExp &= " DepartmentId in("
        ' Each department id is appended with a trailing comma. The Remove below cuts from the
        ' last comma, which needs at least one id in the list: with none, LastIndexOf returns -1
        ' and Remove fails.
        For Each dId As Integer In departmentList
            FilterExp &= dId & ","
        Next

        FilterExp = FilterExp.Remove(FilterExp.LastIndexOf(",")) & ") and "
        ' Excluding the head's own EmployeeId keeps the head's own log entries out of the list.
        FilterExp &= " EmployeeId<>" & (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeId & " and "


        ' A value of 0 is the "All" item LoadDevice inserts, so no device clause is added for it.
        If drp_FilterDevice.SelectedValue <> 0 Then
            FilterExp &= " DeviceId = " & drp_FilterDevice.SelectedValue & " and "
        End If
        ' "All" adds no approval clause. Approved rows are matched as -1 because that is the
        ' integer VB gives True, and CInt(chk_IsApproved.Checked) stores that same value.
        If drp_ApprovedStatus.Text <> "All" Then
            If drp_ApprovedStatus.Text = "Approved" Then
                FilterExp &= "  IsApproved= -1 and "
            Else
                FilterExp &= "  IsApproved=0 and  "
            End If
        End If
        ' This clause has no trailing "and". It closes the expression, because every earlier
        ' clause ends with "and".
        FilterExp &= "  DeviceLogId >0 "
        Return FilterExp

    End Function

    ''' <summary>
    ''' Loads the filter dropdown and puts an "All" entry with Id 0 at index 0, so that entry is
    ''' selected by default. The list is bound only when the data layer returns at least one device.
    ''' </summary>
    Private Sub LoadDevice()
        Dim err As New ErrorObj()
        Dim Listrecords As New ArrayList()
        Manage.ManualEntryManagement.GetDeviceList(Listrecords, err)
        If err.Message <> "" Then
        Else
            If Listrecords.Count > 0 Then
                Dim objAll As New RecordList
                objAll.Id = 0
                objAll.Name = "All"
                Listrecords.Insert(0, objAll)

                drp_FilterDevice.DataSource = Listrecords
                drp_FilterDevice.DataValueField = "Id"
                drp_FilterDevice.DataTextField = "Name"
                drp_FilterDevice.DataBind()


            End If
        End If
    End Sub


    ''' <summary>
    ''' A device change rebuilds the filter and rebinds the grid for the same month and year.
    ''' </summary>
    Protected Sub drp_FilterDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drp_FilterDevice.SelectedIndexChanged
        PopulateDatagrid()
    End Sub
    ''' <summary>
    ''' Deletes one manual entry by the id held in hdn_EmployeeManualEntryId, not by the grid
    ''' record's own fields. The outcome goes back to the grid through the record's "Error" item.
    ''' </summary>
    Public Sub DeleteRecord(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs)
        Dim LogDescription As New Master.AuditLogs
        LogDescription.AuditLogType = "ESSAuditLogs"
        Dim err As New ErrorObj()
        Dim ManualEntryId As Integer = hdn_EmployeeManualEntryId.Value
        Dim LogYear As String = ""
        ' An invalid year stops the handler before any delete or audit entry.
        If Not TryGetLogYear(LogYear) Then
            e.Record.Item("Error") = "Please enter valid Year"
            Exit Sub
        End If
        ' The target table name is "DeviceLogs_", then the selected month value, an underscore,
        ' and the normalised year from TryGetLogYear.
        Dim ManualEntrytable As String = "DeviceLogs_" & drp_SelectMonth.SelectedValue.ToString & "_" & LogYear
        Dim objManualEntryList As New ArrayList()
        objManualEntryList.Add(ManualEntryId)
        Manage.ManualEntryManagement.DeleteManualEntryById(ManualEntryId, err, ManualEntrytable)

        ' An audit entry is written on both failure and success, with the same operation text.
        ' Only the Description and the message returned to the grid differ.
        If err.Message <> "" Then
            LogDescription.UserName = (DirectCast(Session("LoginEmployee"), Master.Employee)).LoginName
            ' hdn_LogDateTime must parse with CDate under the current culture. It is reformatted
            ' with seconds for the audit text.
            LogDescription.OperationType = "Delete Manual Log Entry(" & hdn_EmployeeCode.Value & ": Time " + CDate(hdn_LogDateTime.Value).ToString("yyyy-MM-dd HH:mm:ss") + ")"
            LogDescription.Description = "Failure."
            GenerateAuditLog(LogDescription)
            Manage.AuditLogManagement.AddAuditLogDetails(LogDescription)
            e.Record.Item("Error") = err.Message
        Else
            LogDescription.UserName = (DirectCast(Session("LoginEmployee"), Master.Employee)).LoginName
            LogDescription.OperationType = "Delete Manual Log Entry(" & hdn_EmployeeCode.Value & ": Time " + CDate(hdn_LogDateTime.Value).ToString("yyyy-MM-dd HH:mm:ss") + ")"
            LogDescription.Description = "Success."
            GenerateAuditLog(LogDescription)
            Manage.AuditLogManagement.AddAuditLogDetails(LogDescription)

            e.Record.Item("Error") = "Employee Manual Entry Deleted Successfully. "
        End If

    End Sub
    ''' <summary>
    ''' Despite its name, this handler updates an existing entry through UpdateManualEntryByIdESS.
    ''' It builds the entry from the form, saves it, mails the employee when the status changed or
    ''' stays not approved, and then writes an audit entry.
    ''' </summary>
    Public Sub InsertRecord(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs)
        Dim err As New ErrorObj()
        Dim objManualEntryList As New Master.ManualEntry()


        objManualEntryList.ManualEntryId = hdn_EmployeeManualEntryId.Value

        objManualEntryList.Direction = drp_Direcion.Value

        Dim BeginFromDateStr As String = ""

        Dim BeginFromDate As String = ""

        ' The pieces are joined as year-month-day hour:minute. A combination that
        ' CommonFunctions.ValidateTime rejects shows its error in Lbl_InvalidError, not in the
        ' grid record.
        BeginFromDateStr = drp_yyyyFromDate.Value & "-" & drp_mmFromDate.Value & "-" & drp_ddFromDate.Value & " " & drp_HHBeginTime.SelectedValue & ":" & drp_mmBeginTime.SelectedValue


        If Not CommonFunctions.ValidateTime(BeginFromDateStr) Then
            Lbl_InvalidError.Text = "Please enter valid DateTime"
            Exit Sub
        End If

        ' Round-tripping through the "yyyy-MM-dd HH:mm" format keeps the stored value at minute
        ' precision.
        objManualEntryList.ManualEntryDate = CDate(CDate(BeginFromDateStr).ToString("yyyy-MM-dd HH:mm"))


        objManualEntryList.EmpDeviceId = hdn_EmployeeCodeInDevice.Value
        objManualEntryList.DeviceId = drp_DeviceName.SelectedValue
        objManualEntryList.WorkCode = drp_WorkCode.SelectedValue
        objManualEntryList.EntryStatus = txt_Remarks.Text

        BeginFromDate = ""

        ' The date-only string is checked on its own. It is also passed to GenerateTemplates as
        ' the mail's From Date.
        BeginFromDate = drp_yyyyFromDate.Value & "-" & drp_mmFromDate.Value & "-" & drp_ddFromDate.Value

        If Not CommonFunctions.ValidateTime(BeginFromDate) Then
            e.Record.Item("Error") = "Please enter valid From Date"
            Exit Sub
        End If


        If Not CommonFunctions.ValidateTime(BeginFromDate) Then
            e.Record.Item("Error") = "Please enter valid To Date"
            Exit Sub
        End If



        ' An approver name is stored only when the entry is approved; otherwise EntryBy is
        ' cleared.
        If chk_IsApproved.Checked Then
            objManualEntryList.EntryBy = txt_ApprovedBy.Text
        Else
            objManualEntryList.EntryBy = ""
        End If

        ' CInt(True) is -1 and CInt(False) is 0, which matches the IsApproved= -1 clause in
        ' GetFilterExpression.
        objManualEntryList.IsApproved = CInt(chk_IsApproved.Checked)

        Dim EmpId As Integer = 0

        ' A value of "0" leaves EmpId at 0. The save branch below is then skipped, so nothing is
        ' updated and no message is set.
        If hdn_EmployeeId.Value = "0" Then
        Else
            EmpId = CInt(hdn_EmployeeId.Value)
            objManualEntryList.EmployeeId = CInt(hdn_EmployeeId.Value)
        End If

        objManualEntryList.EntryTableName = hdn_LogTableName.Value
        Dim CreationDateD As String = ""

        ' CreationDateD feeds the "Date Applied" line of the mail, in the same minute format as
        ' CreatedDate.
        Try
            objManualEntryList.CreatedDate = CDate(CDate(hdn_CreateDate.Value).ToString("yyyy-MM-dd HH:mm"))
            CreationDateD = CDate(hdn_CreateDate.Value).ToString("yyyy-MM-dd HH:mm")
        Catch ex As Exception
            objManualEntryList.CreatedDate = CDate("")
            CreationDateD = ""
        End Try

        Dim LogDescription As New Master.AuditLogs
        LogDescription.AuditLogType = "ESSAuditLogs"

        If hdn_EmployeeId.Value = "0" Then

        Else
            Dim EmailBody As String = ""
            Dim StatusStr As String = ""
            ' The audit entry and the mail follow only a save that reports no error. A failed save
            ' just returns the error text to the grid.
            Manage.ManualEntryManagement.UpdateManualEntryByIdESS(objManualEntryList, err)


            If err.Message <> "" Then
                e.Record.Item("Error") = err.Message
            Else
                ' The saved status is compared with the checkbox. A flip gives "Approved" or
                ' "cancel"; for example, "True" saved and the box unchecked gives "cancel". An
                ' unchanged, unapproved entry gives "Not Approved". An unchanged, approved entry
                ' sends no mail and leaves StatusStr empty in the audit text.
                If CBool(hdn_LastApprovedStatus.Value) <> chk_IsApproved.Checked Then


                    StatusStr = "cancel"
                    If chk_IsApproved.Checked Then
                        StatusStr = "Approved"
                    End If

                    'At the time of update if status change, to update the approver log and send mail to employee
                    Dim empDetails = New Master.Employee()
                    Dim errorEF = New ErrorObj()
                    empDetails.EmployeeId = EmpId
                    ' Only EmployeeName from this lookup is used, for the mail heading. errorEF is
                    ' not inspected.
                    Manage.EmployeeManagement.GetEmployeeDetailsById(empDetails, errorEF)

                    ' The approver shown is txt_ApprovedBy. For "cancel", GenerateTemplates
                    ' replaces it with hdn_LoginEmpName.
                    EmailBody = GenerateTemplates(empDetails.EmployeeName, StatusStr, CreationDateD, BeginFromDate, objManualEntryList.ManualEntryDate.ToString("HH:mm"), txt_Remarks.Text, txt_ApprovedBy.Text)
                    Call SendMailToEmployee(EmpId, EmailBody)


                ElseIf CBool(hdn_LastApprovedStatus.Value) = chk_IsApproved.Checked And Not chk_IsApproved.Checked Then


                    StatusStr = "Not Approved"

                    'At the time of update if status change, to update the approver log and send mail to employee
                    Dim empDetails = New Master.Employee()
                    Dim errorEF = New ErrorObj()
                    empDetails.EmployeeId = EmpId
                    Manage.EmployeeManagement.GetEmployeeDetailsById(empDetails, errorEF)

                    ' For "Not Approved", the logged-in head's name is passed as the approver
                    ' instead of txt_ApprovedBy.
                    EmailBody = GenerateTemplates(empDetails.EmployeeName, StatusStr, CreationDateD, BeginFromDate, objManualEntryList.ManualEntryDate.ToString("HH:mm"), txt_Remarks.Text, hdn_LoginEmpName.Value)
                    Call SendMailToEmployee(EmpId, EmailBody)
                End If

                LogDescription.UserName = (DirectCast(Session("LoginEmployee"), Master.Employee)).LoginName
                ' The audit text ends with the status word chosen above, which is empty when no
                ' mail was sent.
                LogDescription.OperationType = "Update Manual Log Entry(" & hdn_EmployeeCode.Value & ": Time " + CDate(hdn_LogDateTime.Value).ToString("yyyy-MM-dd HH:mm:ss") + ":" & StatusStr & ")"
                LogDescription.Description = "Success."
                GenerateAuditLog(LogDescription)
                Manage.AuditLogManagement.AddAuditLogDetails(LogDescription)

                e.Record.Item("Error") = "Manual Entry Updated Successfully. "

            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads the grid with the current device, status, month and year selections.
    ''' </summary>
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As EventArgs)
        PopulateDatagrid()
    End Sub
    ''' <summary>
    ''' Cell 2 is taken to hold the device short name. "Mobile" rows are underlined and all others
    ''' are explicitly set to no underline.
    ''' </summary>
    Protected Sub Dg_EmployeeLogRecords_RowDataBound(ByVal sender As Object, ByVal e As Obout.Grid.GridRowEventArgs) Handles Dg_EmployeeLogRecords.RowDataBound

        If String.IsNullOrEmpty(e.Row.Cells(2).Text) = False Then
            Try
                If e.Row.Cells(2).Text = "Mobile" Then
                    e.Row.Cells(2).Style.Add("text-decoration", "underline")
                Else
                    e.Row.Cells(2).Style.Add("text-decoration", "none")
                End If
            Catch ex As Exception

            End Try

        End If


    End Sub

    ''' <summary>
    ''' Bulk approval. Only selected records from devices 1 or 2, or with short name "Mobile", are
    ''' sent to the update. Afterwards each selected record is checked for a status change and
    ''' mailed, the grid is refreshed, and the count is reported.
    ''' </summary>
    Protected Sub btn_UpdateSave1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_UpdateSave1.Click

        Dim err As New ErrorObj()
        Dim ApprovedBy As String
        Dim LoginEmpName As String
        Dim Remarks As String
        Dim ApprovedEmpId As Integer

        Dim updatedEmpList2 As New ArrayList()
        Dim TableNameArray As New ArrayList()

        If Dg_EmployeeLogRecords.SelectedRecords IsNot Nothing Then
            For Each rec As Hashtable In Dg_EmployeeLogRecords.SelectedRecords
                Dim bolenableEdit As Boolean = False
                Dim DeviceId As String = rec.Item("DeviceId")
                Dim devicesName As String = rec.Item("DeviceSName")
                ' DeviceId is a string here, and VB converts it to a number for these comparisons.
                If DeviceId = 1 Or DeviceId = 2 Then
                    bolenableEdit = True
                ElseIf devicesName = "Mobile" Then
                    bolenableEdit = True
                End If
                If bolenableEdit = True Then
                    ' The two lists grow together, so index i of the id list and index i of the
                    ' table-name list describe the same record.
                    updatedEmpList2.Add(CInt(rec.Item("DeviceLogId")))

                    'Next Code is for TableNameArray
                    TableNameArray.Add(CStr(rec.Item("TableName")))
                End If
            Next
        End If

        LoginEmpName = (DirectCast(Session("LoginEmployee"), Master.Employee)).EmployeeName

        ' The checkbox becomes -1 or 0, the same encoding as IsApproved elsewhere on the page.
        ApprovedEmpId = CInt(chk_IsApproved_Bulk.Checked)
        Remarks = hdn_Remarks.Value
        ApprovedBy = hdn_ApprovedBy.Value

        'Extra column (Log Table Name Column)

        Manage.EmployeeManagement.UpdateMultipleEmployeeEntries(updatedEmpList2, ApprovedEmpId, Remarks, "ManualLog", ApprovedBy, LoginEmpName, TableNameArray, err)

        ' In VB, comparing a string with Nothing treats Nothing as "", so an empty message also
        ' counts as success.
        If err.Message = Nothing Then
            Dim CreationDate As String
            Dim PrevApprovedStatus As Integer
            Dim FromDate As String
            Dim LogTime As String


            ' Any exception in the mail loop stops the remaining mails silently. The grid refresh
            ' and the message still run.
            Try

                For Each rec As Hashtable In Dg_EmployeeLogRecords.SelectedRecords
                    Try
                        CreationDate = CDate(rec.Item("CreatedDate")).ToString("yyyy-MM-dd HH:mm")
                    Catch ex As Exception
                        CreationDate = ""
                    End Try
                    ' The grid's IsApproved value is turned into -1 or 0 so it can be compared
                    ' with the checkbox in the same encoding.
                    PrevApprovedStatus = CInt(CBool(rec.Item("IsApproved")))

                    FromDate = CDate(rec.Item("LogDate")).ToString("yyyy-MM-dd")
                    LogTime = CDate(rec.Item("LogDate")).ToString("HH:mm")

                    Dim EmailBody As String = ""
                    Dim StatusStr As String = ""

                    ' Example: a record with IsApproved true (-1) and the bulk box unchecked (0)
                    ' gives "cancel", and the mail subject becomes "Cancelled".
                    If PrevApprovedStatus <> CInt(chk_IsApproved_Bulk.Checked) Then
                        StatusStr = "cancel"
                        If chk_IsApproved_Bulk.Checked Then
                            StatusStr = "Approved"
                        End If

                        'At the time of update if status change, to update the approver log and send mail to employee
                        Dim empDetails = New Master.Employee()
                        err = New ErrorObj()
                        empDetails.EmployeeId = CInt(rec.Item("EmployeeId"))
                        Manage.EmployeeManagement.GetEmployeeDetailsById(empDetails, err)

                        ' The remarks and approver come from the hidden fields the bulk window
                        ' fills, so every mailed record in one run gets the same text.
                        EmailBody = GenerateTemplates(empDetails.EmployeeName, StatusStr, CreationDate, FromDate, LogTime, hdn_Remarks.Value, hdn_ApprovedBy.Value)
                        Call SendMailToEmployeeBulk(empDetails.EmployeeId, EmailBody, CBool(PrevApprovedStatus), chk_IsApproved_Bulk.Checked)

                    ElseIf PrevApprovedStatus = CInt(chk_IsApproved_Bulk.Checked) And Not chk_IsApproved_Bulk.Checked Then
                        StatusStr = "Not Approved"
                        'At the time of update if status change, to update the approver log and send mail to employee
                        Dim empDetails = New Master.Employee()
                        err = New ErrorObj()
                        empDetails.EmployeeId = CInt(rec.Item("EmployeeId"))
                        Manage.EmployeeManagement.GetEmployeeDetailsById(empDetails, err)

                        Dim Noofdays1 As Integer = CInt(DateDiff(DateInterval.Day, CDate(rec.Item("FromDate")), CDate(rec.Item("ToDate")))) + 1


                        EmailBody = GenerateTemplates(empDetails.EmployeeName, StatusStr, CreationDate, FromDate, LogTime, hdn_Remarks.Value, hdn_ApprovedBy.Value)
                        Call SendMailToEmployeeBulk(empDetails.EmployeeId, EmailBody, CBool(PrevApprovedStatus), chk_IsApproved_Bulk.Checked)
                    End If

                Next

            Catch ex As Exception

            End Try

            ' The grid is rebound so the updated statuses show.
            Call PopulateDatagrid()


            ' The count is of records passed to the bulk update, which can be fewer than the
            ' records selected.
            ShowMessage(updatedEmpList2.Count & " Employees Manual Entry Status Updated Successfully")

        End If
        ' The bulk window is set not to show on the next render, whether or not the update
        ' succeeded.
        Me.Wnd_UpdateWhcichEmpDetails.VisibleOnLoad = False
    End Sub
    ''' <summary>
    ''' Msg is placed inside a single-quoted JavaScript alert. The fixed key "regJSval" means only
    ''' the first script registered in a request is emitted.
    ''' </summary>
    Public Sub ShowMessage(ByVal Msg As String)
        Dim CosReport As String = "<script language=JavaScript> alert('" + Msg + "'); </script>"
        Page.RegisterStartupScript("regJSval", CosReport)
    End Sub
#Region "Methods for Sending Mail Generation of Templates"
    ''' <summary>
    ''' Builds the HTML body of the status mail as a three-column table. FromDate and LogTime are
    ''' parsed again with CDate, so callers pass them as "yyyy-MM-dd" and "HH:mm" strings. The other
    ''' values are inserted into the markup as given.
    ''' </summary>
    Function GenerateTemplates(ByVal EmpName As String, ByVal ManualEntryStatus As String, ByVal DateApplied As String, ByVal FromDate As String, ByVal LogTime As String, ByVal ApprovalRemarks As String, ByVal ApprovedBy As String) As String
        Dim MailItemTemplate As String = ""

        Dim ApprovedStatus As String
        ' "cancel" maps to "Cancelled By" and "Not Approved" to "Not Approved By". Any other
        ' status, including "Approved", maps to "Approved by".
        ApprovedStatus = IIf(ManualEntryStatus = "cancel", "Cancelled By", IIf(ManualEntryStatus = "Not Approved", "Not Approved By", "Approved by"))
        ' For a cancellation, the approver row shows the logged-in head's name, whatever the
        ' caller passed.
        If ManualEntryStatus = "cancel" Then
            ApprovedBy = hdn_LoginEmpName.Value
        End If

        MailItemTemplate &= "<table cellspacing='0' cellpadding='0' style='border-left: #999999 thin solid; border-right: #999999 thin solid; '>"
        MailItemTemplate &= "<tr style='background-color:#80C0FF;'>"
        MailItemTemplate &= "<td colspan='3' align='center' style='height: 26px'>" & _
                          "&nbsp; <strong>" & EmpName & "</strong></td>"
        MailItemTemplate &= "</tr>"
        MailItemTemplate &= "<tr>" & _
                    "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                    " height: 26px;'><b>Manual Entry Status:&nbsp;</b>" & ManualEntryStatus & "&nbsp;&nbsp;</td>" & _
                    "<td style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & "height: 26px;'><b>Date Applied:&nbsp;</b>" & DateApplied & "&nbsp;&nbsp;</td>" & _
                "</tr>" & _
               "<tr>" & _
                    "<td colspan='3' style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                    "height: 26px;'><b>From Date:&nbsp;</b>" & CDate(FromDate).ToString("dd-MMM-yyyy") & "&nbsp;&nbsp;</td>" & _
               "</tr>" & _
               "<tr>" & _
                    "<td colspan='3' style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                    "height: 26px;'><b>Begin Time:&nbsp;</b>" & CDate(LogTime).ToString("HH:mm") & "&nbsp;&nbsp;</td>" & _
               "</tr>"


        MailItemTemplate &= "<tr>" & _
                 "<td style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                 "height: 26px;'><b>Approval Remarks</b></td>" & _
                 "<td colspan='2' style='width:350px;font-family: Verdana;font-size: 11px;color: #000000;'>" & ApprovalRemarks & "</td>" & _
            "</tr>"
        MailItemTemplate &= "<tr>" & _
                            "<td style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                    "height: 26px;'><b>" & ApprovedStatus & "</b></td>" & _
                    "<td style='font-family: Verdana;font-size: 11px;color: #000000;" & vbTab & _
                    "height: 26px;'>" & ApprovedBy & "&nbsp;&nbsp;</td>" & _
             "</tr>"
        MailItemTemplate &= "<tr style='background-color:#80C0FF;'>" & _
           "<td colspan='3' align='center' style='height: 26px'>&nbsp; </td></tr>"
        MailItemTemplate &= "</table>"
        Return MailItemTemplate
    End Function
    ''' <summary>
    ''' Mails the single-entry outcome. It rebuilds the subject's status from the hidden saved
    ''' status and the checkbox, using the same rules InsertRecord used to choose the body. Sending
    ''' errors are swallowed so the successful update is still reported.
    ''' </summary>
    Sub SendMailToEmployee(ByVal EmployeeId As Integer, ByVal MailContent As String)
        Dim Status As String
        Status = "Cancelled"
        ' Unchanged and unapproved gives "Not Approved". Otherwise a checked box gives "Approved",
        ' and the remaining case, approved then unchecked, stays "Cancelled".
        If CBool(hdn_LastApprovedStatus.Value) = chk_IsApproved.Checked And Not chk_IsApproved.Checked Then
            Status = "Not Approved"
        ElseIf chk_IsApproved.Checked Then
            Status = "Approved"
        End If
        Dim Employee = New Master.Employee()

        Employee.EmployeeId = EmployeeId
        Dim Errorobj As New ErrorObj()
        ' The recipient address comes from this lookup's Email. Errorobj is not inspected before
        ' sending.
        Manage.EmployeeManagement.GetEmployeeotherDetailsById(Employee, Errorobj)

        Dim Subject As String = "Your Manual Log request has been " & Status
        Dim MailTo As String = ""

        MailTo = Employee.Email
        Try
            Dim res As String = Manage.MailManagement.Sendmail(MailTo, Subject, MailContent, True, False)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Bulk counterpart of SendMailToEmployee. The previous and current flags are passed in because
    ''' each record has its own saved status. For example, False and False give "Not Approved", True
    ''' and False give "Cancelled", and any current True gives "Approved".
    ''' </summary>
    Sub SendMailToEmployeeBulk(ByVal EmployeeId As Integer, ByVal MailContent As String, ByVal PrevApproved As Boolean, ByVal CurApproved As Boolean)
        Dim Status As String
        Status = "Cancelled"
        If PrevApproved = CurApproved And Not CurApproved Then
            Status = "Not Approved"
        ElseIf CurApproved Then
            Status = "Approved"
        End If
        Dim Employee = New Master.Employee()

        Employee.EmployeeId = EmployeeId
        Dim Errorobj As New ErrorObj()
        Manage.EmployeeManagement.GetEmployeeotherDetailsById(Employee, Errorobj)

        Dim Subject As String = "Your Manual Log request has been " & Status
        Dim MailTo As String = ""

        MailTo = Employee.Email
        Try
            Dim res As String = Manage.MailManagement.Sendmail(MailTo, Subject, MailContent, True, False)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stamps the audit entry with the client IP, a 12-hour timestamp with AM/PM, and the page URL.
    ''' Callers run it before AddAuditLogDetails so these fields are filled when the entry is
    ''' stored.
    ''' </summary>
    Private Sub GenerateAuditLog(ByRef objAuditLog As Master.AuditLogs)
        Dim IPAddress As String = CommonFunctions.GetIpAddress()
        objAuditLog.IPAddress = IPAddress
        objAuditLog.LogDateTime = DateTime.Now.ToString("yyyy-MM-dd hh:mm:ss tt")
        objAuditLog.URLDetail = Request.Url.AbsoluteUri.ToString()
    End Sub
#End Region
End Class
