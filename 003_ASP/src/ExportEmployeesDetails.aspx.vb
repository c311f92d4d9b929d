' Serves an employee export download. It first checks that the session token matches the cookie,
' that the user is logged in and that the user holds the ExportEmployees permission, then fetches
' employee rows from the library and sends them back as a CSV or XLSX attachment. Page_Load runs
' the access checks on every request but calls CheckLicenseKeyLimit only on the first load;
' btn_OK_Click checks the permission again before calling ExportEmployeeDetails. The first
' query-string value picks the main-details or the other-details layout, and each branch of the
' export tests it again, so headers, source columns and file names have to stay in step.
Imports eTimeTrackLiteLibrary
Imports eTimeTrackLiteLibrary.Data
Imports ClosedXML.Excel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.IO

Partial Class Utilities_ExportEmployeesDetails
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Both the session token and the cookie must exist and be equal; if either is missing the
        ' user is logged out, and passing True to Redirect ends the request at once.
        If (Session("AuthToken") IsNot Nothing) AndAlso (Request.Cookies("AuthToken") IsNot Nothing) Then
            If Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value) Then
                Response.Redirect("~/LogOut.aspx", True)
            End If
        Else
            Response.Redirect("~/LogOut.aspx", True)
        End If

        ' With no logged-in user, the page writes a script that sends the parent window to
        ' Default.aspx instead of doing a server redirect.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            If Not IsPostBack Then
                ' The license check runs only on the first request, not on postbacks such as the
                ' export button click.
                CheckLicenseKeyLimit() '--Check For Trail expire,User License limit
            End If
            Dim LoginUserObj As Admin.User = CType(Session("LoginUser"), Admin.User)
            If Not (LoginUserObj.PermissionNameList.Contains("ExportEmployees")) Then
                Response.Redirect("~/UserPermissions.aspx", True)
            End If
        End If
    End Sub
    Protected Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_OK.Click
        Dim LoginUserObj As Admin.User = TryCast(Session("LoginUser"), Admin.User)
        ' TryCast gives Nothing rather than throwing when the session entry is missing or holds
        ' another type, so a lost session goes to the permissions page instead of raising an
        ' error.
        If LoginUserObj Is Nothing OrElse Not (LoginUserObj.PermissionNameList.Contains("ExportEmployees")) Then
            Response.Redirect("~/UserPermissions.aspx", True)
            Return
        End If
        ExportEmployeeDetails()
    End Sub
    ''' <summary>
    ''' Gets the current employee and device counts, then applies one rule per license state: an
    ''' invalid non-trial license fails if expired or over 5 devices or 200 employees; an invalid
    ''' trial license fails only on those two caps; any other license compares the counts with
    ''' LDevices and LEmployees from the MasterSettings held in session.
    ''' </summary>
    Sub CheckLicenseKeyLimit()
        Dim licensedEmployee As Integer = 0
        Dim licensedDevice As Integer = 0
        Dim ErrorObject As New Common.ErrorObj
        Manage.EmployeeManagement.getEmployeeAndDeviceCount(licensedEmployee, licensedDevice, ErrorObject)
        If ((CType(Session("MasterSettings"), Admin.MasterSettings)).IsValidLicense = False And (CType(Session("MasterSettings"), Admin.MasterSettings)).IsTrialLicense = False) Then
            Dim dd As Date = CDate(CType(Session("MasterSettings"), Admin.MasterSettings).ExpiryDate)
            ' Both dates are zero-padded year-month-day strings, so comparing them character by
            ' character gives the same order as comparing the dates themselves.
            If dd.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd") Or licensedDevice > 5 Or licensedEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf ((CType(Session("MasterSettings"), Admin.MasterSettings)).IsValidLicense = False And (CType(Session("MasterSettings"), Admin.MasterSettings)).IsTrialLicense = True) Then
            If licensedDevice > 5 Or licensedEmployee > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            ' Counts are checked against the licensed limits only while the device count is below
            ' 990; at 990 or more this branch never redirects.
            If licensedDevice < 990 AndAlso (licensedDevice > (CType(Session("MasterSettings"), Admin.MasterSettings)).LDevices Or licensedEmployee > (CType(Session("MasterSettings"), Admin.MasterSettings)).LEmployees) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the employee dataset for the user's companies and visibility access, then builds
    ''' either CSV text or an XLSX workbook from the first table and writes it to the response.
    ''' </summary>
    Sub ExportEmployeeDetails()
        Dim errorObj As New Common.ErrorObj
        Dim ds As New DataSet
        Dim strHeader As String = ""
        ' CSV date fields use the current culture's short date pattern, so the same data can
        ' export in different date formats.
        Dim CSDateFormat As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        If (Request.QueryString(0) = 2) Then
            Manage.EmployeeManagement.GetEmployeeDetailsForExportOther(ds, CType(Session("LoginUser"), Admin.User).CompanyIdList, CType(Session("LoginUser"), Admin.User).AccessInvisible, errorObj)
            strHeader = "EmployeeCode,FatherName,MotherName,ContactNo,eMail,DOB,BirthPlace,Nominee1,Nominee2,ResedenceAddress,PermanentAddress,BloodGroup,Remarks,LoginName" & vbNewLine
        Else
            Manage.EmployeeManagement.GetEmployeeDetailsForExport(ds, CType(Session("LoginUser"), Admin.User).CompanyIdList, CType(Session("LoginUser"), Admin.User).AccessInvisible, errorObj)
            strHeader = "EmployeeCode,EmployeeName,DeviceCode,Company,Department,Location,Designation,Grade,Team,Category,EmploymentType,Gender,DOJ,DOC,CardNumber,ShiftRoaster,Status,DOR,ApplyDeviceExpiryRule,ExpiryStartDate,ExpiryEndDate" & vbNewLine
        End If
        ' A non-empty message from the data layer stops the export and shows that text in
        ' lbl_Error.
        If errorObj.Message <> "" Then
            lbl_Error.Text = errorObj.Message
            Exit Sub
        End If
        Try
            If rdo_Csv.Checked = True Then
                If ds.Tables.Count > 0 Then
                    ' Each row is appended after the header, which already ends with a newline;
                    ' FormatEmployeeRecord and FormatEmployeeRecordOther turn one row, found by
                    ' index, into one line.
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        If (Request.QueryString(0) = 2) Then
                            strHeader += Utilities.ExportImport.FormatEmployeeRecordOther(ds.Tables(0), i, CSDateFormat) & vbNewLine
                        Else
                            strHeader += Utilities.ExportImport.FormatEmployeeRecord(ds.Tables(0), i, CSDateFormat) & vbNewLine
                        End If
                    Next
                End If
                If (Request.QueryString(0) = 2) Then
                    Response.AddHeader("Content-Disposition", "attachment; filename=Employeelistotherdetails.csv")
                Else
                    Response.AddHeader("Content-Disposition", "attachment; filename=Employeelist.csv")
                End If
                Response.ContentType = "application/vnd.ms-excel"
                Response.Write(strHeader)
                Response.Flush()
                ' Response.End stops the request by throwing ThreadAbortException, which the Catch
                ' filter lets through so the label is not overwritten.
                Response.End()
                lbl_Error.Text = "Export success"
            Else

                Dim Delimiter As String = ","
                Dim Filename As String = ""
                If (Request.QueryString(0) = 2) Then
                    Filename = "Employeelistotherdetails.xls"
                    strHeader = "EmployeeCode" & Delimiter & "FatherName" & Delimiter & "MotherName" & Delimiter & "ContactNo" & Delimiter & "eMail" & Delimiter & "DOB" & Delimiter & "BirthPlace" & Delimiter & "Nominee1" & Delimiter & "Nominee2" & Delimiter & "ResedenceAddress" & Delimiter & "PermanentAddress" & Delimiter & "BloodGroup" & Delimiter & "Remarks" & Delimiter & "LoginName"
                Else
                    Filename = "Employeelist.xls"
                    strHeader = "EmployeeCode" & Delimiter & "EmployeeName" & Delimiter & "DeviceCode" & Delimiter & "Company" & Delimiter & "Department" & Delimiter & "Location" & Delimiter & "Designation" & Delimiter & "Grade" & Delimiter & "Team" & Delimiter & "Category" & Delimiter & "EmploymentType" & Delimiter & "Gender" & Delimiter & "DOJ" & Delimiter & "DOC" & Delimiter & "CardNumber" & Delimiter & "ShiftRoaster" & Delimiter & "Status" & Delimiter & "DOR" & Delimiter & "ApplyDeviceExpiryRule" & Delimiter & "ExpiryStartDate" & Delimiter & "ExpiryEndDate"
                End If

                Dim XcelArr() As String = strHeader.Split(CChar(Delimiter))
                Dim dt As DataTable
                If (Request.QueryString(0) = 2) Then
                    ' ToTable with distinct set to False copies only these columns, in this order,
                    ' keeping every row; a missing column name makes it throw.
                    dt = ds.Tables(0).DefaultView.ToTable(String.Empty, False, "EmployeeCode", "FatherName", "MotherName", "ContactNo", "eMail", "DOB", "PlaceOfBirth", "Nomenee1", "Nomenee2", "ResidentialAddress", "PermanentAddress", "BloodGroup", "Remarks", "LoginName")
                Else
                    dt = ds.Tables(0).DefaultView.ToTable(String.Empty, False, "EmployeeCode", "EmployeeName", "EmployeeCodeInDevice", "CompanySName", "DepartmentSName", "Location", "Designation", "Grade", "Team", "CategorySName", "EmployementType", "Gender", "DOJ", "DOC", "EmployeeRFIDNumber", "ShiftRoaster", "EmployeesStatus", "DOR", "DeviceExpiryRule", "DeviceExpiryStartDate", "DeviceExpiryEndDate")
                End If
                If dt.Rows.Count > 0 Then
                    If (Request.QueryString(0) = 2) Then
                        ' Renames the database column names to the CSV header names so the XLSX
                        ' header row matches the CSV file. Column lookup by name ignores case, so
                        ' "Email" finds the "eMail" column.
                        dt.Columns("PlaceOfBirth").ColumnName = "BirthPlace"
                        dt.Columns("Nomenee1").ColumnName = "Nominee1"
                        dt.Columns("Nomenee2").ColumnName = "Nominee2"
                        dt.Columns("ResidentialAddress").ColumnName = "ResedenceAddress"
                        dt.Columns("PermanentAddress").ColumnName = "PermanentAddress"
                        dt.Columns("Email").ColumnName = "eMail"
                        dt.AcceptChanges()
                    Else
                        dt.Columns("EmployeeCodeInDevice").ColumnName = "DeviceCode"
                        dt.Columns("CompanySName").ColumnName = "Company"
                        dt.Columns("DepartmentSName").ColumnName = "Department"
                        dt.Columns("CategorySName").ColumnName = "Category"
                        dt.Columns("EmployementType").ColumnName = "EmploymentType"
                        dt.Columns("EmployeeRFIDNumber").ColumnName = "CardNumber"
                        dt.Columns("EmployeesStatus").ColumnName = "Status"
                        dt.Columns("DeviceExpiryRule").ColumnName = "ApplyDeviceExpiryRule"
                        dt.Columns("DeviceExpiryStartDate").ColumnName = "ExpiryStartDate"
                        dt.Columns("DeviceExpiryEndDate").ColumnName = "ExpiryEndDate"
                        dt.AcceptChanges()
                    End If
                    Dim tableName As String = ""
                    If (Request.QueryString(0) = 2) Then
                        tableName = "Employeelistotherdetails"
                    Else
                        tableName = "Employeelist"
                    End If
                    dt.TableName = tableName
                    Dim wb As New XLWorkbook
                    ' Adding a DataTable writes the header row and data as an Excel table; the
                    ' next two lines remove its filter buttons and table style.
                    Dim ws As IXLWorksheet = wb.Worksheets.Add(dt)
                    ws.Name = tableName
                    ws.Table("Table1").ShowAutoFilter = False
                    ws.Table("Table1").Theme = XLTableTheme.None
                    Response.Clear()
                    Response.Buffer = True
                    Response.Charset = ""
                    Response.ContentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
                    Response.AddHeader("content-disposition", "attachment;filename=" & tableName & ".xlsx")
                    ' The workbook is saved into memory first and then copied as a whole to the
                    ' output stream.
                    Using MyMemoryStream As New MemoryStream()
                        wb.SaveAs(MyMemoryStream)
                        MyMemoryStream.WriteTo(Response.OutputStream)
                        Response.Flush()
                        Response.End()
                    End Using
                    lbl_Error.Text = "Export success"
                Else
                    ' With zero rows no file is sent, unlike the CSV path, which still sends a
                    ' file holding only the header.
                    lbl_Error.Text = "No Employees Found"
                End If
            End If
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            lbl_Error.Text = ex.ToString
        End Try
    End Sub

End Class
