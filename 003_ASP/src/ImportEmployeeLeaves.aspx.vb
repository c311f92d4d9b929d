' Imports leave entries from an uploaded Excel sheet after a session-token, license and permission
' check on first load. ImportEmployeesDetails saves the upload under App_Docs and reads it into a
' DataTable, with OleDb first and ClosedXML as the fallback. CheckHeader then requires the exact
' eight column names in order. Each row with an employee code goes through
' GetEmployeevalueFromCSVFile, which builds a LeaveEntry, resolves ids and finds any existing
' entry. The row is then updated or added, and per-row errors are gathered into one log shown
' through lbl_DisplayError.
Imports System.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Payroll
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Data.Schedule
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO.StringReader
Imports ClosedXML.Excel

Partial Class Utilities_ImportEmployeeLeaves
    Inherits System.Web.UI.Page

#Region "   ... Page Level Events... "
    ''' <summary>
    ''' Page_Load Event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session token must equal the AuthToken cookie; if either one is missing or they
        ' differ, the user is sent to the logout page.
        If Not Session("AuthToken") Is Nothing AndAlso Not Request.Cookies("AuthToken") Is Nothing Then
            If (Not Session("AuthToken").ToString.Equals(Request.Cookies("AuthToken").Value)) Then
                Response.Redirect("~/LogOut.aspx")
            End If
        Else
            Response.Redirect("~/LogOut.aspx")
        End If
        If Session("LoginUser") Is Nothing Then
            ' The page sits inside a frame, so the script sends the parent window, not the frame,
            ' back to the login page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
            Exit Sub
        Else
            'get list of permissions of logged in user
            '-- check if list does not contain ImportEmployees then redirect to UserPermissions.aspx page 
            Dim objUser = DirectCast(Session("LoginUser"), User)
            Dim PermissionNameList As ArrayList = objUser.PermissionNameList
            If Not (PermissionNameList.Contains("ImportEmployees")) Then
                Response.Redirect("~/UserPermissions.aspx")
            ElseIf Not Page.IsPostBack Then
                CheckLicenseKeyLimit()
                CheckPermission()
                wnd_AddUpdate.Title = "Import Employee Leaves"
            End If
        End If
    End Sub

#End Region

#Region "   ... Other Functions... "
    Public Sub CheckLicenseKeyLimit()
        Dim EmployeeCount As Integer = 0
        Dim DeviceCount As Integer = 0
        Dim ObjError As New ErrorObj
        EmployeeManagement.getEmployeeAndDeviceCount(EmployeeCount, DeviceCount, ObjError)
        ' There are three license branches. An invalid non-trial license fails on expiry or on
        ' more than 5 devices or 200 employees. A trial license fails only on those counts. A
        ' valid license is checked against the limits in the session's MasterSettings.
        If Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            Dim ExpiryDate As Date = CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).ExpiryDate
            'checking license expiry date.
            If ExpiryDate.ToString("yyyy-MM-dd") < Now.ToString("yyyy-MM-dd") Or DeviceCount > 5 Or EmployeeCount > 200 Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        ElseIf Not CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsValidLicense And CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).IsTrialLicense Then
            If (DeviceCount > 5 Or EmployeeCount > 200) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        Else
            ' The licensed device and employee limits are enforced only while the device count is
            ' below 990.
            If DeviceCount < 990 AndAlso (DeviceCount > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LDevices Or EmployeeCount > CType(Session("MasterSettings"), eTimeTrackLiteLibrary.Data.Admin.MasterSettings).LEmployees) Then
                Response.Redirect("~/LicenseKeyViolation.aspx")
            End If
        End If

    End Sub

    Public Sub CheckPermission()
        Dim objUser = DirectCast(Session("LoginUser"), User)
        Dim PermissionNameList As ArrayList = objUser.PermissionNameList
        With PermissionNameList
            If Not (PermissionNameList.Contains("AddLeaveEntries")) Then
                Response.Redirect("~/UserPermissions.aspx")
            End If
        End With
    End Sub
