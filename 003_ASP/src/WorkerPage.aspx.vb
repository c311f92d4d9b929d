Imports eTimeTrackLiteLibrary
Imports System.Web.UI
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Manage
Imports System.Web.UI.WebControls

''' <summary>
''' A dashboard page that shows employee and device counts and a grid of devices. The grid can be
''' filtered by location and by online/offline status. The last grid result is kept in view state.
''' </summary>
Public Class WorkerPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All setup runs only on the first GET. A missing session token, a missing cookie, or a
    ''' mismatch between them redirects to the logout page. Redirect ends the response, so the
    ''' loading below never runs. LoadFilterLocation must run before PopulateDataGrid, because the
    ''' grid filter reads drp_Location.Text. An empty dropdown would give "" instead of "All" and
    ''' filter on DeviceLocation=''.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then
            If Not Nothing Is Session("AuthToken") AndAlso Not Nothing Is Request.Cookies("AuthToken") Then
                If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                    Response.Redirect("~/LogOut.aspx")
                End If
            Else
                Response.Redirect("~/LogOut.aspx")
            End If
            If Not IsPostBack Then
                Session("TimeInterval") = "30"
                UpdateCountDetails()
                LoadFilterLocation()
                PopulateDataGrid()
            End If
        End If

    End Sub

    ''' <summary>
    ''' "All" goes in first at index 0, so it becomes the default selection that PopulateDataGrid
    ''' treats as no location filter. If the location lookup reports an error, nothing is added, not
    ''' even "All".
    ''' </summary>
    Public Sub LoadFilterLocation()
        Dim objError As New Data.Common.ErrorObj
        Dim LocationList As New ArrayList
        DeviceManagement.GetLocationlist(LocationList, objError)
        If objError.Message = "" Then
            drp_Location.Items.Insert(0, "All")
            For Each va As String In LocationList
                drp_Location.Items.Add(va)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each count label is refreshed straight from EmployeeManagement on every call. Nothing is
    ''' cached between requests.
    ''' </summary>
    Private Sub UpdateCountDetails()
        lblRegEmployees.Text = EmployeeManagement.GetRegisteredEmployeeCount
        lblActiveEmployees.Text = EmployeeManagement.GetActiveEmployeeCount
        lblPrEmployees.Text = EmployeeManagement.GetPresentEmployeeCount
        lblActDevices.Text = EmployeeManagement.GetActiveDevicesCount
        lblInActDevices.Text = EmployeeManagement.GetInActiveDevicesCount
    End Sub

    ''' <summary>
    ''' A device counts as online when its LastPing is no older than five minutes. For example, at
    ''' 10:00:30 the cutoff is 09:55:30, so a ping at 09:57:00 is Online and one at 09:50:00 is
    ''' Offline. The cutoff is converted to a string and back to a Date, which drops fractional
    ''' seconds.
    ''' </summary>
    Public Sub PopulateDataGrid()
        Dim OnlineTimeLimit1 As Date = Date.Now
        Dim OnlineTimeLimit As Date = OnlineTimeLimit1.AddMinutes(-5)
        Dim OnlineTimeLimitString As Date = CDate(OnlineTimeLimit.ToString)

        Dim objErr As New Data.Common.ErrorObj
        Dim filterstring As String = ""
        If drp_Location.Text <> "All" Then
            ' Single quotes are doubled so that a location name containing an apostrophe stays
            ' inside the quoted literal of the filter expression.
            filterstring = " DeviceLocation='" & drp_Location.Text.Replace("'", "''") & "'"
        End If

        Dim DeviceView As New DataView
        DeviceManagement.GetDashboardDeviceDetails(DeviceView, objErr, "LastPing", filterstring)

        If Not DeviceView.Table Is Nothing Then
            ' Uppercase column names are renamed to the mixed-case names used below. The repeated
            ' renames further down still find these columns, because DataColumnCollection lookup
            ' falls back to a case-insensitive match.
            DeviceView.Table.Columns("LASTPING").ColumnName = "LastPing"
            DeviceView.Table.Columns("DEVICEID").ColumnName = "DeviceId"
            If objErr.Message = "" Then
                Try
                    grid_Devices.PageSize = CInt("50")
                Catch ex As Exception
                End Try

                ' Every branch reuses DeviceView itself rather than a copy. "Online" and "Offline"
                ' only set its RowFilter against the five-minute cutoff; any other status shows
                ' all rows.
                Dim datafilteredview As New DataView
                If drp_Status.Text = "Online" Then
                    datafilteredview = DeviceView
                    datafilteredview.RowFilter = "LastPing>='" & CStr(OnlineTimeLimitString) & "'"
                ElseIf drp_Status.Text = "Offline" Then
                    datafilteredview = DeviceView
                    datafilteredview.RowFilter = "LastPing<'" & CStr(OnlineTimeLimitString) & "'"
                Else
                    datafilteredview = DeviceView
                End If
                datafilteredview.Table.Columns("DEVICEID").ColumnName = "DeviceId"
                datafilteredview.Table.Columns("DEVICESNAME").ColumnName = "DeviceSName"
                datafilteredview.Table.Columns("DEVICEFNAME").ColumnName = "DeviceFName"
                datafilteredview.Table.Columns("SERIALNUMBER").ColumnName = "SerialNumber"
                datafilteredview.Table.Columns("LASTPING").ColumnName = "LastPing"
                grid_Devices.DataSource = datafilteredview
                grid_Devices.DataBind()
                ' ToTable copies only the rows that passed the filter into the view-state table.
                ' Setting SerialNumber as the key throws on duplicate serials or a missing column;
                ' that error is swallowed and the table is left without a key.
                dtTempDevices = datafilteredview.ToTable

                Try
                    dtTempDevices.PrimaryKey = New DataColumn() {dtTempDevices.Columns("SerialNumber")}

                Catch ex As Exception

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reruns PopulateDataGrid with whatever location and status are currently selected.
    ''' </summary>
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As System.EventArgs)
        PopulateDataGrid()
    End Sub

    ''' <summary>
    ''' Counts are refreshed before the grid, so both reflect the same click.
    ''' </summary>
    Protected Sub btnUpdate_Click(sender As Object, e As System.EventArgs) Handles btnUpdate.Click
        UpdateCountDetails()
        PopulateDataGrid()

    End Sub


    ''' <summary>
    ''' On first read, the getter creates an empty table and stores it in view state, so callers get
    ''' a table instead of Nothing.
    ''' </summary>
    Private Property dtTempDevices() As DataTable
        Get
            If Me.ViewState("dtTempDevices") Is Nothing Then
                Me.ViewState("dtTempDevices") = New DataTable
            End If
            Return TryCast(Me.ViewState("dtTempDevices"), DataTable)
        End Get
        Set(value As DataTable)
            Me.ViewState("dtTempDevices") = value
        End Set
    End Property

    ''' <summary>
    ''' Non-numeric text makes CInt throw, which resets the interval to "30". For example, " 45 "
    ''' becomes "45", "12.6" rounds to "13", and "abc" becomes "30".
    ''' </summary>
    Protected Sub txt_Interval_TextChanged(sender As Object, e As System.EventArgs) Handles txt_Interval.TextChanged
        Try
            Session("TimeInterval") = CInt(txt_Interval.Text.Trim).ToString
        Catch ex As Exception
            Session("TimeInterval") = "30"
        End Try
    End Sub

End Class
