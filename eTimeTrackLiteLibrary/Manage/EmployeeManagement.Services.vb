Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>Employees as the ASMX services read, find, make and import them.</summary>
    Partial Public Class EmployeeManagement
        ''' <summary>Fills the employee from the first row of the query (nothing when there is none).</summary>
        Friend Shared Sub ReadEmployee(ByRef objEmployee As Employee, ByRef objError As ErrorObj, sql As String, ParamArray parameters As Object())
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable(sql, parameters)
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                With objEmployee
                    .EmployeeId = CInt(row("EmployeeId"))
                    .EmployeeCode = CStr(row("EmployeeCode"))
                    .EmployeeName = CStr(row("EmployeeName"))
                    .DeviceCode = CStr(row("EmployeeCodeInDevice"))
                    .CompanyId = CInt(row("CompanyId"))
                    .DepartmentId = CInt(row("DepartmentId"))
                    .Gender = CStr(row("Gender"))
                    .Status = CStr(row("Status"))
                    .Designation = CStr(row("Designation"))
                    .Location = CStr(row("Location"))
                    .Grade = CStr(row("Grade"))
                    .EmployementType = CStr(row("EmployementType"))
                    .LoginName = CStr(row("LoginName"))
                    .Email = CStr(row("Email"))
                    .EmployeeRFIDNumber = CStr(row("EmployeeRFIDNumber"))
                    .EmployeeDevicePassword = CStr(row("EmployeeDevicePassword"))
                    .EmployeeDeviceGroup = CStr(row("EmployeeDeviceGroup"))
                    .Privilege = CStr(row("Privilege"))
                    .DeviceExpiryRule = CInt(row("DeviceExpiryRule"))
                    .DeviceExpirySartDate = CStr(row("DeviceExpiryStartDate"))
                    .DeviceExpiryEndDate = CStr(row("DeviceExpiryEndDate"))
                    .EmployeeEnrolledDevicePic = If(IsDBNull(row("BIOPhotoPic")), Nothing, CType(row("BIOPhotoPic"), Byte()))
                    .IsRecieveNotification = row("IsRecieveNotification").ToString()
                    .MigrateToOtherCryptography = CInt(row("MigrateToOtherCryptography"))
                    If Not IsDBNull(row("DOJ")) Then .DOJ = CDate(row("DOJ"))
                End With
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetEmployeeDetailsById(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            ReadEmployee(objEmployee, objError, "SELECT * FROM Employees WHERE EmployeeId=@Id", "@Id", objEmployee.EmployeeId)
        End Sub

        Public Shared Sub GetEmployeeDetailsByCode(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            ReadEmployee(objEmployee, objError, "SELECT * FROM Employees WHERE EmployeeCode=@Code", "@Code", objEmployee.EmployeeCode)
        End Sub

        ''' <summary>The same details, e-mail address among them.</summary>
        Public Shared Sub GetEmployeeotherDetailsById(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            GetEmployeeDetailsById(objEmployee, objError)
        End Sub

        Public Shared Sub GetEmployeeotherDetailsByCode(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            GetEmployeeDetailsByCode(objEmployee, objError)
        End Sub

        ''' <summary>Whether the password of the employee with this login name is in the new form (MigrateToOtherCryptography 1).</summary>
        Public Shared Sub CheckForMigratedToOtherCryptography(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT MigrateToOtherCryptography FROM Employees WHERE LoginName=@Login", "@Login", objEmployee.LoginName)
                If rows.Rows.Count > 0 Then objEmployee.MigrateToOtherCryptography = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub getEmployeeIdbyEmployeeCode(objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId FROM Employees WHERE EmployeeCode=@Code", "@Code", objEmployee.EmployeeCode)
                If rows.Rows.Count > 0 Then objEmployee.EmployeeId = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Finds the employee by code, or makes one (code as the code in the device too, the given
        ''' name or else the code) in the company with the short name CompanyCode, in device group
        ''' GroupId. Result is 1 when found, 2 when made, 0 when the company is unknown; a found
        ''' employee's stored name replaces an empty EmployeeName. UserId changes nothing.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCodeForWebAPI(EmployeeCode As String, CompanyCode As String, UserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef CompanyId As Integer, GroupId As Integer, ByRef EmployeeName As String, ByRef Result As Integer)
            Try
                Result = 0
                Dim found As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, EmployeeName, CompanyId FROM Employees WHERE EmployeeCode=@Code", "@Code", EmployeeCode)
                If found.Rows.Count > 0 Then
                    EmployeeId = CInt(found.Rows(0)("EmployeeId"))
                    CompanyId = CInt(found.Rows(0)("CompanyId"))
                    If String.IsNullOrEmpty(EmployeeName) Then EmployeeName = CStr(found.Rows(0)("EmployeeName"))
                    Result = 1
                    Return
                End If
                Dim company As New Company With {.CompanySName = CompanyCode}
                CompanyManagement.getCompanyIdbyCompanySName(company, objError)
                If company.CompanyId = 0 Then
                    If objError.Message = "" Then objError.Message = "Company " & CompanyCode & " does not exist."
                    Return
                End If
                CompanyId = company.CompanyId
                If String.IsNullOrEmpty(EmployeeName) Then EmployeeName = EmployeeCode
                EmployeeId = CInt(DatabaseConnection.GetTable("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, CompanyId, EmployeeDeviceGroup, DOJ) " &
                    "VALUES (@Code, @Name, @Code, @Company, @Group, CURDATE()); SELECT LAST_INSERT_ID()",
                    "@Code", EmployeeCode, "@Name", EmployeeName, "@Company", CompanyId, "@Group", GroupId.ToString()).Rows(0)(0))
                Result = 2
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Adds the employee, or with UpdateExisting updates the one with the same code (else that
        ''' is an error), with company, department and category by short name, and sets EmployeeId.
        ''' Answers the error's text, or "". UserId and the last flag change nothing.
        ''' </summary>
        Public Shared Function ImportEmployee(ByRef objEmployee As Employee, UserId As Integer, UpdateExisting As Boolean, Flag As Boolean) As String
            Dim objError As New ErrorObj
            Dim existing As New Employee With {.EmployeeCode = objEmployee.EmployeeCode}
            getEmployeeIdbyEmployeeCode(existing, objError)
            If objError.Message = "" AndAlso existing.EmployeeId > 0 AndAlso Not UpdateExisting Then Return "Employee code already exists."
            If objError.Message = "" Then ServiceManagement.ImportEmployee(objEmployee, objError, "", "")
            If objError.Message = "" Then getEmployeeIdbyEmployeeCode(objEmployee, objError)
            Return objError.Message
        End Function
    End Class
End Namespace
