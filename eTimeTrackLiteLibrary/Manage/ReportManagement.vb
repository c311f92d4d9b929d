Namespace Manage
    ''' <summary>What the report pages load.</summary>
    Partial Public Class ReportManagement
        ''' <summary>
        ''' The calculated days with their employee's and shift's details, one row an employee a day,
        ''' as Tables(0) of the dataset: the AttendanceLogs columns and EmployeeCode, EmployeeName,
        ''' CompanyId, CompanySName, DepartmentId, DepartmentSName, CategoryId, CategorySName,
        ''' Designation, Location, EmployementType, ContactNo, Logo, ShiftSName, BeginTime, EndTime, ...
        ''' Any of them may be used in the filter.
        ''' </summary>
        Public Shared Sub LoadReportData(FilterExpression As String, ByRef objError As ErrorObj, ByRef ReportData As DataSet)
            Try
                If ReportData Is Nothing Then ReportData = New DataSet()
                ReportData.Tables.Clear()
                ReportData.Tables.Add(DatabaseConnection.GetTable("SELECT * FROM (SELECT a.AttendanceDate, a.ShiftId, a.InTime, a.InDeviceId, a.OutTime, a.OutDeviceId, a.PunchRecords, " &
                    "a.Duration, a.ShiftDuration, a.LateBy, a.EarlyBy, a.OverTime, a.MissedOutPunch, a.Present, a.Absent, a.WeeklyOff, a.Holiday, a.IsOnLeave, a.LeaveTypeId, " &
                    "a.LeaveType, a.LeaveDuration, a.IsonSpecialOff, a.SpecialOffType, a.Status, a.StatusCode, a.P1Status, a.P2Status, a.P3Status, a.Remarks, v.EmployeeId, " &
                    "v.EmployeeCode, v.EmployeeName, v.EmployeeCodeInDevice, v.CompanyId, v.CompanySName, v.DepartmentId, v.DepartmentSName, v.CategoryId, v.CategorySName, " &
                    "v.Designation, v.Location, v.Grade, v.Team, v.EmployementType, v.ContactNo, v.Logo, IFNULL(s.ShiftFName,'') ShiftFName, IFNULL(s.ShiftSName,'') ShiftSName, " &
                    "IFNULL(s.BeginTime,'00:00') BeginTime, IFNULL(s.EndTime,'00:00') EndTime, IFNULL(s.Break1BeginTime,'') Break1BeginTime, IFNULL(s.Break1EndTime,'') Break1EndTime, " &
                    "IFNULL(s.Break1Duration,0) Break1Duration, IFNULL(s.Break2Duration,0) Break2Duration, s.IsPartialDayApplicable, IFNULL(s.PartialDay,0) PartialDay, " &
                    "IFNULL(s.PartialDayBeginTime,'') PartialDayBeginTime, IFNULL(s.PartialDayEndTime,'') PartialDayEndTime " &
                    "FROM AttendanceLogs a JOIN (" & EmployeeManagement.EmployeeSelect & ") v ON v.EmployeeId=a.EmployeeId LEFT JOIN Shifts s ON s.ShiftId=a.ShiftId) r " &
                    "WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY EmployeeId, AttendanceDate"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
