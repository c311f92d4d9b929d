Namespace Data.Master
    <Serializable()>
    Public Class Employee
        Public Property EmployeeId As Integer
        Public Property EmployeeCode As String = ""
        Public Property EmployeeName As String = ""
        Public Property CompanyId As Integer
        Public Property LoginName As String = ""
        Public Property LoginPassword As String = ""
        Public Property Email As String = ""
    End Class
End Namespace
