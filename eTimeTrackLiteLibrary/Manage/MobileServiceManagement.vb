Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>
    ''' What the mobile app's service (MobileWebService/MobileAppService.asmx) asks of the
    ''' database. The lists take a filter in the pages' dialect over the columns they answer
    ''' (with EmployeeId, CompanyId and DepartmentId of the employee); LoginName, which the
    ''' filter already accounts for, changes nothing.
    ''' </summary>
    Public Class MobileServiceManagement
        Private Shared Function Query(sql As String, FilterExpression As String, order As String, ParamArray parameters As Object()) As DataSet
            Dim data As New DataSet()
            data.Tables.Add(DatabaseConnection.GetTable("SELECT * FROM (" & sql & ") v WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY " & order, parameters))
            Return data
        End Function

        ''' <summary>
        ''' IsAuthorised when the login name and password (in its one-way form) are an
        ''' employee's; then the employee is filled and Message is "EmployeeId|||EmployeeCode|||EmployeeName".
        ''' A password checked in the old form (LoginNewPassword set) is stored again in the new one.
        ''' </summary>
        Public Shared Sub CheckExistingUser(UserName As String, Password As String, ByRef IsAuthorised As Boolean, ByRef objError As ErrorObj, ByRef Message As String, ByRef objEmployee As Employee)
            IsAuthorised = False
            If String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password) Then Return
            Dim found As New Employee
            EmployeeManagement.ReadEmployee(found, objError, "SELECT * FROM Employees WHERE LoginName=@Login AND LoginPassword=@Password", "@Login", UserName, "@Password", Password)
            If found.EmployeeId = 0 Then Return
            Try
                If objEmployee.LoginNewPassword <> "" Then
                    DatabaseConnection.Execute("UPDATE Employees SET LoginPassword=@Password, MigrateToOtherCryptography=1 WHERE EmployeeId=@Id", "@Password", objEmployee.LoginNewPassword, "@Id", found.EmployeeId)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            found.LoginPassword = Password
            objEmployee = found
            IsAuthorised = True
            Message = found.EmployeeId & "|||" & found.EmployeeCode & "|||" & found.EmployeeName
        End Sub

        ''' <summary>Fills EmployeeDepartmentList with the departments the employee heads.</summary>
        Public Shared Sub GetEmployeeDepartmentsList(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                objEmployee.EmployeeDepartmentList = New ArrayList()
                For Each row As DataRow In DatabaseConnection.GetTable("SELECT DISTINCT DepartmentId FROM DepartmentHeads WHERE EmployeeId=@Id ORDER BY DepartmentId", "@Id", objEmployee.EmployeeId).Rows
                    objEmployee.EmployeeDepartmentList.Add(CInt(row(0)))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The employee with this login name: EmployeeId, EmployeeCode, EmployeeCodeInDevice, GeofenceId, CompanyId, DepartmentId, Gender, EmployeeName, Email.</summary>
        Public Shared Sub GetEmployeesDetailsByLoginName(LoginName As String, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Try
                objDataSet = Query("SELECT EmployeeId, EmployeeCode, EmployeeCodeInDevice, GeofenceId, CompanyId, DepartmentId, Gender, EmployeeName, Email FROM Employees WHERE LoginName=@Login AND LoginName<>''",
                    "", "EmployeeId", "@Login", If(LoginName, ""))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The device that stands for the mobile app (DeviceType "Mobile"): its id and time zone; the device is kept as given when there is none.</summary>
        Public Shared Sub GetMobileDeviceId(ByRef objDevice As Device, ByRef objError As ErrorObj)
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT DeviceId, TimeZone FROM Devices WHERE DeviceType='Mobile' ORDER BY DeviceId LIMIT 1")
                If rows.Rows.Count = 0 Then Return
                objDevice.DeviceId = CInt(rows.Rows(0)("DeviceId"))
                objDevice.TimeZone = CStr(rows.Rows(0)("TimeZone"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetParallelDatabaseDetailsForWeb(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            DeviceManagement.GetParallelDatabaseDetails(objDetails, objError)
        End Sub

        ''' <summary>
        ''' Stores a punch from the mobile app with its photo, place and address in its monthly
        ''' table; approved (-1) when made inside the employee's geofence, else to be approved (0).
        ''' IsAdded tells whether it was stored; the same punch again is a PRIMARY KEY error.
        ''' SerialNumber, EmployeeCode and EmployeeId change nothing (the punch is the code in the device's).
        ''' </summary>
        Public Shared Sub AddDeviceLogsForWebMonthwise(DeviceId As Integer, SerialNumber As String, EmployeeCodeInDevice As String, LogDate As Date, Direction As String, FileName As String,
                                                        Latitude As String, Longitude As String, Photo As Byte(), LocationAddress As String, ByRef IsAdded As Boolean, ByRef objError As ErrorObj,
                                                        EmployeeCode As String, EmployeeId As Integer, IsValidGeofence As Boolean)
            Try
                Dim table As String = DeviceManagement.DeviceLogsTable(LogDate)
                IsAdded = DatabaseConnection.Execute("INSERT IGNORE INTO " & table & " (DownloadDate, DeviceId, UserId, LogDate, Direction, VerificationMode, IsApproved, Latitude, Longitude, FileName, AttendancePhoto, LocationAddress) " &
                    "VALUES (@Now, @Device, @User, @LogDate, @Direction, 'Mobile', @Approved, @Latitude, @Longitude, @File, @Photo, @Address)",
                    "@Now", Now, "@Device", DeviceId, "@User", EmployeeCodeInDevice, "@LogDate", New Date(LogDate.Year, LogDate.Month, LogDate.Day, LogDate.Hour, LogDate.Minute, LogDate.Second),
                    "@Direction", If(Direction, "").ToLower(), "@Approved", If(IsValidGeofence, -1, 0), "@Latitude", If(Latitude, ""), "@Longitude", If(Longitude, ""),
                    "@File", If(FileName, ""), "@Photo", Photo, "@Address", If(LocationAddress, "")) > 0
                If Not IsAdded Then objError.Message = "Violation of PRIMARY KEY: this punch is already stored."
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Calculated days: AttendanceLogId, EmployeeId, EmployeeCode, EmployeeName, CompanyId, DepartmentId, AttendanceDate, StatusCode, Intime, OutTime, Duration, ShiftSName.</summary>
        Public Shared Sub GetAttendanceDetails(LoginName As String, FilterExpression As String, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Try
                objDataSet = Query("SELECT a.AttendanceLogId, a.EmployeeId, e.EmployeeCode, e.EmployeeName, e.CompanyId, e.DepartmentId, a.AttendanceDate, a.StatusCode, a.InTime AS Intime, a.OutTime, " &
                    "a.Duration, IFNULL(s.ShiftSName,'') ShiftSName FROM AttendanceLogs a JOIN Employees e ON e.EmployeeId=a.EmployeeId LEFT JOIN Shifts s ON s.ShiftId=a.ShiftId",
                    FilterExpression, "AttendanceDate, EmployeeCode")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Punches from FromDate to ToDate (the whole day when it has no time): DeviceLogId, UserId, LogDate, Direction, IsApproved, EmployeeId, EmployeeCode, EmployeeName, CompanyId, DepartmentId.</summary>
        Public Shared Sub GetPunchLogs(LoginName As String, FilterExpression As String, FromDate As Date, ToDate As Date, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Dim logs As New DataTable()
            Try
                Dim until As Date = If(ToDate = ToDate.Date, ToDate.AddDays(1), ToDate)
                For Each table As String In DeviceManagement.DeviceLogsTables(FromDate, until.AddTicks(-1))
                    logs.Merge(Query("SELECT l.DeviceLogId, l.UserId, l.LogDate, l.Direction, l.IsApproved, e.EmployeeId, e.EmployeeCode, e.EmployeeName, e.CompanyId, e.DepartmentId " &
                        "FROM " & table & " l JOIN Employees e ON e.EmployeeCodeInDevice=l.UserId WHERE l.LogDate>=@From AND l.LogDate<@To",
                        FilterExpression, "LogDate", "@From", FromDate, "@To", until).Tables(0))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            objDataSet = New DataSet()
            objDataSet.Tables.Add(logs)
        End Sub

        ''' <summary>Shifts given to employees: EmployeeShiftId, EmployeeId, EmployeeCode, EmployeeName, CompanyId, DepartmentId, ShiftSName, ShiftType, FromDate, ToDate.</summary>
        Public Shared Sub GetShiftDetails(LoginName As String, FilterExpression As String, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Try
                objDataSet = Query("SELECT es.EmployeeShiftId, es.EmployeeId, e.EmployeeCode, e.EmployeeName, e.CompanyId, e.DepartmentId, s.ShiftSName, s.ShiftType, es.FromDate, es.ToDate " &
                    "FROM EmployeeShifts es JOIN Employees e ON e.EmployeeId=es.EmployeeId JOIN Shifts s ON s.ShiftId=es.ShiftId", FilterExpression, "FromDate, EmployeeCode")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Leave entries: LeaveEntryId, EmployeeId, EmployeeCode, EmployeeName, CompanyId, DepartmentId, FromDate, ToDate, LeaveTypeId, LeaveTypeSName, LeaveStatus, IsApproved, Remarks, ApprovedBy, CreatedDate.</summary>
        Public Shared Sub GetLeaveEntries(LoginName As String, FilterExpression As String, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Try
                objDataSet = Query("SELECT l.LeaveEntryId, l.EmployeeId, e.EmployeeCode, e.EmployeeName, e.CompanyId, e.DepartmentId, l.FromDate, l.ToDate, l.LeaveTypeId, IFNULL(t.LeaveTypeSName,'') LeaveTypeSName, " &
                    "l.LeaveStatus, l.IsApproved, l.Remarks, l.ApprovedBy, l.CreatedDate FROM LeaveEntries l JOIN Employees e ON e.EmployeeId=l.EmployeeId LEFT JOIN LeaveTypes t ON t.LeaveTypeId=l.LeaveTypeId",
                    FilterExpression, "FromDate DESC, LeaveEntryId DESC")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Outdoor duty entries: SpecialEntryId, SpecialType, EmployeeId, EmployeeCode, EmployeeName, CompanyId, DepartmentId, FromDate, ToDate, Duration, BeginTime, EndTime, BeginTime2, EndTime2, IsApproved, Remarks, ApprovedBy, CreatedDate.</summary>
        Public Shared Sub GetODEntries(LoginName As String, FilterExpression As String, ByRef objDataSet As DataSet, ByRef objError As ErrorObj)
            Try
                objDataSet = Query("SELECT o.SpecialOffEntryId AS SpecialEntryId, o.SpecialOffType AS SpecialType, o.EmployeeId, e.EmployeeCode, e.EmployeeName, e.CompanyId, e.DepartmentId, o.FromDate, o.ToDate, " &
                    "o.Duration, o.BeginTime, o.EndTime, o.BeginTime2, o.EndTime2, o.IsApproved, o.Remarks, o.ApprovedBy, o.CreatedDate FROM SpecialOffEntries o JOIN Employees e ON e.EmployeeId=o.EmployeeId",
                    FilterExpression, "FromDate DESC, SpecialEntryId DESC")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetLeaveTypes(ByRef objDataView As DataView, ByRef objError As ErrorObj)
            LeaveTypeManagement.GetLeaveTypeDetails(objDataView, objError)
        End Sub

        ''' <summary>The employee's leave allowed in the year, by type (LeaveTypeId, AllowedLeaves), narrowed by a filter in the pages' dialect ("" for all).</summary>
        Public Shared Sub GetEmployeeLeaveSummary(EmployeeId As Integer, LeaveYear As String, ByRef objDataView As DataView, ByRef objError As ErrorObj, FilterExpression As String)
            Try
                objDataView = Query("SELECT LeaveTypeId, AllowedLeaves FROM EmployeeLeaveSummary WHERE EmployeeId=@Id AND LeaveYear=@Year", FilterExpression, "LeaveTypeId",
                    "@Id", EmployeeId, "@Year", LeaveYear).Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The employee's leave entries beginning in the year: LeaveTypeId, LeaveStatus, FromDate, ToDate.</summary>
        Public Shared Sub GetLeaveSummary(EmployeeId As Integer, LeaveYear As String, ByRef objDataView As DataView, ByRef objError As ErrorObj)
            Try
                objDataView = Query("SELECT LeaveTypeId, LeaveStatus, FromDate, ToDate FROM LeaveEntries WHERE EmployeeId=@Id AND YEAR(FromDate)=@Year", "", "FromDate",
                    "@Id", EmployeeId, "@Year", CInt(Val(LeaveYear))).Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The employees of the company that match the filter, with their company, department and category names.</summary>
        Public Shared Sub GetEmployeeDetailsWithFilterExperession(ByRef objDataView As DataView, CompanyId As String, FilterExpression As String, ByRef objError As ErrorObj)
            Try
                objDataView = EmployeeManagement.EmployeeRows("*", CompanyId, True, FilterExpression, " ORDER BY EmployeeCode").DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The heads (Id = EmployeeId, Name = EmployeeName) of the departments that match a filter over CompanyId and DepartmentId.</summary>
        Public Shared Sub GetDepartmentHeadListByDepartmentId(ByRef HeadList As ArrayList, FilterExpression As String, ByRef objError As ErrorObj)
            NameLists.Fill(HeadList, objError, "SELECT DISTINCT EmployeeId, EmployeeName FROM (SELECT h.CompanyId, h.DepartmentId, e.EmployeeId, e.EmployeeName FROM DepartmentHeads h " &
                "JOIN Employees e ON e.EmployeeId=h.EmployeeId) v WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeName")
        End Sub

        ''' <summary>Adds the leave; the employees whose allowance it would exceed are put in FailedEmployees instead.</summary>
        Public Shared Sub AddLeaveEntry(objLeaveEntry As LeaveEntry, ByRef FailedEmployees As ArrayList, ByRef objError As ErrorObj)
            LeaveEntryManagement.AddLeaveEntry(objLeaveEntry, FailedEmployees, objError, True)
        End Sub

        Public Shared Sub UpdateLeaveEntryById(objLeaveEntry As LeaveEntry, ByRef objError As ErrorObj)
            LeaveEntryManagement.UpdateLeaveEntryById(objLeaveEntry, objError)
        End Sub

        Private Shared Sub DeleteByIds(table As String, key As String, Ids As ArrayList, ByRef objError As ErrorObj)
            Try
                For Each id As Object In Ids
                    DatabaseConnection.Execute("DELETE FROM " & table & " WHERE " & key & "=@Id", "@Id", CInt(id))
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub DeleteLeaveEntryById(LeaveEntryIds As ArrayList, ByRef objError As ErrorObj)
            DeleteByIds("LeaveEntries", "LeaveEntryId", LeaveEntryIds, objError)
        End Sub

        Public Shared Sub DeleteODEntryById(ODEntryIds As ArrayList, ByRef objError As ErrorObj)
            DeleteByIds("SpecialOffEntries", "SpecialOffEntryId", ODEntryIds, objError)
        End Sub

        ''' <summary>Adds the outdoor duty for EmployeeId; SpecialEntryId becomes its id.</summary>
        Public Shared Sub AddODEntry(objSpecialEntry As SpecialEntry, ByRef objError As ErrorObj)
            Try
                objSpecialEntry.SpecialEntryId = CInt(DatabaseConnection.GetTable("INSERT INTO SpecialOffEntries (EmployeeId, SpecialOffType, FromDate, ToDate, BeginTime, EndTime, Duration, IsApproved, Remarks, ApprovedBy, LastModifiedBy, CreatedDate) " &
                    "VALUES (@Employee, @Type, @From, @To, @Begin, @End, @Duration, @Approved, @Remarks, @ApprovedBy, @ModifiedBy, @Now); SELECT LAST_INSERT_ID()", ODParameters(objSpecialEntry)).Rows(0)(0))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub UpdateODEntryById(objSpecialEntry As SpecialEntry, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("UPDATE SpecialOffEntries SET EmployeeId=@Employee, SpecialOffType=@Type, FromDate=@From, ToDate=@To, BeginTime=@Begin, EndTime=@End, Duration=@Duration, " &
                    "IsApproved=@Approved, Remarks=@Remarks, ApprovedBy=@ApprovedBy, LastModifiedBy=@ModifiedBy WHERE SpecialOffEntryId=@Id", ODParameters(objSpecialEntry))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Private Shared Function ODParameters(objSpecialEntry As SpecialEntry) As Object()
            With objSpecialEntry
                Return {"@Employee", .EmployeeId, "@Type", If(.SpecialType, "OD"), "@From", .FromDate.Date, "@To", .ToDate.Date, "@Begin", If(.BeginTime, ""), "@End", If(.EndTime, ""),
                    "@Duration", If(.Duration, ""), "@Approved", CInt(Val(.IsApproved)), "@Remarks", If(.Remarks, ""), "@ApprovedBy", If(.ApprovedBy, ""),
                    "@ModifiedBy", If(.LastModifiedBy, ""), "@Now", Now, "@Id", .SpecialEntryId}
            End With
        End Function
    End Class
End Namespace
