Namespace Manage
    Partial Public Class ServiceManagement
        ''' <summary>Recalculates the attendance of every employee that matches the filter from FromDate to ToDate.</summary>
        Public Shared Sub CalculateAttendanceProcess(FromDate As Date, ToDate As Date, Filter As String, sSource As String, URL As String)
            Dim cache As DataSet = Nothing
            For Each row As DataRow In EmployeeManagement.EmployeeRows("EmployeeId", Nothing, True, Filter).Rows
                CalculateAttendenceManagement.CalculateEmployeeAttendance(CInt(row(0)), FromDate, ToDate, cache, Filter, True, False)
            Next
        End Sub
    End Class
End Namespace
