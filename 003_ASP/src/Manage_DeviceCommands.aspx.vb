Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Public Partial Class Manage_DeviceCommands
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both the session token and the cookie of the same name must exist and match; a missing
        ' or mismatched token sends the request to the logout page.
        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        ' On the first request the device list and both date pickers are filled before the grid is
        ' populated, because PopulateDatagrid reads the selected dates and device.
        If Not IsPostBack Then
            CheckPermission()
            LoadDevice()
            LoadDateInToDateDrp()
            LoadDateInFromDateDrp()

        End If
        ' This runs on every request, including postbacks, so the grid follows the current
        ' dropdown selections.
        PopulateDatagrid()
    End Sub
    Sub CheckPermission()
        Dim UserObj As eTimeTrackLiteLibrary.Data.Admin.User = CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User)
        ' A logged-in user without the "DeviceManagement" permission name is redirected to the
        ' permissions page.
        If Not UserObj.PermissionNameList.Contains("DeviceManagement") Then
            Response.Redirect("~/UserPermissions.aspx")
        End If

    End Sub
    ''' <summary>
    ''' This grid delete handler takes the id from the hidden field rather than from the event's
    ''' record, and writes the outcome text into the record's "Error" field.
    ''' </summary>
    Sub DeleteRecord(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs)
        Dim errObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim DeviceCommandId As Integer = CInt(Hdn_DeviceCommandId.Value)
        eTimeTrackLiteLibrary.Manage.DeviceManagement.DeleteDeviceCommandById(DeviceCommandId, errObj)
        If errObj.Message <> "" Then
            e.Record("Error") = errObj.Message
        Else
            e.Record("Error") = "Device Command Deleted Successfully. "
        End If
    End Sub
    Private Sub LoadDateInToDateDrp()
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_ToDateYYYY, Drp_ToDateMM, Drp_ToDateDD)
        Drp_ToDateDD.SelectedValue = Now.Date.Day
        Drp_ToDateMM.SelectedValue = Now.Date.Month
        Drp_ToDateYYYY.SelectedValue = Now.Date.Year
    End Sub
    Private Sub LoadDateInFromDateDrp()
        eTimeTrackLiteLibrary.Utilities.CommonFunctions.LoadCalender(Drp_FromDateYYYY, Drp_FromDateMM, Drp_FromDateDD)

        ' Any exception while defaulting the from-date to today is ignored, which leaves the
        ' pickers as LoadCalender set them.
        Try
            Drp_FromDateMM.SelectedValue = Now.Date.Month
            Drp_FromDateDD.SelectedValue = Now.Date.Day
            Drp_FromDateYYYY.SelectedValue = Now.Date.Year
        Catch ex As Exception

        End Try

    End Sub
    Private Sub PopulateDatagrid()
        Dim dt As New DataView
        Dim err As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

        ' The picker values are joined as year-month-day text, so a month of 2 with day 30 gives a
        ' string that IsDate rejects below.
        Dim ToDate As String = (Drp_ToDateYYYY.SelectedItem.Value & "-" & Drp_ToDateMM.SelectedItem.Value & "-" & Drp_ToDateDD.SelectedItem.Value)
        Dim FromDate As String = (Drp_FromDateYYYY.SelectedItem.Value & "-" & Drp_FromDateMM.SelectedItem.Value & "-" & Drp_FromDateDD.SelectedItem.Value)


        If Not IsDate(FromDate) OrElse Not IsDate(ToDate) Then
            ShowMessage("Please select a valid date. ")
            Exit Sub
        End If

        ' Equal dates pass this check and give a one-day range.
        If CDate(FromDate) > CDate(ToDate) Then
            ShowMessage("From date should be less than  to date. ")
            Exit Sub
        End If

        Dim whereClause As String = ""
        ' Id 0 is the "All" entry added by LoadDevice and matches every positive DeviceId; an
        ' empty selection falls to the else branch, where Val("") gives 0 and the filter becomes
        ' "DeviceId=0".
        If drp_Devices.SelectedValue <> "" AndAlso CDbl(drp_Devices.SelectedValue) = 0 Then
            whereClause = " DeviceId>0"
        Else
            whereClause = " DeviceId=" & Val(drp_Devices.SelectedValue)

        End If

        ' The range runs from midnight of the from-date through 23:59:59 of the to-date, with #
        ' marking date literals in the filter text given to GetDeviceCommands.
        whereClause &= " and CreationDate>=#" & CDate(FromDate).ToString("yyyy-MM-dd 00:00:00") & "# And CreationDate<=#" & CDate(ToDate).ToString("yyyy-MM-dd 23:59:59") & "# "


        ' On error the grid is not rebound, so it keeps its previous data.
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceCommands(dt, whereClause, err)
        If err.Message <> "" Then
            ShowMessage(err.Message)
            Exit Sub
        End If

        Dg_DeviceCommands.DataSource = dt
        Dg_DeviceCommands.DataBind()
    End Sub
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As System.EventArgs)
        PopulateDatagrid()
    End Sub
    Private Sub LoadDevice()

        Dim err As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim ArrDeviceNames As New ArrayList
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceNamesList(ArrDeviceNames, err)

        If err.Message <> "" Then
            ShowMessage(err.Message)
            Exit Sub
        End If
        ' When no devices come back, the dropdown stays unbound and has no "All" entry.
        If ArrDeviceNames.Count > 0 Then

            Dim DeviceListObj As New eTimeTrackLiteLibrary.Data.Common.RecordList
            DeviceListObj.Id = 0
            DeviceListObj.Name = "All"
            ' Inserting at index 0 makes "All" (Id 0) the first item and so the default selection.
            ArrDeviceNames.Insert(0, DeviceListObj)

            drp_Devices.DataSource = ArrDeviceNames
            drp_Devices.DataValueField = "Id"
            drp_Devices.DataTextField = "Name"
            drp_Devices.DataBind()
        End If
    End Sub

    Protected Sub drp_Devices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drp_Devices.SelectedIndexChanged
        PopulateDatagrid()
    End Sub

    Protected Sub btn_SelectedRecord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_SelectedRecord.Click

        If Dg_DeviceCommands.SelectedRecords IsNot Nothing Then

            Dim ErrMsg As String = ""
            ' Each selected record is deleted separately; a failure does not stop the loop, and
            ' only the last error message is kept for display.
            For Each objRecords As Hashtable In Dg_DeviceCommands.SelectedRecords
                Dim DeviceCommandId As Integer = CInt(objRecords("DeviceCommandId"))
                Dim err As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                eTimeTrackLiteLibrary.Manage.DeviceManagement.DeleteDeviceCommandById(DeviceCommandId, err)
                If err.Message <> "" Then ErrMsg = err.Message
            Next

            If ErrMsg <> "" Then
                ShowMessage(ErrMsg)
            Else
                ShowMessage("Device Command Deleted Successfully. ")
            End If
            ' The grid is refreshed after the deletes whatever their outcome.
            PopulateDatagrid()
        End If

    End Sub
    Sub ShowMessage(ByVal Msg As String)
        Dim Message As String

        ' The message is shown as a browser alert when the page loads; because every call
        ' registers under the same key "regJSval", only the first message registered in a request
        ' is emitted.
        Message = "<script language=JavaScript> alert('" & Msg & "'); </script>"
        Page.RegisterStartupScript("regJSval", Message)

    End Sub
End Class
