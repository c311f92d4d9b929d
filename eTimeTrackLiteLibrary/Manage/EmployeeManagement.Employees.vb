Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>Employees as the employee pages list, add, change, delete and export them.</summary>
    Partial Public Class EmployeeManagement
        ''' <summary>
        ''' The employees of the companies listed ("1,2") that match the filter, those of invisible
        ''' companies only with AccessInvisible, by code: the columns of EmployeeSelect and the
        ''' employee's other details (DOC, LoginName, eMail, card, device details, parents, ...).
        ''' </summary>
        Private Shared Function EmployeeDetails(CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String) As DataTable
            Return DatabaseConnection.GetTable("SELECT * FROM (SELECT v.*, e.DOC, e.LoginName, e.Email AS eMail, e.EmployeeRFIDNumber, e.EmployeeDevicePassword, e.EmployeeDeviceGroup, " &
                "e.Privilege, e.DeviceExpiryRule, e.DeviceExpiryStartDate, e.DeviceExpiryEndDate, e.ShiftRoaster, e.FatherName, e.MotherName, e.PlaceOfBirth, e.Nomenee1, e.Nomenee2, " &
                "e.ResidentialAddress, e.PermanentAddress, e.BloodGroup, e.Remarks FROM (" & EmployeeSelect & ") v JOIN Employees e ON e.EmployeeId=v.EmployeeId) x " &
                "WHERE FIND_IN_SET(CompanyId, @Companies) AND (@Invisible OR IsInvisible=0) AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ") ORDER BY EmployeeCode",
                "@Companies", If(CompanyIdList, "").Replace(" ", ""), "@Invisible", AccessInvisible)
        End Function

        Public Shared Sub GetEmployeesWithFilterExperession(ByRef objDataView As DataView, CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, ByRef objError As ErrorObj)
            Try
                objDataView = EmployeeDetails(CompanyIdList, AccessInvisible, FilterExpression).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Every employee of the user's companies with the columns of the basic export (and the others).</summary>
        Public Shared Sub GetEmployeeDetailsForExport(ByRef objDataSet As DataSet, CompanyIdList As String, AccessInvisible As Boolean, ByRef objError As ErrorObj)
            Try
                objDataSet.Tables.Clear()
                objDataSet.Tables.Add(EmployeeDetails(CompanyIdList, AccessInvisible, ""))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The same rows, which hold the columns of the other details' export too.</summary>
        Public Shared Sub GetEmployeeDetailsForExportOther(ByRef objDataSet As DataSet, CompanyIdList As String, AccessInvisible As Boolean, ByRef objError As ErrorObj)
            GetEmployeeDetailsForExport(objDataSet, CompanyIdList, AccessInvisible, objError)
        End Sub

        ''' <summary>
        ''' Adds the employee (EmployeeId 0), or changes the one with this id, and sets EmployeeId;
        ''' another employee's code is an error. The code in the device is the code when none is given;
        ''' dates before 1901 are stored as none.
        ''' </summary>
        Public Shared Sub SaveEmployeeDetails(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                With objEmployee
                    If DatabaseConnection.GetTable("SELECT EmployeeId FROM Employees WHERE EmployeeCode=@Code AND EmployeeId<>@Id", "@Code", .EmployeeCode, "@Id", .EmployeeId).Rows.Count > 0 Then
                        objError.Message = "Employee code already exists."
                        Return
                    End If
                    Dim day = Function(d As Date) If(d.Year > 1900, CType(d, Object), Nothing)
                    Dim values As Object() = {"@Id", .EmployeeId, "@Code", .EmployeeCode, "@Name", .EmployeeName, "@DeviceCode", If(.DeviceCode = "", .EmployeeCode, .DeviceCode),
                        "@Company", .CompanyId, "@Department", .DepartmentId, "@Category", .CategoryId, "@Designation", .Designation, "@Location", .Location, "@Grade", .Grade,
                        "@Team", .Team, "@Type", .EmployementType, "@Gender", .Gender, "@Status", If(.Status = "", "Working", .Status), "@DOJ", day(.DOJ), "@DOC", day(.DOC),
                        "@DOR", day(.DOR), "@Card", .EmployeeRFIDNumber, "@Password", .EmployeeDevicePassword, "@Group", .EmployeeDeviceGroup, "@Privilege", If(.Privilege = "", "0", .Privilege),
                        "@Rule", .DeviceExpiryRule, "@Start", .DeviceExpirySartDate, "@End", .DeviceExpiryEndDate, "@Roster", .ShiftRoaster}
                    Const columns As String = "EmployeeCode=@Code, EmployeeName=@Name, EmployeeCodeInDevice=@DeviceCode, CompanyId=@Company, DepartmentId=@Department, CategoryId=@Category, " &
                        "Designation=@Designation, Location=@Location, Grade=@Grade, Team=@Team, EmployementType=@Type, Gender=@Gender, Status=@Status, DOJ=@DOJ, DOC=@DOC, DOR=@DOR, " &
                        "EmployeeRFIDNumber=@Card, EmployeeDevicePassword=@Password, EmployeeDeviceGroup=@Group, Privilege=@Privilege, DeviceExpiryRule=@Rule, " &
                        "DeviceExpiryStartDate=@Start, DeviceExpiryEndDate=@End, ShiftRoaster=@Roster"
                    If .EmployeeId = 0 Then
                        .EmployeeId = CInt(DatabaseConnection.GetTable("INSERT INTO Employees SET " & columns & "; SELECT LAST_INSERT_ID()", values).Rows(0)(0))
                    ElseIf DatabaseConnection.Execute("UPDATE Employees SET " & columns & " WHERE EmployeeId=@Id", values) = 0 Then
                        objError.Message = "Employee not found."
                    End If
                End With
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Stores the employee's other details: parents, contact, e-mail, birth, nominees, addresses, blood group, remarks.</summary>
        Public Shared Sub UpdateEmployeeOtherDetailsById(objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                With objEmployee
                    If DatabaseConnection.Execute("UPDATE Employees SET FatherName=@Father, MotherName=@Mother, ContactNo=@Contact, Email=@Email, DOB=@DOB, PlaceOfBirth=@Place, " &
                        "Nomenee1=@Nominee1, Nomenee2=@Nominee2, ResidentialAddress=@Residence, PermanentAddress=@Permanent, BloodGroup=@Blood, Remarks=@Remarks WHERE EmployeeId=@Id",
                        "@Father", .FatherName, "@Mother", .MotherName, "@Contact", .ContactNo, "@Email", .Email, "@DOB", If(.DOB.Year > 1900, CType(.DOB, Object), Nothing),
                        "@Place", .PlaceOfBirth, "@Nominee1", .Nomenee1, "@Nominee2", .Nomenee2, "@Residence", .ResidentialAddress, "@Permanent", .PermanentAddress,
                        "@Blood", .BloodGroup, "@Remarks", .Remarks, "@Id", .EmployeeId) = 0 Then objError.Message = "Employee not found."
                End With
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the employee with their templates, device lists, department headships, leaves,
        ''' outdoor duties, calculated days and shifts, and queues DATA DEL_USER of their code in
        ''' the devices for every device but the MUAI terminals. UserName is not kept.
        ''' </summary>
        Public Shared Sub DeleteEmployeeById(EmployeeId As Integer, UserName As String, ByRef objError As ErrorObj)
            Try
                Dim found As DataTable = DatabaseConnection.GetTable("SELECT EmployeeCodeInDevice FROM Employees WHERE EmployeeId=@Id", "@Id", EmployeeId)
                If found.Rows.Count = 0 Then
                    objError.Message = "Employee not found."
                    Return
                End If
                For Each table As String In {"EmployeeBio", "DeviceUsers", "DepartmentHeads", "LeaveEntries", "SpecialOffEntries", "AttendanceLogs", "EmployeeShifts", "Employees"}
                    DatabaseConnection.Execute("DELETE FROM " & table & " WHERE EmployeeId=@Id", "@Id", EmployeeId)
                Next
                Dim code As String = CStr(found.Rows(0)(0))
                For Each device As DataRow In DatabaseConnection.GetTable("SELECT SerialNumber FROM Devices WHERE FaceDeviceType<>'MUAI'").Rows
                    DeviceManagement.AddDeviceCommand(CStr(device(0)), New DeviceCommand With {.Title = "Delete User " & code, .Type = "Delete User",
                        .DeviceCommand = "C:UniqueId:DATA DEL_USER PIN=" & code & vbLf}, Now.ToString("yyyy-MM-dd HH:mm"), "1900-01-01", objError, 0)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Fills EmployeeDepartmentList with the departments the employee heads.</summary>
        Public Shared Sub GetEmployeeDepartmentsList(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, objError)
        End Sub

        ''' <summary>The employee's photo (Employees.BIOPhotoPic); Nothing when there is none.</summary>
        Public Shared Sub GetEmployeeBioPhotoById(EmployeeId As Integer, ByRef Photo As Byte(), ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT BIOPhotoPic FROM Employees WHERE EmployeeId=@Id", "@Id", EmployeeId)
                If rows.Rows.Count > 0 AndAlso Not IsDBNull(rows.Rows(0)(0)) Then Photo = CType(rows.Rows(0)(0), Byte())
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Stores the photo (Base64) as the employee's.</summary>
        Public Shared Sub UpdateEmployeeBioPhoto(EmployeeId As Integer, Photo As String, ByRef objError As ErrorObj)
            Try
                If DatabaseConnection.Execute("UPDATE Employees SET BIOPhotoPic=@Photo WHERE EmployeeId=@Id", "@Photo", Convert.FromBase64String(Photo), "@Id", EmployeeId) = 0 Then
                    objError.Message = "Employee not found."
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Approves (IsApproved -1) or not (0) the punches Ids(i) of the monthly tables TableNames(i)
        ''' (EntryType "ManualLog"), with the approver and the remark, and writes the ESS audit row
        ''' of the department head LoginEmployeeName.
        ''' </summary>
        Public Shared Sub UpdateMultipleEmployeeEntries(Ids As ArrayList, IsApproved As Integer, Remarks As String, EntryType As String, ApprovedBy As String, LoginEmployeeName As String, TableNames As ArrayList, ByRef objError As ErrorObj)
            Dim audit As New AuditLogs With {.AuditLogType = "ESSAuditLogs", .UserName = LoginEmployeeName, .Description = "Success.", .LogDateTime = Now.ToString("yyyy-MM-dd HH:mm:ss"),
                .OperationType = "Update Multiple Manual Log Entries(" & Ids.Count & ": " & If(IsApproved <> 0, "Approved", "Not Approved") & ")"}
            Try
                For i As Integer = 0 To Ids.Count - 1
                    ManualEntryManagement.SetApproval(CStr(TableNames(i)), CInt(Ids(i)), IsApproved, ApprovedBy, Remarks)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
                audit.Description = "Failure."
            End Try
            If Web.HttpContext.Current IsNot Nothing Then
                audit.IPAddress = CommonFunctions.GetIpAddress()
                audit.URLDetail = Web.HttpContext.Current.Request.Url.AbsoluteUri
            End If
            AuditLogManagement.AddAuditLogDetails(audit)
        End Sub
    End Class
End Namespace
