Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common

Partial Class Manage_EmployeeOTRegister
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session("ShiftEdit") = "Edit"

        If Session("AuthToken") IsNot Nothing AndAlso Request.Cookies("AuthToken") IsNot Nothing Then
            If Not Session("AuthToken").ToString().Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Permission is checked on postbacks too, so a user who loses the AttendanceLogs
            ' permission is redirected on their next action.
            CheckPermission()
            If Not Page.IsPostBack Then
                ' The overtime note controls appear only while a row is being edited; the edit,
                ' cancel and update handlers switch them on and off.
                lbl_Note.Visible = False
                chk_Note.Visible = False

                ' The dropdowns must be filled, and loadDefaults must pick the month and year,
                ' before PopulateDatagrid reads those selections to build the date it queries.
                LoadCompany()
                LoadDepartment()
                LoadDesignation()
                LoadStatus()
                LoadEmployementType()
                loadDefaults()
                ' Set after LoadStatus has bound its list, so the first load shows only working
                ' employees.
                drpStatus.SelectedValue = "Working"
                PopulateDatagrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a condition from the search controls, writes it into the ByRef argument and returns
    ''' the same text. Each active filter appends its clause plus " and ", and the fixed EmployeeId
    ''' clause closes the chain so it never ends in a dangling "and". For example code E1 with
    ''' department 4 gives " Employees.EmployeeCode = 'E1' and  Departments.DepartmentId=4 and
    ''' Employees.EmployeeId &gt;0 ".
    ''' </summary>
    Public Function GenerateFilterExpression(ByRef FilterExpression As String) As String
        FilterExpression = ""

        If Not Trim(txtCode.Text) = "" Then
            ' Single quotes in text values are doubled so a value containing an apostrophe stays
            ' inside its SQL string literal.
            FilterExpression = FilterExpression & " Employees.EmployeeCode = '" & Replace(Trim(txtCode.Text), "'", "''") & "' and "
        End If
        If Not Trim(txtName.Text) = "" Then
            FilterExpression = FilterExpression & " Employees.EmployeeName Like '%" & Replace(txtName.Text, "'", "''") & "%' and "
        End If
        ' A value of 0 is the "All" entry and adds no clause.
        If Not drpDepartment.SelectedValue = 0 Then
            FilterExpression = FilterExpression & " Departments.DepartmentId=" & drpDepartment.SelectedValue & " and "
        End If
        If Not drpCompny.SelectedValue = 0 Then
            FilterExpression = FilterExpression & " Companies.CompanyId=" & drpCompny.SelectedValue & " and "
        End If
        If drpStatus.SelectedValue <> "All" Then
            FilterExpression = FilterExpression & " Employees.Status = '" & Replace(drpStatus.SelectedValue, "'", "''") & "' And "
        End If
        If drpEmployment.SelectedValue <> "All" Then
            FilterExpression = FilterExpression & " Employees.EmployementType = '" & Replace(drpEmployment.SelectedValue, "'", "''") & "' And "
        End If
        ' "All" is the first entry LoadDesignation puts in the list, and choosing it skips the
        ' designation clause.
        If drpDesignation.Text <> "All" Then
            FilterExpression = FilterExpression & " Employees.Designation = '" & Replace(drpDesignation.Text, "'", "''") & "' And "
        End If


        FilterExpression = FilterExpression & "  Employees.EmployeeId >0 "
        Return FilterExpression
    End Function

    ''' <summary>
    ''' Fetches the month's overtime data for the selected month and year, passing the login user's
    ''' company list and visibility flag along with the filter, then binds it to the grid.
    ''' </summary>
    Private Sub PopulateDatagrid()
        Dim i As Integer = 0

        Dim objEmp As New eTimeTrackLiteLibrary.Manage.EmployeeManagement
        Dim mydate As New DateTime(drpYear.SelectedValue, drpMonth.SelectedValue, 1, 0, 0, 0)
        ' The loaded month and year are kept in labels so RowUpdating saves against the month the
        ' grid shows, even if the dropdowns have changed since.
        lblMonth.Text = mydate.Month
        lblYear.Text = mydate.Year

        Dim objDataSet As New DataSet
        Dim objErr As New ErrorObj
        Dim FilterExpression As String = ""
        GenerateFilterExpression(FilterExpression)
        eTimeTrackLiteLibrary.Manage.AttendenceManagement.GetEmployeeAttendanceOvertimeDetails(objDataSet, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, FilterExpression, objErr, mydate)
        ' On a library error or a result with no tables the grid is cleared and the column
        ' adjustments are skipped.
        If Not objErr.Message = "" OrElse objDataSet.Tables.Count = 0 Then
            dg_AttendanceLogsForOT.DataSource = Nothing
            dg_AttendanceLogsForOT.DataBind()
            Exit Sub
        End If
        ' Day d sits in grid column d + 2, so the zero-based day index i maps to column i + k
        ' after the three leading columns.
        Dim k As Integer = 3
        i = 28
        ' Days 1 to 28 exist in every month, so only the columns for days 29 to 31 are toggled;
        ' this loop shows those the month has. A 30-day month leaves i at 30; for a 28-day month
        ' the loop does not run and i stays 28.
        For i = i To System.DateTime.DaysInMonth(mydate.Year, mydate.Month) - 1
            Dim chk As Integer = (i) + k
            dg_AttendanceLogsForOT.Columns(chk).Visible = True
        Next
        ' For each day the month lacks, empty day and OT columns are added to the table, e.g. "29"
        ' and "OT29" in a 28-day February, so fields bound to those days still exist, and the
        ' matching grid column is hidden. A 30-day month adds only "31" and "OT31" and hides
        ' column 33.
        While i < 31
            Dim str As String = "OT" & i + 1
            Dim column As New DataColumn(i + 1)
            objDataSet.Tables(0).Columns.Add(column)
            Dim column1 As New DataColumn(str)
            objDataSet.Tables(0).Columns.Add(column1)
            Dim chk As Integer = (i) + k
            dg_AttendanceLogsForOT.Columns(chk).Visible = False
            i += 1
        End While
        dg_AttendanceLogsForOT.DataSource = objDataSet
        dg_AttendanceLogsForOT.DataBind()
    End Sub

    Private Sub LoadCompany()
        Dim objErrCompany As New ErrorObj
        Dim ArrCompany As New ArrayList
        Dim objRecordList As New RecordList
        ' Id 0 named "All" comes first, which GenerateFilterExpression treats as no company
        ' filter; the library call then receives the list with the user's access settings.
        objRecordList.Id = 0
        objRecordList.Name = "All"
        ArrCompany.Add(objRecordList)
        eTimeTrackLiteLibrary.Manage.CompanyManagement.GetCompanyNamesList(ArrCompany, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).AccessInvisible, CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).CompanyIdList, objErrCompany)
        ' On a failure the dropdown falls back to a single "All" item so the filter still has a 0
        ' value.
        If Not objErrCompany.Message = "" Then
            drpCompny.Items.Clear()
            drpCompny.Items.Add(New ListItem("All", "0"))
        Else
            If ArrCompany.Count > 0 Then
                drpCompny.DataSource = ArrCompany
                drpCompny.DataValueField = "Id"
                drpCompny.DataTextField = "Name"
                drpCompny.DataBind()
            End If
        End If
    End Sub

    Private Sub LoadDepartment()
        Dim objErrDepartment As New ErrorObj
        Dim ArrDepartment As New ArrayList
        eTimeTrackLiteLibrary.Manage.DepartmentManagement.GetDepartmentNamesList(ArrDepartment, objErrDepartment)
        If Not objErrDepartment.Message = "" Then
            drpDepartment.Items.Clear()
            drpDepartment.Items.Add(New ListItem("All", "0"))
        Else
            If ArrDepartment.Count > 0 Then
                drpDepartment.DataSource = ArrDepartment
                drpDepartment.DataValueField = "Id"
                drpDepartment.DataTextField = "Name"
                drpDepartment.DataBind()
            End If
        End If
    End Sub

    Private Sub LoadDesignation()
        Dim objErrDestination As New ErrorObj
        Dim ArrDestination As New ArrayList
        ArrDestination.Add("All")
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetDesignationFromEmployee(ArrDestination, objErrDestination)
        ' A failed lookup leaves the dropdown unbound; otherwise "All" heads the list ahead of the
        ' designations.
        If Not objErrDestination.Message = "" Then

        Else
            drpDesignation.DataSource = ArrDestination
            drpDesignation.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The status values double as filter values: "All" skips the status clause and the others are
    ''' compared with Employees.Status.
    ''' </summary>
    Private Sub LoadStatus()
        Dim StrArr As String() = New String(2) {}
        StrArr(0) = "All"
        StrArr(1) = "Working"
        StrArr(2) = "Resigned"

        Dim newList As String() = StrArr
        drpStatus.DataSource = newList
        drpStatus.DataBind()
    End Sub

    Private Sub LoadEmployementType()
        Dim objErrDesignation As New ErrorObj
        Dim ArrDesignation As New ArrayList
        ArrDesignation.Add("All")
        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeementTypeFromEmployee(ArrDesignation, objErrDesignation)
        ' A failed lookup leaves the employment type dropdown unbound; otherwise "All" heads the
        ' list and skips the employment type clause.
        If Not objErrDesignation.Message = "" Then

        Else
            drpEmployment.DataSource = ArrDesignation
            drpEmployment.DataBind()
        End If
    End Sub

    Sub loadDefaults()
        Dim i As Integer = 0
        txtCode.Text = ""
        txtName.Text = ""

        drpMonth.Items.Clear()
        While i < 12

            ' Months are padded to two digits, "01" to "12", and the current month is selected
            ' with the same padding, e.g. month 3 becomes "03", so the text matches an item.
            If (i < 9) Then

                drpMonth.Items.Add("0" + (i + 1).ToString)
            Else
                drpMonth.Items.Add((i + 1).ToString)
            End If

            i = i + 1
        End While
        If Now.Month < 10 Then
            drpMonth.Text = "0" + Now.Month.ToString
        Else
            drpMonth.Text = Now.Month.ToString
        End If

        ' Years run from twenty before the current year to nineteen after it.
        i = -20
        While i < 20

            drpYear.Items.Add((Now.Year + i).ToString)
            i = i + 1
        End While
        drpYear.Text = Now.Year.ToString
    End Sub
    ''' <summary>
    ''' Sends users who lack the AttendanceLogs permission to the permissions page.
    ''' </summary>
    Sub CheckPermission()
        If (CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("AttendanceLogs") = False) Then
            Response.Redirect("~/UserPermissions.aspx")
        Else
            If (CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("AttendanceLogs")) Then
                'Do nothing
            Else
                Session("ShiftEdit") = ""
            End If
        End If
    End Sub
    Sub RebindGrid(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Builds the last day of the given date's month from DaysInMonth, so a date in a leap-year
    ''' February gives the 29th.
    ''' </summary>
    Public Function LastDayOfMonth(ByVal aDate As Date) As Date
        Dim result As Date = New DateTime(aDate.Year, aDate.Month, DateTime.DaysInMonth(aDate.Year, aDate.Month))
        Return result
    End Function

    Protected Sub btnGo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGo.Click
        PopulateDatagrid()
    End Sub
    Sub UpdateOT()

    End Sub

    Protected Sub OnPageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles dg_AttendanceLogsForOT.PageIndexChanging
        ' The grid is rebound from a fresh query after each paging, edit or cancel event, once the
        ' relevant index has been set.
        dg_AttendanceLogsForOT.PageIndex = e.NewPageIndex
        PopulateDatagrid()
    End Sub

    Protected Sub dg_AttendanceLogsForOT_RowCancelingEdit(ByVal sender As Object, ByVal e As GridViewCancelEditEventArgs) Handles dg_AttendanceLogsForOT.RowCancelingEdit
        lbl_Note.Visible = False
        chk_Note.Visible = False
        dg_AttendanceLogsForOT.EditIndex = -1
        PopulateDatagrid()
    End Sub

    Protected Sub dg_AttendanceLogsForOT_RowEditing(ByVal sender As Object, ByVal e As GridViewEditEventArgs) Handles dg_AttendanceLogsForOT.RowEditing
        lbl_Note.Visible = True
        chk_Note.Visible = True
        ' Rebinding after setting EditIndex is what renders the chosen row with its text boxes and
        ' check boxes.
        dg_AttendanceLogsForOT.EditIndex = e.NewEditIndex
        PopulateDatagrid()
    End Sub

    Protected Sub dg_AttendanceLogsForOT_RowUpdating(ByVal sender As Object, ByVal e As GridViewUpdateEventArgs) Handles dg_AttendanceLogsForOT.RowUpdating

        Dim ColumnOverTime As Integer = 3
        Dim PayableDays As String = ""
        ' The employee code is read from the first cell of the edited row; saving covers every day
        ' of the month held in the labels.
        Dim EmployeeCode As String = dg_AttendanceLogsForOT.Rows(e.RowIndex).Cells(0).Text
        Dim mydate As New DateTime(CInt(lblYear.Text), CInt(lblMonth.Text), 1, 0, 0, 0)
        ' Going to the first of the month, adding a month and subtracting a day gives the month's
        ' last date, whose Day bounds the loop, e.g. 30 for a 30-day month.
        Dim firstDayDate As Date = mydate.ToString("yyyy-MM-01")
        mydate = firstDayDate.AddMonths(1).AddDays(-1)
        For a = 0 To mydate.Day - 1
            Dim myCurdate As New DateTime(CInt(lblYear.Text), CInt(lblMonth.Text), a + 1, 0, 0, 0, 0)
            Dim curAttLog As New eTimeTrackLiteLibrary.Data.Master.AttendenceLogs
            Dim AttendanceLogId As Integer = 0
            Dim LogIdArray As New ArrayList
            Dim objError As New ErrorObj
            Dim column As Integer = a + 3
            eTimeTrackLiteLibrary.Manage.AttendenceManagement.GetEmployeeAttendanceLogDetailsByAttDate(EmployeeCode, myCurdate.ToString("yyyy-MM-dd"), curAttLog, objError)
            ' A day is saved only when its log is found without error and reports status "yes";
            ' other days are skipped.
            If (String.IsNullOrEmpty(objError.Message) AndAlso curAttLog.Status = "yes") Then
                AttendanceLogId = curAttLog.AttendanceLogId
                LogIdArray.Add(AttendanceLogId)
                Dim row As Integer = 0
                Dim Status As Boolean = True
                ' Controls are named by the one-based day, txt_1 to txt_31 and chk_1 to chk_31.
                Dim txt As String = "txt_" & a + 1
                Dim Chkbx As String = "chk_" & a + 1
                Dim txtPayable As TextBox = TryCast(dg_AttendanceLogsForOT.Rows(e.RowIndex).FindControl(txt), TextBox)
                Dim chkPayable As CheckBox = TryCast(dg_AttendanceLogsForOT.Rows(e.RowIndex).FindControl(Chkbx), CheckBox)
                ' A "-" in the text box marks a day with no overtime value, so nothing is written;
                ' otherwise the text and the check box state are sent for that day's single log
                ' id.
                If Not txtPayable.Text = "-" Then
                    Status = chkPayable.Checked
                    objError = New ErrorObj
                    eTimeTrackLiteLibrary.Manage.AttendenceManagement.UpdateOverTime(LogIdArray, txtPayable.Text, Status, objError)
                    ' A failed update cancels the event and leaves the row in edit mode; days
                    ' handled earlier in the loop are not revisited.
                    If Not objError.Message = "" Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If
        Next

        ' After every day is processed, edit mode ends and the grid reloads with the saved values.
        lbl_Note.Visible = False
        chk_Note.Visible = False
        dg_AttendanceLogsForOT.EditIndex = -1
        PopulateDatagrid()
    End Sub
End Class
