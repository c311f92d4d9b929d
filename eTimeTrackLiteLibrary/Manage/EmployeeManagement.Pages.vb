Namespace Manage
    ''' <summary>The counts of the dashboards, and employees with their templates for the device pages.</summary>
    Partial Public Class EmployeeManagement
        ''' <summary>
        ''' Runs a query whose first column of the first row is a number and returns it as an
        ''' Integer. Callers pass a COUNT query, and since a COUNT with no GROUP BY always yields
        ''' exactly one row, Rows(0) exists even when no rows match, giving 0.
        ''' </summary>
        Private Shared Function Count(sql As String, ParamArray parameters As Object()) As Integer
            Return CInt(DatabaseConnection.GetTable(sql, parameters).Rows(0)(0))
        End Function

        Public Shared Function GetRegisteredEmployeeCount() As Integer
            Return Count("SELECT COUNT(*) FROM Employees")
        End Function

        ''' <summary>
        ''' Only the Status value "Working" counts as active. SaveEmployeeDetails stores "Working"
        ''' when no status is given.
        ''' </summary>
        Public Shared Function GetActiveEmployeeCount() As Integer
            Return Count("SELECT COUNT(*) FROM Employees WHERE Status='Working'")
        End Function

        ''' <summary>Employees with a punch today.</summary>
        Public Shared Function GetPresentEmployeeCount() As Integer
            ' The range runs from midnight today up to, but not including, midnight tomorrow, so a
            ' punch at 23:59:59 counts and one at 00:00 tomorrow does not. DISTINCT makes an
            ' employee with several punches count once. Punches are matched to employees through
            ' EmployeeCodeInDevice, not EmployeeId.
            Return Count("SELECT COUNT(DISTINCT e.EmployeeId) FROM Employees e JOIN " & DeviceManagement.DeviceLogsTable(Today) & " l ON l.UserId=e.EmployeeCodeInDevice " &
                "WHERE l.LogDate>=@From AND l.LogDate<@To", "@From", Today, "@To", Today.AddDays(1))
        End Function

        ''' <summary>Devices that called in the last five minutes.</summary>
        Public Shared Function GetActiveDevicesCount() As Integer
            ' Counts devices whose LastPing is no older than five minutes. Each count takes its
            ' own Now, so if a device's ping crosses the cutoff between two calls, it can appear
            ' in both this count and the inactive one, or in neither.
            Return Count("SELECT COUNT(*) FROM Devices WHERE LastPing>=@Since", "@Since", Now.AddMinutes(-5))
        End Function

        Public Shared Function GetInActiveDevicesCount() As Integer
            ' This is the complement of the active count with the same five-minute cutoff. Devices
            ' with a NULL LastPing are counted here, because NULL fails the >= test of the active
            ' count.
            Return Count("SELECT COUNT(*) FROM Devices WHERE LastPing IS NULL OR LastPing<@Since", "@Since", Now.AddMinutes(-5))
        End Function

        ''' <summary>The employees the filter picks, by employee code ("asc" or "desc").</summary>
        Public Shared Sub GetAllEmployees(ByRef objDataView As DataView, FilterExpression As String, ByRef objError As ErrorObj, SortOrder As String)
            Try
                ' The inner select limits the columns the filter can see to those listed. The sort
                ' is descending only when SortOrder, trimmed and lower-cased, is "desc", so " DESC
                ' " gives descending while Nothing or any other value gives ascending.
                objDataView = DatabaseConnection.GetTable("SELECT * FROM (SELECT EmployeeId, EmployeeCode, EmployeeName, EmployeeCodeInDevice, CompanyId, DepartmentId, " &
                    "Status, Location, EmployeeRFIDNumber, EmployeeDeviceGroup, Privilege FROM Employees) e" & " WHERE " & DatabaseConnection.AccessFilter(FilterExpression) &
                    " ORDER BY EmployeeCode" & If(If(SortOrder, "").Trim().ToLower() = "desc", " DESC", "")).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The punches of one device on one day: UserId, LogDate, Direction.</summary>
        Public Shared Sub GetDeviceLogsasPerDate(ByRef objDataView As DataView, LogDate As String, DeviceId As String, ByRef objError As ErrorObj)
            Try
                ' CDate throws on a date string it cannot read, and the exception ends up in
                ' objError. The time part is dropped so that the range covers the whole day.
                Dim day As Date = CDate(LogDate).Date
                ' Val reads the leading number of DeviceId, so "12x" becomes 12 and "abc" becomes
                ' 0. The logs table is chosen from the day itself, so it matches the day being
                ' queried.
                objDataView = DatabaseConnection.GetTable("SELECT UserId, LogDate, Direction FROM " & DeviceManagement.DeviceLogsTable(day) &
                    " WHERE DeviceId=@Device AND LogDate>=@From AND LogDate<@To ORDER BY LogDate", "@Device", CInt(Val(DeviceId)), "@From", day, "@To", day.AddDays(1)).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' The employees of the user's companies that the filter picks (only those with templates
        ''' when WithBioOnly), with their device details, photo (BIOPhoto1, Base64) and template counts.
        ''' </summary>
        Public Shared Sub GetEmployeeBioDetailsWithFilterExperession(ByRef objDataView As DataView, CompanyIdList As String, AccessInvisible As Boolean, FilterExpression As String,
                                                                    ByRef objError As ErrorObj, WithBioOnly As Boolean, BioType As String, SortOrder As String)
            Try
                ' Builds a correlated subquery that counts one employee's templates with Valid not
                ' 0 that also meet the given condition.
                Dim bioCount = Function(condition As String) "(SELECT COUNT(*) FROM EmployeeBio b WHERE b.EmployeeId=e.EmployeeId AND b.Valid<>0 AND " & condition & ")"
                ' Face templates are split by BioId: 121 and 122 count as AIFaceCount and all
                ' other face ids as FaceCount, so each valid face template is counted exactly
                ' once. With WithBioOnly, only employees whose four counts add up to more than 0
                ' are kept. Spaces are removed from the company list, so " 1, 2" becomes "1,2" for
                ' FIND_IN_SET.
                Dim table As DataTable = DatabaseConnection.GetTable("SELECT * FROM (SELECT e.EmployeeId, e.EmployeeCode, e.EmployeeName, e.EmployeeCodeInDevice, e.CompanyId, " &
                    "IFNULL(c.CompanySName,'') CompanySName, IFNULL(d.DepartmentSName,'') DepartmentSName, e.Location, e.Status, e.EmployeeDeviceGroup, e.EmployeeRFIDNumber, e.EmployeeDevicePassword, " &
                    "e.EmployeeDevicePassword AS DevicePassword, e.Privilege AS C7, e.DeviceExpiryRule, e.DeviceExpiryStartDate, e.DeviceExpiryEndDate, e.BIOPhotoPic, " &
                    bioCount("b.BioType='Fingerprint'") & " AS FPCount, " & bioCount("b.BioType='Palm'") & " AS PalmCount, " &
                    bioCount("b.BioType='Face' AND b.BioId NOT IN (121,122)") & " AS FaceCount, " & bioCount("b.BioType='Face' AND b.BioId IN (121,122)") & " AS AIFaceCount " &
                    "FROM Employees e LEFT JOIN Companies c ON c.CompanyId=e.CompanyId LEFT JOIN Departments d ON d.DepartmentId=e.DepartmentId WHERE FIND_IN_SET(e.CompanyId, @Companies)) e" & " WHERE " & DatabaseConnection.AccessFilter(FilterExpression) &
                    If(WithBioOnly, " AND " & "FPCount+PalmCount+FaceCount+AIFaceCount>0", "") &
                    " ORDER BY EmployeeCode" & If(If(SortOrder, "").Trim().ToLower() = "desc", " DESC", ""), "@Companies", If(CompanyIdList, "").Replace(" ", ""))
                ' The Base64 photo is built in .NET after the query and added as a new string
                ' column. An employee with no photo gets "" in this column rather than DBNull.
                table.Columns.Add("BIOPhoto1", GetType(String))
                For Each row As DataRow In table.Rows
                    row("BIOPhoto1") = If(IsDBNull(row("BIOPhotoPic")), "", Convert.ToBase64String(CType(row("BIOPhotoPic"), Byte())))
                Next
                objDataView = table.DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The valid templates the filter picks: EmployeeId, BioType, BioId, Bio, BioVersion.</summary>
        Public Shared Sub GetEmployeeBioWithFilterExperession(ByRef objDataView As DataView, FilterExpression As String, ByRef objError As ErrorObj)
            Try
                ' Templates with Valid equal to 0 are never returned. Rows are ordered by
                ' EmployeeId, BioType, BioId, so each employee's templates come together.
                objDataView = DatabaseConnection.GetTable("SELECT * FROM (SELECT EmployeeId, BioType, BioId, Bio, BioVersion FROM EmployeeBio WHERE Valid<>0) b" &
                    " WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId, BioType, BioId").DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
