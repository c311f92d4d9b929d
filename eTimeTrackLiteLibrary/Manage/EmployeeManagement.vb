Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Public Class EmployeeManagement
        ''' <summary>Signs an employee in by login name and password; EmployeeId stays 0 when they don't match.</summary>
        Public Shared Sub GetEmployeeLoginDetails(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, EmployeeCode, EmployeeName, CompanyId, Email FROM Employees WHERE LoginName=@Login AND LoginPassword=@Password", "@Login", objEmployee.LoginName, "@Password", objEmployee.LoginPassword)
                If rows.Rows.Count = 0 Then Return
                Dim row As DataRow = rows.Rows(0)
                objEmployee.EmployeeId = CInt(row("EmployeeId"))
                objEmployee.EmployeeCode = CStr(row("EmployeeCode"))
                objEmployee.EmployeeName = CStr(row("EmployeeName"))
                objEmployee.CompanyId = CInt(row("CompanyId"))
                objEmployee.Email = CStr(row("Email"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