#End Region

    Protected Sub lnk_FileFormat_Click(sender As Object, e As EventArgs) Handles lnk_FileFormat.Click
        Dim strFileName As String = ""
        ' The template workbook is read from the application's base directory, not from App_Docs
        ' where uploads go.
        strFileName = AppDomain.CurrentDomain.BaseDirectory + "\" + "ImportLeaveEntries.xls"
        Dim fileToDownload As New IO.FileInfo(strFileName)
        If fileToDownload.Exists Then
            Response.Clear()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & fileToDownload.Name)
            Response.AddHeader("Content-Length", fileToDownload.Length.ToString())
            Response.ContentType = "application/octet-stream"
            Response.WriteFile(fileToDownload.FullName)
            ' Response.End stops the page so no page markup is appended to the downloaded file
            ' bytes.
            Response.End()
        Else
            Response.Write("This file does not exist.")
        End If
    End Sub

    Protected Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
        ImportEmployeesDetails()
    End Sub

    Public Sub ImportEmployeesDetails()
        Dim Errlog As String = ""
        Dim MyData As New DataSet()
        Dim RowCount As Integer = 0
        Dim RowCountSuccess As Integer = 0

        Dim strFileName As String = ""

        Dim savePath As String = Server.MapPath("App_Docs")
        If System.IO.Directory.Exists(savePath) = False Then
            System.IO.Directory.CreateDirectory(savePath)
        End If
        Dim NewFileName As String = ""
        Dim filename As String = fleup_Employee.PostedFile.FileName
        ' GetFileName keeps only the name part of the client path, so the file always lands
        ' directly in App_Docs.
        NewFileName = Path.GetFileName(filename)
        strFileName = savePath + "\" + NewFileName
        Dim baseFolder As String = Path.GetFullPath(savePath).TrimEnd("\"c) + Path.DirectorySeparatorChar
        ' The upload is rejected if there is no file name, if the resolved path falls outside
        ' App_Docs, or if it resolves to the folder itself.
        If NewFileName = "" OrElse Not Path.GetFullPath(strFileName).StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) _
            OrElse Path.GetFullPath(strFileName).Length <= baseFolder.Length Then
            lbl_Error.Text = "Please check file format."
            Exit Sub
        End If

        Dim file As New FileInfo(strFileName)
        ' Deleting first lets a new upload with the same name replace the earlier one.
        If file.Exists Then
            file.Delete()
        End If

        fleup_Employee.PostedFile.SaveAs(strFileName)

        Dim ShortDatePattern As String = ""
        ShortDatePattern = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        Dim allData As String() = System.IO.File.ReadAllLines(strFileName)
        Dim RowIndex As Integer = allData.Length - 1
        Try
            ' If the variable is missing, an empty string is used, which selects the Jet provider.
            Dim ProcessorType As String = If(System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE"), "")
            Dim ProviderType As String
            ' For example, "AMD64" has "64" at index 3 and selects ACE, while "x86" gives -1 and
            ' selects Jet.
            If ProcessorType.IndexOf("64") > 0 Then
                ProviderType = "Microsoft.ACE.OLEDB.12.0"
            Else
                ProviderType = "Microsoft.Jet.OLEDB.4.0"
            End If
            Dim MyData2 As DataTable
            Try
                Dim cnnStr As String = "provider=" + ProviderType + ";Data Source='" + strFileName + "';Extended Properties='Excel 8.0;Imex=1;';"
                ' Mono's OleDb classes throw even from their finalizers, which ends the process: none is made there.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotSupportedException("OleDb is not implemented in Mono.")
                Dim cnn As New OleDb.OleDbConnection(cnnStr)
                ' OleDb reads the sheet named EmployeeList; the ClosedXML fallback below reads the
                ' first worksheet whatever its name.
                Dim daExcel As New OleDb.OleDbDataAdapter("select * from [EmployeeList$]", cnn)
                daExcel.TableMappings.Add("Table", "Net-informations.com")
                MyData2 = New DataTable
                daExcel.Fill(MyData2)
                cnn.Close()
            Catch ex As Exception
                Dim filePath As String = strFileName
                Using stream As Stream = System.IO.File.OpenRead(filePath), workBook = New XLWorkbook(stream)
                    Dim workSheet As IXLWorksheet = workBook.Worksheet(1)
                    MyData2 = New DataTable
                    Dim FirstRow As Boolean = True

                    For Each row As IXLRow In workSheet.Rows()
                        ' The first row supplies the column names that CheckHeader compares, and
                        ' each later row fills one cell for each of those columns, blank or not.
                        If FirstRow Then
                            ' Header columns run from the first to the last used cell of the first
                            ' row, so the column count is set by that row alone.
                            For Each cell As IXLCell In row.Cells(row.FirstCellUsed().Address.ColumnNumber, row.LastCellUsed().Address.ColumnNumber)
                                MyData2.Columns.Add(cell.Value.ToString())
                            Next
                            FirstRow = False
                        Else
                            MyData2.Rows.Add()
                            Dim j As Integer = 0
                            ' Data cells are always read from column 1 for as many cells as there
                            ' are header columns, placed by position into the row just added.
                            For Each cell As IXLCell In row.Cells(1, MyData2.Columns.Count)
                                MyData2.Rows(MyData2.Rows.Count - 1)(j) = cell.Value.ToString()
                                j = j + 1
                            Next
                        End If

                    Next
                End Using
            End Try


            ' Column names are copied in table order, because CheckHeader compares them
            ' positionally.
            Dim StrArr(MyData2.Columns.Count - 1) As String
            Dim StrArrIndex As Integer = 0
            For Each column As DataColumn In MyData2.Columns
                StrArr(StrArrIndex) = column.ColumnName
                StrArrIndex = StrArrIndex + 1
            Next

            Dim ObjError As New ErrorObj
            '-- check for header. if header does not match then no need to process. display error message.
            CheckHeader(StrArr, ObjError)
            If ObjError.Message <> "" Then
                lbl_Error.Text = ObjError.Message
                Exit Sub
            End If

            ' The buffer is reused for every row. Once the header check has passed, the table has
            ' exactly the eight named columns.
            Dim ImportStr(MyData2.Columns.Count - 1) As String
            For RowIndex2 = 0 To MyData2.Rows.Count - 1
                Dim ObjLeaveEntry As New LeaveEntry
                ObjError = New ErrorObj

                ImportStr(0) = MyData2.Rows(RowIndex2)("Employee Code").ToString()
                ImportStr(1) = MyData2.Rows(RowIndex2)("Leave Type Code").ToString()
                ImportStr(2) = MyData2.Rows(RowIndex2)("Leave Duration").ToString()
                ImportStr(3) = MyData2.Rows(RowIndex2)("From Date").ToString()
                ImportStr(4) = MyData2.Rows(RowIndex2)("To Date").ToString()
                ImportStr(5) = MyData2.Rows(RowIndex2)("Is Approved").ToString()
                ImportStr(6) = MyData2.Rows(RowIndex2)("Approved By").ToString()
                ImportStr(7) = MyData2.Rows(RowIndex2)("Remarks").ToString()
                ' A row with a blank employee code is skipped. It is neither counted as a success
                ' nor logged as an error.
                If (ImportStr(0) <> "") Then
                    GetEmployeevalueFromCSVFile(ImportStr, ObjLeaveEntry, ObjError)
                    If ObjError.Message = "" Then
                        ' A positive id means GetLeaveEntryIfExists found a matching entry, so
                        ' that entry is overwritten instead of a new one being added.
                        If ObjLeaveEntry.LeaveEntryId > 0 Then
                            LeaveEntryManagement.UpdateLeaveEntryById(ObjLeaveEntry, ObjError)
                        Else
                            Dim LeaveEntryIdList As New ArrayList
                            LeaveEntryManagement.AddLeaveEntry(ObjLeaveEntry, LeaveEntryIdList, ObjError, True)
                            ' If the add reports no error and returns ids, the row is logged with
                            ' the negative-balance message and is not counted as a success.
                            If ObjError.Message = "" AndAlso LeaveEntryIdList.Count > 0 Then 'this condition is checked to check if leave entry id is added or it is not added because of leave balance.
                                Dim msg As String = "Leave Entry Having Negative Balance"
                                ObjError.Message = msg
                            End If
                        End If
                    End If
                    If ObjError.Message <> "" Then
                        ' The row number is 1-based over data rows and does not count the header.
                        ' For example, the third data row is logged as Rownumber:3.
                        Errlog = Errlog + "Error occured at Rownumber:" + CStr(RowIndex2 + 1) + "( " + ObjLeaveEntry.EmployeeCode + ")  " + ObjError.Message.ToString() + vbNewLine
                    Else
                        RowCountSuccess = RowCountSuccess + 1
                    End If
                End If
            Next

            ' The success count is always shown. The Display Error link becomes visible only when
            ' at least one row was logged.
            If Errlog = "" Then
                lbl_Error.Text = "Total " + RowCountSuccess.ToString() + " Employee Leaves Imported Successfully."
                lbl_DisplayError.Text = Errlog
                btnDisplayError.Style.Add("display", "none")
            Else
                lbl_Error.Text = "Total " + RowCountSuccess.ToString() + " Employee Leaves Imported Successfully." + "Some error occured while importing.You can see the error by clicking Display Error link."
                lbl_DisplayError.Text = Errlog
                btnDisplayError.Style.Add("display", "inline")
            End If


        Catch ex As Exception
            ' Any exception not handled per row ends the import here. Rows already saved before
            ' the failure stay saved.
            lbl_Error.Text = "Please check file format." + "Error:" + ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Joins the names with commas, drops the trailing comma, and compares without regard to case.
    ''' An extra, missing or reordered column therefore fails the check. With zero columns,
    ''' Remove(-1) throws, and the caller's outer Catch reports it as a file-format error.
    ''' </summary>
    Public Sub CheckHeader(ByVal Str() As String, ByRef ObjError As ErrorObj)
        Dim StrHeader As String = "Employee Code,Leave Type Code,Leave Duration,From Date,To Date,Is Approved,Approved By,Remarks"
        Dim i As Integer = 0
        Dim allheader As String = ""
        While i < Str.Length
            allheader = allheader + Str(i).ToString + ","
            i = i + 1
        End While
        Dim StrReplace As String = allheader.Remove(allheader.LastIndexOf(","))
        If StrHeader.ToLower <> StrReplace.ToLower Then
            ObjError.Message = "File Header does not match.Please check the File Format."
        End If
    End Sub

    ''' <summary>
    ''' ObjError.Message is overwritten by each later failure, so only the last error survives. For
    ''' example, a bad From Date together with an unknown employee reports "Employee code not
    ''' exists". Lookups still run after a date error.
    ''' </summary>
    Public Sub GetEmployeevalueFromCSVFile(ByVal Str() As String, ByRef objLeaveEntry As LeaveEntry, ByRef ObjError As ErrorObj)

        objLeaveEntry.LeaveEntryId = 0
        objLeaveEntry.CreatedDate = CDate(Now.ToString("yyyy-MM-dd HH:mm:ss"))
        objLeaveEntry.EmployeeCode = Str.GetValue(0).ToString.Trim
        objLeaveEntry.LeaveTypeSName = Str.GetValue(1).ToString.Trim
        ' Leading and trailing NUL characters are stripped here, not spaces, so a duration padded
        ' with spaces will match none of the known durations below.
        objLeaveEntry.LeaveDuration = ((Str.GetValue(2)).ToString).TrimStart(Chr(0)).TrimEnd(Chr(0))
        Try
            ' AdjustValue returns the sentinel 1900-01-01 for a DBNull, blank or unparseable
            ' value. That sentinel is then treated as a date error, like a CDate failure.
            objLeaveEntry.FromDate = CDate(AdjustValue(Str.GetValue(3), "1900-01-01", "Date"))
            If objLeaveEntry.FromDate = CDate("1900-01-01") Then
                ObjError.Message = "From Date Error."
            End If
        Catch ex As Exception
            objLeaveEntry.FromDate = CDate("1900-01-01")
            ObjError.Message = "From Date Error."
        End Try
        Try
            objLeaveEntry.ToDate = CDate(AdjustValue(Str.GetValue(4), "1900-01-01", "Date"))
            If objLeaveEntry.ToDate = CDate("1900-01-01") Then
                ObjError.Message = "To Date Error."
            End If
        Catch ex As Exception
            objLeaveEntry.ToDate = CDate("1900-01-01")
            ObjError.Message = "To Date Error."
        End Try
        objLeaveEntry.IsApproved = Str.GetValue(5).ToString.Trim
        objLeaveEntry.ApprovedBy = Str.GetValue(6).ToString.Trim
        objLeaveEntry.Remarks = Str.GetValue(7).ToString

        ' Only "true", in any case, marks the entry approved as "-1". Any other text, including
        ' "yes", becomes "0".
        If objLeaveEntry.IsApproved.ToLower = "true" Then
            objLeaveEntry.IsApproved = "-1"
        Else
            objLeaveEntry.IsApproved = "0"
        End If
        ' A full day keeps the given To Date but drops its time part. Partial days force To Date
        ' to the From Date, so they always cover one day. An unmatched duration leaves LeaveStatus
        ' as it was.
        If objLeaveEntry.LeaveDuration.ToLower = "full day" Then
            objLeaveEntry.LeaveStatus = "FullDay"
            objLeaveEntry.ToDate = CDate(objLeaveEntry.ToDate.ToString("yyyy-MM-dd"))
        ElseIf objLeaveEntry.LeaveDuration.ToLower = "half day" Then
            objLeaveEntry.LeaveStatus = "HalfDay"
            objLeaveEntry.ToDate = CDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"))
        ElseIf objLeaveEntry.LeaveDuration.ToLower = "quarter day" Then
            objLeaveEntry.LeaveStatus = "QuarterDay"
            objLeaveEntry.ToDate = CDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"))
        ElseIf objLeaveEntry.LeaveDuration.ToLower = "three fourth day" Then
            objLeaveEntry.LeaveStatus = "3/4Day"
            objLeaveEntry.ToDate = CDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"))
        End If

        objLeaveEntry.EmployeeId = 0
        Dim objEmployee As New Employee()
        Dim ObjErr As New ErrorObj
        objEmployee.EmployeeCode = objLeaveEntry.EmployeeCode
        ' The lookup's own error object is not read. Only whether EmployeeId came back positive
        ' decides success.
        EmployeeManagement.getEmployeeIdbyEmployeeCode(objEmployee, ObjErr)

        Dim EmployeeList As New ArrayList
        If (objEmployee.EmployeeId) > 0 Then
            objLeaveEntry.EmployeeId = objEmployee.EmployeeId
            EmployeeList.Add(objLeaveEntry.EmployeeId)
        Else
            ObjError.Message = "Employee code not exists"
        End If

        objLeaveEntry.LeaveTypeId = 0
        Dim objLeaveType As New LeaveType()
        ObjErr = New ErrorObj
        objLeaveType.LeaveTypeSName = objLeaveEntry.LeaveTypeSName
        LeaveTypeManagement.getLeaveTypeIdbyLeaveTypeSName(objLeaveType, ObjErr)
        If objLeaveType.LeaveTypeId > 0 Then
            objLeaveEntry.LeaveTypeId = objLeaveType.LeaveTypeId
        Else
            ObjError.Message = "Leave type code not exists"
        End If

        ' The list holds the single resolved employee id, or is empty when the code was not found.
        objLeaveEntry.EmployeeList = EmployeeList
        objLeaveEntry.LastModifiedBy = CType(Session("LoginUser"), User).Login

        'get existing LeaveEntryId
        Dim LeaveEntryTable As New DataTable
        ' When a matching entry exists, its id and original CreatedDate are carried over, so the
        ' caller updates that entry and keeps its creation time.
        Dim ErrMsg As String = LeaveEntryManagement.GetLeaveEntryIfExists(objLeaveEntry, LeaveEntryTable)
        If ErrMsg = "" AndAlso LeaveEntryTable.Rows.Count > 0 Then
            objLeaveEntry.LeaveEntryId = CInt(LeaveEntryTable.Rows(0)("LeaveEntryId").ToString)
            objLeaveEntry.CreatedDate = CDate(LeaveEntryTable.Rows(0)("CreatedDate").ToString)
        End If

    End Sub

    ''' <summary>
    ''' Only the "Date" type is handled. CDate is used just to validate, and the original text is
    ''' returned unchanged when it parses. Text such as "abc" fails CDate and yields the default, as
    ''' does any other DataType, since its result stays blank.
    ''' </summary>
    Public Function AdjustValue(ByVal InValue As Object, ByVal DefaultValue As String, ByVal DataType As String) As String
        Dim ValueTitle As String = ""

        Select Case DataType
            Case "Date"
                Try
                    Dim X As Date
                    If IsDBNull(InValue) Then
                        ValueTitle = DefaultValue
                    Else
                        X = CDate(InValue)
                        ValueTitle = CStr(InValue)
                    End If
                Catch ex As Exception
                    ValueTitle = DefaultValue
                End Try
        End Select
        ' A value that parsed but is only whitespace also falls back to the default.
        If Trim(ValueTitle) = "" Then
            ValueTitle = DefaultValue
        End If
        Return ValueTitle
    End Function

End Class
