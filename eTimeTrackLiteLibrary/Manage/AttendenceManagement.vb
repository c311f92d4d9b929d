Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The overtime register: each calculated day's overtime and whether it is paid.</summary>
    Partial Public Class AttendenceManagement
        ''' <summary>
        ''' One row an employee of the user's companies that the filter (over Employees., Departments.
        ''' and Companies. columns) picks, by code: EmployeeId, EmployeeCode, EmployeeName,
        ''' DepartmentSName, and for each day d of the month of MonthDate "OTd", the day's overtime
        ''' as H:mm ("-" when the day is not calculated), and "d", whether it is paid.
        ''' </summary>
        Public Shared Sub GetEmployeeAttendanceOvertimeDetails(ByRef objDataSet As DataSet, CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, ByRef objError As ErrorObj, MonthDate As DateTime)
            Try
                Dim first As New Date(MonthDate.Year, MonthDate.Month, 1)
                Dim table As DataTable = DatabaseConnection.GetTable("SELECT Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, IFNULL(Departments.DepartmentSName,'') AS DepartmentSName " &
                    "FROM Employees LEFT JOIN Departments ON Departments.DepartmentId=Employees.DepartmentId LEFT JOIN Companies ON Companies.CompanyId=Employees.CompanyId " &
                    "WHERE FIND_IN_SET(Employees.CompanyId, @Companies) AND (@Invisible OR IFNULL(Companies.IsInvisible,0)=0) AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ") " &
                    "ORDER BY Employees.EmployeeCode", "@Companies", If(CompanyIdList, "").Replace(" ", ""), "@Invisible", AccessInvisible)
                For day As Integer = 1 To Date.DaysInMonth(first.Year, first.Month)
                    table.Columns.Add(day.ToString(), GetType(Boolean)).DefaultValue = False
                    table.Columns.Add("OT" & day).DefaultValue = "-"
                Next
                Dim rows As New Dictionary(Of Integer, DataRow)
                For Each row As DataRow In table.Rows
                    For Each column As DataColumn In table.Columns
                        If IsDBNull(row(column)) Then row(column) = column.DefaultValue
                    Next
                    rows(CInt(row("EmployeeId"))) = row
                Next
                For Each log As DataRow In DatabaseConnection.GetTable("SELECT EmployeeId, DAY(AttendanceDate) AS AttDay, OverTime, IsOTPayable FROM AttendanceLogs WHERE AttendanceDate>=@From AND AttendanceDate<@To",
                        "@From", first, "@To", first.AddMonths(1)).Rows
                    If Not rows.ContainsKey(CInt(log("EmployeeId"))) Then Continue For
                    Dim row As DataRow = rows(CInt(log("EmployeeId")))
                    row("OT" & CInt(log("AttDay"))) = (CInt(log("OverTime")) \ 60) & ":" & (CInt(log("OverTime")) Mod 60).ToString("00")
                    row(CInt(log("AttDay")).ToString()) = CInt(log("IsOTPayable")) <> 0
                Next
                objDataSet.Tables.Clear()
                objDataSet.Tables.Add(table)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The employee's calculated day (AttDate yyyy-MM-dd): its AttendanceLogId and Status "yes", else Status "no".</summary>
        Public Shared Sub GetEmployeeAttendanceLogDetailsByAttDate(EmployeeCode As String, AttDate As String, ByRef objAttendenceLogs As AttendenceLogs, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT a.AttendanceLogId FROM AttendanceLogs a JOIN Employees e ON e.EmployeeId=a.EmployeeId WHERE e.EmployeeCode=@Code AND a.AttendanceDate=@Date",
                    "@Code", EmployeeCode, "@Date", CDate(AttDate))
                objAttendenceLogs.Status = If(rows.Rows.Count > 0, "yes", "no")
                If rows.Rows.Count > 0 Then objAttendenceLogs.AttendanceLogId = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Sets the overtime (H:mm) of the calculated days listed, and whether it is paid.</summary>
        Public Shared Sub UpdateOverTime(AttendanceLogIds As ArrayList, OverTime As String, IsPayable As Boolean, ByRef objError As ErrorObj)
            Try
                Dim time As Match = Regex.Match(If(OverTime, "").Trim(), "^([0-9]{1,3}):([0-5][0-9])$")
                If Not time.Success Then
                    objError.Message = "Invalid over time: " & OverTime
                    Return
                End If
                For Each id As Object In AttendanceLogIds
                    DatabaseConnection.Execute("UPDATE AttendanceLogs SET OverTime=@Minutes, IsOTPayable=@Payable WHERE AttendanceLogId=@Id",
                        "@Minutes", CInt(time.Groups(1).Value) * 60 + CInt(time.Groups(2).Value), "@Payable", If(IsPayable, -1, 0), "@Id", CInt(id))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
