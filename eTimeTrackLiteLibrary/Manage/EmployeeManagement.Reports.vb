Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>Employees as the report pages choose them: by the user's companies and a filter in the pages' dialect.</summary>
    Partial Public Class EmployeeManagement
        ''' <summary>Each employee with the names of their company, department and category, and their company's logo.</summary>
        Friend Const EmployeeSelect As String = "SELECT e.EmployeeId, e.EmployeeCode, e.EmployeeName, e.EmployeeCodeInDevice, e.CompanyId, e.DepartmentId, e.CategoryId, " &
            "e.Gender, e.Status, e.Status EmployeesStatus, e.DOB, e.DOJ, e.DOR, e.Designation, e.Location, e.Grade, e.Team, e.EmployementType, e.ContactNo, e.ShiftId, e.WeeklyOff1, e.WeeklyOff2, " &
            "IFNULL(c.CompanyFName,'') CompanyFName, IFNULL(c.CompanySName,'') CompanySName, IFNULL(c.CompanyAddress,'') CompanyAddress, c.Logo, IFNULL(c.IsInvisible,0) IsInvisible, " &
            "IFNULL(d.DepartmentFName,'') DepartmentFName, IFNULL(d.DepartmentSName,'') DepartmentSName, IFNULL(g.CategoryFName,'') CategoryFName, IFNULL(g.CategorySName,'') CategorySName " &
            "FROM Employees e LEFT JOIN Companies c ON c.CompanyId=e.CompanyId LEFT JOIN Departments d ON d.DepartmentId=e.DepartmentId LEFT JOIN Categories g ON g.CategoryId=e.CategoryId"

        ''' <summary>
        ''' The employees of the companies listed ("1,2"; Nothing for every company) that match the
        ''' filter, those of invisible companies only with AccessInvisible.
        ''' </summary>
        Friend Shared Function EmployeeRows(columns As String, CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, Optional tail As String = " ORDER BY EmployeeId") As DataTable
            ' A NULL @Companies skips the company test, which lets every company through. The
            ' filter sits in its own parentheses, so an OR inside it cannot undo the company and
            ' visibility tests. The tail follows the WHERE clause and can carry GROUP BY as well
            ' as ORDER BY.
            Return DatabaseConnection.GetTable("SELECT " & columns & " FROM (" & EmployeeSelect & ") v WHERE (@Companies IS NULL OR FIND_IN_SET(CompanyId, @Companies)) " &
                "AND (@Invisible OR IsInvisible=0) AND (" & DatabaseConnection.AccessFilter(FilterExpression) & ")" & tail,
                "@Companies", If(CompanyIdList Is Nothing, Nothing, CompanyIdList.Replace(" ", "")), "@Invisible", AccessInvisible)
        End Function

        ''' <summary>The number of employees and of devices, which the licence limits count.</summary>
        Public Shared Sub getEmployeeAndDeviceCount(ByRef EmployeeCount As Integer, ByRef DeviceCount As Integer, ByRef objError As ErrorObj)
            Try
                ' Two scalar subqueries return a single row holding both totals: column 0 is
                ' employees and column 1 is devices.
                Dim counts As DataRow = DatabaseConnection.GetTable("SELECT (SELECT COUNT(*) FROM Employees), (SELECT COUNT(*) FROM Devices)").Rows(0)
                EmployeeCount = CInt(counts(0))
                DeviceCount = CInt(counts(1))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetEmployeeDetailsInArraylist(CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, ByRef EmployeeList As ArrayList, ByRef objError As ErrorObj, ByRef EmployeeTable As DataTable)
            ' EmployeeTable and EmployeeList come from the same rows and in the same order
            ' (EmployeeId). EmployeeList must already exist, because a Nothing list makes the
            ' first Add throw and the error ends up in objError. A missing DOB becomes 1 January
            ' 1900 and a missing DOJ becomes Date.MinValue. The logo is passed as Base64, or ""
            ' when there is none.
            Try
                EmployeeTable = EmployeeRows("*", CompanyIdList, AccessInvisible, FilterExpression)
                For Each row As DataRow In EmployeeTable.Rows
                    ' No DOR means still employed: it reads as the last date there is.
                    EmployeeList.Add(New Employee With {.EmployeeId = CInt(row("EmployeeId")), .EmployeeCode = CStr(row("EmployeeCode")), .EmployeeName = CStr(row("EmployeeName")),
                        .DeviceCode = CStr(row("EmployeeCodeInDevice")), .CompanyId = CInt(row("CompanyId")), .CompanySName = CStr(row("CompanySName")),
                        .DepartmentSName = CStr(row("DepartmentSName")), .CategorySName = CStr(row("CategorySName")), .Designation = CStr(row("Designation")),
                        .Location = CStr(row("Location")), .Grade = CStr(row("Grade")), .Team = CStr(row("Team")), .Gender = CStr(row("Gender")), .Status = CStr(row("Status")),
                        .EmployementType = CStr(row("EmployementType")), .CompanyAddress = CStr(row("CompanyAddress")),
                        .CompanyLogo = If(IsDBNull(row("Logo")), "", Convert.ToBase64String(CType(row("Logo"), Byte()))),
                        .DOB = If(IsDBNull(row("DOB")), New Date(1900, 1, 1), CDate(row("DOB"))), .DOJ = If(IsDBNull(row("DOJ")), Date.MinValue, CDate(row("DOJ"))), .DOR = If(IsDBNull(row("DOR")), Date.MaxValue.Date, CDate(row("DOR")))})
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>How many of the chosen employees each company has of each designation: CompanyId, Designation, Count.</summary>
        Public Shared Sub GetEmployeesDesignationGroupwise(CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String, ByRef DesignationTable As DataTable, ByRef objError As ErrorObj)
            Try
                ' The grouping goes into the tail, after the filter, so only employees that pass
                ' the filter are counted. Count is quoted with backticks so the column name cannot
                ' be read as the COUNT function.
                DesignationTable = EmployeeRows("CompanyId, Designation, COUNT(*) AS `Count`", CompanyIdList, AccessInvisible, FilterExpression, " GROUP BY CompanyId, Designation ORDER BY CompanyId, Designation")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The ids of the chosen employees, ordered by id (Order " asc" or " desc").</summary>
        Public Shared Sub GetEmployeeIdList(ByRef EmployeeIds As ArrayList, CompanyIdList As String, FilterExpression As String, Order As String)
            ' Anything other than "desc" after trimming and lower-casing, including Nothing, sorts
            ' ascending.
            Dim direction As String = If(Order IsNot Nothing AndAlso Order.Trim().ToLower() = "desc", " DESC", " ASC")
            ' Visibility is passed as True, so employees of invisible companies are always
            ' included here. This method has no Try, so a failing query throws to the caller.
            For Each row As DataRow In EmployeeRows("EmployeeId", CompanyIdList, True, FilterExpression, " ORDER BY EmployeeId" & direction).Rows
                EmployeeIds.Add(CInt(row(0)))
            Next
        End Sub

        Private Shared Sub DistinctValues(column As String, ByRef Values As ArrayList, ByRef objError As ErrorObj)
            Try
                ' Empty values are left out, and so are NULL ones, since NULL<>'' is not true.
                ' ORDER BY 1 sorts on the one selected column. The column name is joined into the
                ' SQL text and not passed as a parameter.
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT DISTINCT " & column & " FROM Employees WHERE " & column & "<>'' ORDER BY 1").Rows
                    Values.Add(CStr(row(0)))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Lists each distinct non-empty designation once, in sorted order.
        ''' </summary>
        Public Shared Sub GetDesignationFromEmployee(ByRef Designations As ArrayList, ByRef objError As ErrorObj)
            DistinctValues("Designation", Designations, objError)
        End Sub

        ''' <summary>
        ''' Lists each distinct non-empty location once, in sorted order.
        ''' </summary>
        Public Shared Sub GetLocationFromEmployee(ByRef Locations As ArrayList, ByRef objError As ErrorObj)
            DistinctValues("Location", Locations, objError)
        End Sub

        ''' <summary>
        ''' Lists each distinct non-empty employment type once, in sorted order.
        ''' </summary>
        Public Shared Sub GetEmployeementTypeFromEmployee(ByRef EmployementTypes As ArrayList, ByRef objError As ErrorObj)
            DistinctValues("EmployementType", EmployementTypes, objError)
        End Sub
    End Class
End Namespace
