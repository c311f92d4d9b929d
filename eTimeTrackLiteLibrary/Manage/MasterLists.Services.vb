Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>Leave entries as the services add, change and check them.</summary>
    Partial Public Class LeaveEntryManagement
        ''' <summary>The part of the day a leave takes: HalfDay, QuarterDay, 3/4Day, else the whole day.</summary>
        Public Shared Function LeavePart(LeaveStatus As String) As Double
            Select Case LeaveStatus
                Case "HalfDay" : Return 0.5
                Case "QuarterDay" : Return 0.25
                Case "3/4Day" : Return 0.75
                Case Else : Return 1
            End Select
        End Function

        ''' <summary>The days a leave takes: each day of it, the part of it that its LeavePart says.</summary>
        Friend Shared Function LeaveDays(FromDate As Date, ToDate As Date, LeaveStatus As String) As Double
            Return (Math.Abs((ToDate.Date - FromDate.Date).Days) + 1) * LeavePart(LeaveStatus)
        End Function

        ''' <summary>
        ''' The leaves of a type an employee may take in a year: the employee's own allowance when
        ''' set (not DBNull), else the type's YearlyLimit when its Gender is "All" or the employee's, else 0.
        ''' </summary>
        Public Shared Function Allowance(OwnAllowance As Object, YearlyLimit As Object, TypeGender As String, EmployeeGender As String) As Double
            If Not IsDBNull(OwnAllowance) Then Return CDbl(OwnAllowance)
            Return If(TypeGender = "All" OrElse TypeGender = EmployeeGender, CDbl(YearlyLimit), 0)
        End Function

        ''' <summary>
        ''' Whether the leave fits the employee's allowance for its type in the year it begins:
        ''' the employee's AllowedLeaves that year when set, else the type's YearlyLimit (0 when
        ''' the type is for the other gender). A type with no limit (0) and no allowance set is
        ''' not counted. Every leave of that type beginning that year counts as taken.
        ''' </summary>
        Private Shared Function WithinBalance(EmployeeId As Integer, objLeaveEntry As LeaveEntry) As Boolean
            Dim year As String = objLeaveEntry.FromDate.Year.ToString()
            Dim types As DataTable = DatabaseConnection.GetTable("SELECT t.YearlyLimit, t.Gender, IFNULL(e.Gender,'') EmployeeGender, s.AllowedLeaves FROM LeaveTypes t " &
                "LEFT JOIN Employees e ON e.EmployeeId=@Employee LEFT JOIN EmployeeLeaveSummary s ON s.EmployeeId=@Employee AND s.LeaveYear=@Year AND s.LeaveTypeId=t.LeaveTypeId " &
                "WHERE t.LeaveTypeId=@Type", "@Employee", EmployeeId, "@Year", year, "@Type", objLeaveEntry.LeaveTypeId)
            If types.Rows.Count = 0 Then Return True
            Dim type As DataRow = types.Rows(0)
            If IsDBNull(type("AllowedLeaves")) AndAlso CDbl(type("YearlyLimit")) <= 0 Then Return True
            Dim allowed As Double = Allowance(type("AllowedLeaves"), type("YearlyLimit"), CStr(type("Gender")), CStr(type("EmployeeGender")))
            Dim taken As Double = LeaveDays(objLeaveEntry.FromDate, objLeaveEntry.ToDate, objLeaveEntry.LeaveStatus)
            For Each row As DataRow In DatabaseConnection.GetTable("SELECT FromDate, ToDate, LeaveStatus FROM LeaveEntries WHERE EmployeeId=@Employee AND LeaveTypeId=@Type AND YEAR(FromDate)=@Year",
                    "@Employee", EmployeeId, "@Type", objLeaveEntry.LeaveTypeId, "@Year", CInt(year)).Rows
                taken += LeaveDays(CDate(row("FromDate")), CDate(row("ToDate")), CStr(row("LeaveStatus")))
            Next
            Return taken <= allowed
        End Function

        ''' <summary>
        ''' Adds the leave for each employee of EmployeeList (EmployeeId when the list is empty);
        ''' with CheckBalance an employee whose allowance it would exceed is put in
        ''' FailedEmployees instead.
        ''' </summary>
        Public Shared Sub AddLeaveEntry(objLeaveEntry As LeaveEntry, ByRef FailedEmployees As ArrayList, ByRef objError As ErrorObj, CheckBalance As Boolean)
            Try
                Dim employees As IEnumerable = If(objLeaveEntry.EmployeeList IsNot Nothing AndAlso objLeaveEntry.EmployeeList.Count > 0, objLeaveEntry.EmployeeList, {objLeaveEntry.EmployeeId})
                For Each id As Object In employees
                    Dim employeeId As Integer = CInt(id)
                    If CheckBalance AndAlso Not WithinBalance(employeeId, objLeaveEntry) Then
                        FailedEmployees.Add(employeeId)
                        Continue For
                    End If
                    objLeaveEntry.LeaveEntryId = CInt(DatabaseConnection.GetTable("INSERT INTO LeaveEntries (EmployeeId, LeaveTypeId, FromDate, ToDate, LeaveStatus, IsApproved, Remarks, ApprovedBy, LastModifiedBy, CreatedDate) " &
                        "VALUES (@Employee, @Type, @From, @To, @Status, @Approved, @Remarks, @ApprovedBy, @ModifiedBy, @Created); SELECT LAST_INSERT_ID()",
                        "@Employee", employeeId, "@Type", objLeaveEntry.LeaveTypeId, "@From", objLeaveEntry.FromDate.Date, "@To", objLeaveEntry.ToDate.Date,
                        "@Status", If(objLeaveEntry.LeaveStatus, ""), "@Approved", CInt(Val(objLeaveEntry.IsApproved)), "@Remarks", If(objLeaveEntry.Remarks, ""),
                        "@ApprovedBy", If(objLeaveEntry.ApprovedBy, ""), "@ModifiedBy", If(objLeaveEntry.LastModifiedBy, ""),
                        "@Created", If(objLeaveEntry.CreatedDate = Date.MinValue, Now, objLeaveEntry.CreatedDate)).Rows(0)(0))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateLeaveEntryById(objLeaveEntry As LeaveEntry, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE LeaveEntries SET EmployeeId=@Employee, LeaveTypeId=@Type, FromDate=@From, ToDate=@To, LeaveStatus=@Status, IsApproved=@Approved, " &
                    "Remarks=@Remarks, ApprovedBy=@ApprovedBy, LastModifiedBy=@ModifiedBy WHERE LeaveEntryId=@Id",
                    "@Employee", objLeaveEntry.EmployeeId, "@Type", objLeaveEntry.LeaveTypeId, "@From", objLeaveEntry.FromDate.Date, "@To", objLeaveEntry.ToDate.Date,
                    "@Status", If(objLeaveEntry.LeaveStatus, ""), "@Approved", CInt(Val(objLeaveEntry.IsApproved)), "@Remarks", If(objLeaveEntry.Remarks, ""),
                    "@ApprovedBy", If(objLeaveEntry.ApprovedBy, ""), "@ModifiedBy", If(objLeaveEntry.LastModifiedBy, ""), "@Id", objLeaveEntry.LeaveEntryId)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The employee's leave entries that share a day with this one (LeaveEntryId, CreatedDate); answers the error's text, or "".</summary>
        Public Shared Function GetLeaveEntryIfExists(objLeaveEntry As LeaveEntry, ByRef objDataTable As DataTable) As String
            Try
                objDataTable = DatabaseConnection.GetTable("SELECT LeaveEntryId, CreatedDate FROM LeaveEntries WHERE EmployeeId=@Employee AND FromDate<=@To AND ToDate>=@From ORDER BY LeaveEntryId",
                    "@Employee", objLeaveEntry.EmployeeId, "@From", objLeaveEntry.FromDate.Date, "@To", objLeaveEntry.ToDate.Date)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class

    Partial Public Class LeaveTypeManagement
        Public Shared Sub GetLeaveTypeDetailsById(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT LeaveTypeSName, LeaveTypeFName FROM LeaveTypes WHERE LeaveTypeId=@Id", "@Id", objLeaveType.LeaveTypeId)
                If rows.Rows.Count = 0 Then Return
                objLeaveType.LeaveTypeSName = CStr(rows.Rows(0)(0))
                objLeaveType.LeaveTypeFName = CStr(rows.Rows(0)(1))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Sets LeaveTypeId to that of the type with this short name (stays 0 when there is none).</summary>
        Public Shared Sub getLeaveTypeIdbyLeaveTypeSName(objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT LeaveTypeId FROM LeaveTypes WHERE LeaveTypeSName=@Name", "@Name", objLeaveType.LeaveTypeSName)
                If rows.Rows.Count > 0 Then objLeaveType.LeaveTypeId = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class CompanyManagement
        ''' <summary>Sets CompanyId to that of the company with this short name (stays 0 when there is none).</summary>
        Public Shared Sub getCompanyIdbyCompanySName(objCompany As Company, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT CompanyId FROM Companies WHERE CompanySName=@Name", "@Name", objCompany.CompanySName)
                If rows.Rows.Count > 0 Then objCompany.CompanyId = CInt(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Partial Public Class DepartmentManagement
        Public Shared Sub GetDepartmentDetailsById(ByRef objDepartment As Department, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT DepartmentSName FROM Departments WHERE DepartmentId=@Id", "@Id", objDepartment.DepartmentId)
                If rows.Rows.Count > 0 Then objDepartment.DepartmentShortName = CStr(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Public Class GeofenceManagement
        Public Shared Sub GetGeofenceDetailsById(ByRef objGeofence As Geofence, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT Locations FROM Geofences WHERE GeofenceId=@Id", "@Id", objGeofence.GeofenceId)
                If rows.Rows.Count > 0 Then objGeofence.Locations = CStr(rows.Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Public Class HolidayManagement
        ''' <summary>"" when the holiday may be added, else why not: its company (or every company) already has one that day.</summary>
        Public Shared Function ValidateHoliday(objHoliday As Holiday) As String
            Try
                Dim count As Object = DatabaseConnection.GetTable("SELECT COUNT(*) FROM Holidays WHERE HolidayDate=@Date AND (CompanyId=@Company OR CompanyId=0 OR @Company=0)",
                    "@Date", CDate(objHoliday.HolidayDate), "@Company", objHoliday.CompanyId).Rows(0)(0)
                Return If(CInt(count) > 0, "A holiday already exists on " & objHoliday.HolidayDate & ".", "")
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Shared Sub AddHoliday(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
            Try
                objHoliday.HolidayId = CInt(DatabaseConnection.GetTable("INSERT INTO Holidays (HolidayDate, HolidayName, CompanyId, Description) VALUES (@Date, @Name, @Company, @Description); SELECT LAST_INSERT_ID()",
                    "@Date", CDate(objHoliday.HolidayDate), "@Name", objHoliday.HolidayName, "@Company", objHoliday.CompanyId, "@Description", If(objHoliday.Description, "")).Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Deletes the company's holidays on that date; none there is an error.</summary>
        Public Shared Sub DeleteHolidayByDateAndCompanyId(objHoliday As Holiday, ByRef objError As ErrorObj)
            Try
                If DatabaseConnection.Execute("DELETE FROM Holidays WHERE HolidayDate=@Date AND CompanyId=@Company", "@Date", CDate(objHoliday.HolidayDate), "@Company", objHoliday.CompanyId) = 0 Then
                    objError.Message = "No holiday on " & objHoliday.HolidayDate & "."
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class

    Public Class ShiftRotationMasterManagement
        ''' <summary>
        ''' Gives the employee (by code) their shifts for this year from their joining day on:
        ''' the roster named ShiftRosterMasterName in turn, or their own shift when there is no
        ''' such roster. Shifts already given from that day on are replaced.
        ''' </summary>
        Public Shared Sub AddEmployeeShiftFromRosters(objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim employees As DataTable = DatabaseConnection.GetTable("SELECT EmployeeId, ShiftId, DOJ FROM Employees WHERE EmployeeCode=@Code", "@Code", objEmployee.EmployeeCode)
                If employees.Rows.Count = 0 Then Return
                Dim employee As DataRow = employees.Rows(0)
                Dim yearEnd As New Date(Today.Year, 12, 31)
                Dim day As New Date(Today.Year, 1, 1)
                If Not IsDBNull(employee("DOJ")) AndAlso CDate(employee("DOJ")) > day Then day = CDate(employee("DOJ"))
                Dim roster As DataTable = DatabaseConnection.GetTable("SELECT ShiftId, Days FROM ShiftRosters WHERE ShiftRosterMasterName=@Name ORDER BY Sequence, ShiftRosterId", "@Name", If(objEmployee.ShiftRosterMasterName, ""))
                DatabaseConnection.Execute("DELETE FROM EmployeeShifts WHERE EmployeeId=@Id AND FromDate>=@From", "@Id", employee("EmployeeId"), "@From", day)
                Dim turn As Integer = 0
                While day <= yearEnd
                    Dim shiftId As Object = If(roster.Rows.Count = 0, employee("ShiftId"), roster.Rows(turn Mod roster.Rows.Count)("ShiftId"))
                    Dim last As Date = If(roster.Rows.Count = 0, yearEnd, day.AddDays(Math.Max(1, CInt(roster.Rows(turn Mod roster.Rows.Count)("Days"))) - 1))
                    If last > yearEnd Then last = yearEnd
                    DatabaseConnection.Execute("INSERT INTO EmployeeShifts (EmployeeId, ShiftId, FromDate, ToDate) VALUES (@Id, @Shift, @From, @To)", "@Id", employee("EmployeeId"), "@Shift", shiftId, "@From", day, "@To", last)
                    day = last.AddDays(1)
                    turn += 1
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
