Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class EmployeeManagement
        ''' <summary>The employee whose code in the device this is: id, employee code and privilege (0s and "" when none is).</summary>
        Public Shared Sub getEmployeeIdbyDeviceCode(DeviceCode As String, CompanyId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef ShiftPolicy As Integer, ByRef EmployeeCode As String, ByRef ShiftName As String, ByRef EmployeeOptionsId As Integer)
            ' Only EmployeeId, EmployeeCode and EmployeeOptionsId are written here; on no match or
            ' an early failure each ByRef output keeps whatever the caller passed in.
            Try
                ' When several employees share the device code, only the first row returned is
                ' used.
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, EmployeeCode, Privilege FROM Employees WHERE EmployeeCodeInDevice=@Code", "@Code", DeviceCode)
                If rows.Rows.Count = 0 Then Return
                EmployeeId = CInt(rows.Rows(0)("EmployeeId"))
                EmployeeCode = CStr(rows.Rows(0)("EmployeeCode"))
                ' Val reads the leading number of the Privilege text, so "3" gives 3 and "" gives
                ' 0, where CInt on a non-numeric string would throw.
                EmployeeOptionsId = CInt(Val(rows.Rows(0)("Privilege")))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Signs an employee in by login name and password, with the departments they head; EmployeeId stays 0 when they don't match.</summary>
        Public Shared Sub GetEmployeeLoginDetails(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                ' Both the login name and the password must match the stored values for a row to
                ' come back.
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, EmployeeCode, EmployeeName, CompanyId, Email FROM Employees WHERE LoginName=@Login AND LoginPassword=@Password", "@Login", objEmployee.LoginName, "@Password", objEmployee.LoginPassword)
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                objEmployee.EmployeeId = CInt(row("EmployeeId"))
                objEmployee.EmployeeCode = CStr(row("EmployeeCode"))
                objEmployee.EmployeeName = CStr(row("EmployeeName"))
                objEmployee.CompanyId = CInt(row("CompanyId"))
                objEmployee.Email = CStr(row("Email"))
                ' The department lookup runs only after a match, with the EmployeeId just filled;
                ' its errors go into the same objError while the employee fields stay set.
                MobileServiceManagement.GetEmployeeDepartmentsList(objEmployee, objError)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
