' Shows one day's temperature and mask device logs in a grid, filtered by device, record type and
' user registration. Page_Load checks the login token, fills the device list and the two code
' lookups on the first request only, then runs LoadLogs on every request. LoadLogs builds a
' criteria string from the query string and the page controls, fetches the rows through the
' library and binds them. Row binding then swaps the code values in two columns for their text
' from the shared lookups.
Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary
Imports System.Globalization


Partial Class Manage_Covid19DeviceLogList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by every instance of the page, so a first request by any user replaces the contents
    ''' seen by all of them.
    ''' </summary>
    Private Shared dictVerifyMode As New Dictionary(Of String, String)
    Private Shared dictAttendanceState As New Dictionary(Of String, String)
    Private strDeviceError As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session token must equal the AuthToken cookie. A missing token on either side, or a
        ' mismatch, sends the user to the logout page.
        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                'Force user to login
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        If Not IsPostBack Then
            LoadDevice()
            LoadAttendanceStates()
            LoadVerificationMode()
            ' Kept as a string in the session and passed to the library as the row limit for each
            ' fetch.
            Session("DataLimit") = "50"
        End If
        LoadLogs()
        If (DG_DeviceLogRecords.PageSize * (DG_DeviceLogRecords.CurrentPageIndex + 1)) >= CInt(Session("DataLimit").ToString()) Then

        End If

    End Sub

    Private Sub LoadVerificationMode()
        ' Filled into a new dictionary and only then assigned to the field, so readers see either
        ' the old complete lookup or the new one.
        Dim newVerifyMode As New Dictionary(Of String, String)
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetVerificationMode(newVerifyMode, Nothing)
        dictVerifyMode = newVerifyMode
    End Sub
    Private Sub LoadAttendanceStates()
        Dim newAttendanceState As New Dictionary(Of String, String)
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetAttendanceStates(newAttendanceState)
        dictAttendanceState = newAttendanceState
    End Sub
    Private Sub LoadDevice()
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim arrDevices As New ArrayList
        Dim Condition As String = ""
        ' Limits the list to devices whose FaceDeviceType is FaceTMP or ExternalTMP.
        Condition = " where (FaceDeviceType='FaceTMP' or FaceDeviceType='ExternalTMP') "

        eTimeTrackLiteLibrary.Manage.ManualEntryManagement.GetDeviceList(arrDevices, objError, Condition)
        If Not objError.Message = "" Then
            ' Not shown here; LoadLogs copies it into lblError later in the same request.
            strDeviceError = objError.Message
        ElseIf arrDevices.Count > 0 Then
            Dim objRecord As New eTimeTrackLiteLibrary.Data.Common.RecordList
            objRecord.Id = 0
            objRecord.Name = "All"
            ' Id 0 is placed first as the "All" choice. If no devices are returned, the drop-down
            ' is not bound at all.
            arrDevices.Insert(0, objRecord)
            drp_Devices.DataSource = arrDevices
            drp_Devices.DataValueField = "Id"
            drp_Devices.DataTextField = "Name"
            drp_Devices.DataBind()
        End If

    End Sub
    Private Sub LoadLogs()
        ' The query string must carry SelectedDate, RecordsType and MaxTemp.
        Dim selectedDate As String = Request.QueryString("SelectedDate").ToString
        selectedDate = CDate(selectedDate).ToString("yyyy-MM-dd")
        ' For example, 2021-03-05 gives DeviceLogs_3_2021, because the month is not zero-padded.
        Dim tableName As String = "DeviceLogs_" & Convert.ToDateTime(selectedDate).Month & "_" & Convert.ToDateTime(selectedDate).Year
        lblError.Text = strDeviceError
        Dim sqlCrit As String = ""
        ' Hash-delimited date literals cover the whole day, from 00:00 to 23:59:59.
        sqlCrit &= " dl.LogDate >= #" & Convert.ToDateTime(selectedDate).ToString("yyyy-MM-dd") & " 00:00 # And "
        sqlCrit &= " dl.LogDate <= #" & Convert.ToDateTime(selectedDate).ToString("yyyy-MM-dd") & " 23:59:59 #  "
        Dim RecordsType As String = Request.QueryString("RecordsType").ToString
        Dim MaxTemp As String = Request.QueryString("MaxTemp").ToString
        Dim maxTempValue As Double
        ' MaxTemp is parsed with the invariant culture, so "37.5" stays "37.5", while any text
        ' that does not parse becomes 0.
        If Double.TryParse(MaxTemp, NumberStyles.Float, CultureInfo.InvariantCulture, maxTempValue) Then
            MaxTemp = maxTempValue.ToString(CultureInfo.InvariantCulture)
        Else
            MaxTemp = "0"
        End If
        If RecordsType = "Normal" Then
            ' "Normal" means at or below MaxTemp, and also excludes any user who has an approved
            ' (IsApproved=-1) reading above MaxTemp that day in the month's table.
            sqlCrit &= "  and dl.BodyTemperature<=" & MaxTemp & " and (d.FaceDeviceType='FaceTMP' or d.FaceDeviceType='ExternalTMP') and dl.UserId not in (select  UserId from " & tableName & " where BodyTemperature>" & MaxTemp & " and IsApproved=-1 and  Logdate>=#" & Convert.ToDateTime(selectedDate).ToString("yyyy-MM-dd 00:00") & "#  and LogDate<=#" & Convert.ToDateTime(selectedDate).ToString("yyyy-MM-dd 23:59:59") & "# ) "

        ElseIf RecordsType = "High" Then
            sqlCrit &= " and dl.BodyTemperature>" & MaxTemp & " and (d.FaceDeviceType='FaceTMP' or d.FaceDeviceType='ExternalTMP') "
        Else
            ' Any RecordsType other than Normal or High selects mask-off records, whatever their
            ' temperature.
            sqlCrit &= " and  dl.IsMaskOn=0 and (d.FaceDeviceType='FaceTMP' or d.FaceDeviceType='ExternalTMP')  "
        End If

        ' Any other choice adds no user filter. A UserId that is null, empty, "0" or a single
        ' space counts as unregistered.
        If ddl_Users.Text = "Registered" Then
            sqlCrit &= " and  ((dl.UserId IS NOT NULL) and (dl.UserId<>'') and (dl.UserId<>'0') and (dl.UserId<>' ')) "
        ElseIf ddl_Users.Text = "UnRegistered" Then
            sqlCrit &= " and  ((dl.UserId IS NULL) Or (dl.UserId='') Or (dl.UserId='0') Or (dl.UserId=' ')) "
        End If
        Dim dvDeviceLogRecords As New DataView
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetCovid19DeviceLogListForWeb(dvDeviceLogRecords, Convert.ToDateTime(selectedDate).Month.ToString(), Convert.ToDateTime(selectedDate).Year.ToString(), drp_Devices.SelectedValue.ToString, objError, Session("DataLimit").ToString, sqlCrit, ddlSortBy.SelectedValue.ToString, ddlSortOrder.SelectedValue.ToString)
        If Not objError.Message = "" Then
            lblError.Text = objError.Message
        Else
            Try
                ' If txtPageSize does not hold a whole number, the grid keeps its current page
                ' size.
                DG_DeviceLogRecords.PageSize = CInt(txtPageSize.Text)
            Catch ex As Exception

            End Try
            ' The returned columns have upper-case names. They are renamed to the mixed-case names
            ' before binding.
            dvDeviceLogRecords.Table.Columns("DEVICELOGID").ColumnName = "DeviceLogId"
            dvDeviceLogRecords.Table.Columns("LONGITUDE").ColumnName = "Longitude"
            dvDeviceLogRecords.Table.Columns("LATITUDE").ColumnName = "Latitude"
            dvDeviceLogRecords.Table.Columns("TABLENAME").ColumnName = "TableName"
            dvDeviceLogRecords.Table.Columns("FILENAME").ColumnName = "FileName"
            dvDeviceLogRecords.Table.Columns("ISMASKON").ColumnName = "IsMaskOn"
            DG_DeviceLogRecords.DataSource = dvDeviceLogRecords
            DG_DeviceLogRecords.DataBind()
        End If
    End Sub
    Protected Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        LoadLogs()
    End Sub
    Protected Sub DG_DeviceLogRecords_RowDataBound(sender As Object, e As Obout.Grid.GridRowEventArgs) Handles DG_DeviceLogRecords.RowDataBound
        ' Cell 8 holds a verification mode code. A code missing from the lookup throws
        ' KeyNotFoundException, which is caught and leaves the cell blank.
        If Not String.IsNullOrEmpty(e.Row.Cells(8).Text) Then
            Try
                e.Row.Cells(8).Text = dictVerifyMode(e.Row.Cells(8).Text)
            Catch ex As Exception
                e.Row.Cells(8).Text = ""
            End Try
        End If
        ' Cell 7 holds an attendance state code and is translated the same way.
        If Not String.IsNullOrEmpty(e.Row.Cells(7).Text) Then
            Try
                e.Row.Cells(7).Text = dictAttendanceState(e.Row.Cells(7).Text)
            Catch ex As Exception
                e.Row.Cells(7).Text = ""
            End Try
        End If
    End Sub

End Class
