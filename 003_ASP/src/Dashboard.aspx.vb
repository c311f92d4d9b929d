Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Manage
Imports System.Data
Imports Obout.Grid.Grid
Partial Public Class Dashboard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On the first request this makes the date box read-only, defaults it to today, fills the
    ''' device list and shows the counts. LoadLogs runs on every request, postbacks included. Load
    ''' fires before click handlers, so on a Go postback LoadLogs runs here and again in
    ''' btnGo_Click.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            txtFromDate.Attributes.Add("readonly", "readonly")
            ' The yyyy-MM-dd text in this box is what LoadLogs passes to GetDeviceLogsasPerDate.
            txtFromDate.Text = Now.ToString("yyyy-MM-dd")
            LoadDevice()
            UpdateCountDetails()
        End If
        LoadLogs()


    End Sub

    Protected Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Response.Redirect("Default.aspx")
    End Sub
    ''' <summary>
    ''' The list is bound only when the lookup reports no error and returns at least one device.
    ''' Otherwise the dropdown keeps no items.
    ''' </summary>
    Private Sub LoadDevice()

        Dim err As New Data.Common.ErrorObj
        Dim arrDevices As New ArrayList
        Manage.ManualEntryManagement.GetDeviceList(arrDevices, err, "")
        If err.Message = "" Then

            If arrDevices.Count > 0 Then
                Dim oItem As New Data.Common.RecordList
                ' Id 0 is the placeholder that btnGo_Click and LoadLogs treat as "no device
                ' chosen".
                oItem.Id = 0
                oItem.Name = "--Select--"
                arrDevices.Insert(0, oItem)
                ddlDevice.DataSource = arrDevices
                ddlDevice.DataValueField = "Id"
                ddlDevice.DataTextField = "Name"
                ddlDevice.DataBind()
            End If
        End If
    End Sub

    Protected Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        lblError.Text = ""

        ' SelectedValue is empty when LoadDevice never bound any items.
        If ddlDevice.SelectedValue = "" Then
            lblError.Text = "Please select device"
            Return
        End If
        If ddlDevice.SelectedValue = "0" Then
            lblError.Text = "Please select device"
            Return
        End If

        If txtFromDate.Text = "" Then
            lblError.Text = "Please select date"
            Return
        End If
        LoadLogs()
    End Sub
    ''' <summary>
    ''' Fills the three labels straight from the library counts, once per first load.
    ''' </summary>
    Private Sub UpdateCountDetails()

        lblRegEmployees.Text = Manage.EmployeeManagement.GetRegisteredEmployeeCount()
        lblPrEmployees.Text = Manage.EmployeeManagement.GetPresentEmployeeCount()
        lblActDevices.Text = Manage.EmployeeManagement.GetActiveDevicesCount()

    End Sub
    Private Sub LoadLogs()

        Try

            ' Value 0 is the placeholder row, so no grid is built until a real device is selected.
            If ddlDevice.SelectedValue = 0 Then
                Exit Sub
            End If
            Dim dvEmployee As New DataView
            Dim dtEmployees As New DataTable
            Dim err As New Data.Common.ErrorObj
            Dim dvLogs As New DataView
            Dim dvLogsGroup As New DataTable
            Manage.EmployeeManagement.GetAllEmployees(dvEmployee, " EmployeeId>0 ", err, " asc")
            ' On an employee lookup error the method returns without a message, leaving the grid
            ' as last bound.
            If err.Message <> "" Then
                Exit Sub
            End If
            err = New Data.Common.ErrorObj
            Manage.EmployeeManagement.GetDeviceLogsasPerDate(dvLogs, txtFromDate.Text, ddlDevice.SelectedValue.ToString(), err)
            ' The distinct flag keeps one row per UserId and LogDate pair, so repeated identical
            ' logs count as a single punch.
            dvLogsGroup = dvLogs.ToTable(True, "UserId", "LogDate")
            dtEmployees = dvEmployee.ToTable()
            dtEmployees.Columns.Add("Punches", GetType(String))
            For i As Integer = 0 To dtEmployees.Rows.Count - 1
                Dim sPunches As String = ""
                Try

                    ' The employee's device code is matched as text against UserId in the grouped
                    ' logs.
                    Dim row() As DataRow = dvLogsGroup.Select("UserId='" & dtEmployees.Rows(i).Item("EmployeeCodeInDevice").ToString() & "'")
                    For k As Integer = 0 To row.Length - 1
                        ' Two logs at 09:02:11 and 18:30:05 build "09:02:11,18:30:05,", and the
                        ' trailing comma is trimmed below.
                        sPunches += CDate(row(k).Item("LogDate").ToString()).ToString("HH:mm:ss") + ","
                    Next
                    sPunches = sPunches.TrimEnd(","c)
                Catch ex As Exception

                End Try


                ' If the block above throws, the value stored here is whatever had been built so
                ' far, possibly empty.
                dtEmployees.Rows(i).Item("Punches") = sPunches
            Next
            ' Descending text order puts employees with punches before those with none, ranked by
            ' the text of their first punch time.
            dtEmployees.DefaultView.Sort = "Punches desc"
            DG_DeviceLogRecords.DataSource = dtEmployees
            DG_DeviceLogRecords.DataBind()
        Catch ex As Exception
            ' Any failure while building the grid is shown to the user through lblError.
            lblError.Text = ex.Message
        End Try

    End Sub


End Class
