Namespace Manage
    Partial Public Class ReportManagement
        ''' <summary>
        ''' The punches from FromDate to ToDate ("#yyyy-MM-dd HH:mm:ss#", # optional) of the known
        ''' employees, one row a punch from each month's DeviceLogs_M_YYYY table, with the employee's
        ''' and the device's details (EmployeeId, EmployeeCode, ..., Logo, DeviceId, DeviceSName,
        ''' DeviceFName, UserId, LogDate, Direction, WorkCode, BodyTemperature, IsMaskOn, and the
        ''' punch's photo as EmployeeImage) and the extra columns asked for, that match the filter,
        ''' by LogDate (Order " asc" or " desc").
        ''' </summary>
        Friend Shared Function DeviceLogRows(FilterExpression As String, FromDate As String, ToDate As String, Order As String, Optional extraColumns As String = "", Optional extraJoin As String = "") As DataTable
            Dim first As Date = CDate(FromDate.Trim().Trim("#"c)), last As Date = CDate(ToDate.Trim().Trim("#"c))
            Dim months = DeviceManagement.DeviceLogsTables(first, last).Select(Function(table) "SELECT DeviceId, UserId, LogDate, Direction, WorkCode, BodyTemperature, IsMaskOn, AttendancePhoto FROM " & table & " WHERE LogDate BETWEEN @From AND @To")
            Return DatabaseConnection.GetTable("SELECT * FROM (SELECT v.EmployeeId, v.EmployeeCode, v.EmployeeName, v.CompanyId, v.CompanySName, v.DepartmentId, v.DepartmentSName, " &
                "v.CategoryId, v.CategorySName, v.Designation, v.Location, v.EmployementType, v.Logo, l.DeviceId, IFNULL(d.DeviceSName,'') DeviceSName, IFNULL(d.DeviceFName,'') DeviceFName, " &
                "l.UserId, l.LogDate, l.Direction, l.WorkCode, l.BodyTemperature, l.IsMaskOn, l.AttendancePhoto EmployeeImage" & extraColumns & " FROM (" & String.Join(" UNION ALL ", months) & ") l " &
                "JOIN (" & EmployeeManagement.EmployeeSelect & ") v ON v.EmployeeCodeInDevice=l.UserId LEFT JOIN Devices d ON d.DeviceId=l.DeviceId" & extraJoin & ") r " &
                "WHERE " & DatabaseConnection.AccessFilter(FilterExpression) & " ORDER BY LogDate" & If(If(Order, "").Trim().ToLower() = "desc", " DESC", " ASC"), "@From", first, "@To", last)
        End Function

        Public Shared Sub GetEmployeeLogDetailsByDatasset(ByRef LogData As DataSet, FilterExpression As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String, Order As String)
            Try
                If LogData Is Nothing Then LogData = New DataSet()
                LogData.Tables.Clear()
                LogData.Tables.Add(DeviceLogRows(FilterExpression, FromDate, ToDate, Order))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The punches (as GetEmployeeLogDetailsByDatasset) made with a canteen's work code.</summary>
        Public Shared Sub GetEmployeeCanteenWorkCodeLogsInDatasset(ByRef LogData As DataSet, FilterExpression As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String, Order As String)
            Try
                If LogData Is Nothing Then LogData = New DataSet()
                LogData.Tables.Clear()
                LogData.Tables.Add(DeviceLogRows(FilterExpression, FromDate, ToDate, Order, "", " JOIN WorkCodes w ON w.WorkCode=l.WorkCode AND w.IsCanteen<>0"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The calculated days (as LoadReportData) that the matrices and graphs count.</summary>
        Public Shared Sub LoadReportDataForMatrix(FilterExpression As String, ByRef objError As ErrorObj, ByRef ReportData As DataSet)
            LoadReportData(FilterExpression, objError, ReportData)
        End Sub

        ''' <summary>The status code (P, A, WO, ...) calculated for the employee's day, "" when not calculated.</summary>
        Public Shared Function GetDayStatusByEmployeeIdAndAttDate(EmployeeId As Integer, AttendanceDate As Date, ByRef objError As ErrorObj) As String
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT StatusCode FROM AttendanceLogs WHERE EmployeeId=@Id AND AttendanceDate=@Date", "@Id", EmployeeId, "@Date", AttendanceDate.Date)
                Return If(rows.Rows.Count = 0, "", CStr(rows.Rows(0)(0)))
            Catch ex As Exception
                objError.Message = ex.Message
                Return ""
            End Try
        End Function

        ''' <summary>The custom OT report's settings, the one row of CustomOTSettings as Tables(0).</summary>
        Public Shared Sub GetCustomOTSettings(ByRef objError As ErrorObj, ByRef Settings As DataSet)
            If Settings Is Nothing Then Settings = New DataSet()
            Settings.Tables.Clear()
            Try
                Settings.Tables.Add(DatabaseConnection.GetTable("SELECT * FROM CustomOTSettings WHERE CustomOTSettingsId=1"))
            Catch ex As Exception
                objError.Message = ex.Message
                Settings.Tables.Add()
            End Try
        End Sub

        ''' <summary>Saves the transaction codes and the multipliers of normal, holiday and weekly-off OT.</summary>
        Public Shared Sub UpdateCustomOTSettings(WorkDurationCode As String, NormalOTCode As String, HolidayOTCode As String, WeeklyOffOTCode As String,
                                                 NormalOTMultiplyBy As String, HolidayOTMultiplyBy As String, WeekOffOTMultiplyBy As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.Execute("REPLACE INTO CustomOTSettings (CustomOTSettingsId, NormalOTMultiplyBy, HolidayOTMultiplyBy, WeekOffOTMultiplyBy, WorkDurationTransactionCode, " &
                    "NormalOTTransactionCode, HolidayOTTransactionCode, WeeklyOffOTTransactionCode) VALUES (1, @Normal, @Holiday, @WeekOff, @WorkCode, @NormalCode, @HolidayCode, @WeekOffCode)",
                    "@Normal", NormalOTMultiplyBy, "@Holiday", HolidayOTMultiplyBy, "@WeekOff", WeekOffOTMultiplyBy, "@WorkCode", WorkDurationCode,
                    "@NormalCode", NormalOTCode, "@HolidayCode", HolidayOTCode, "@WeekOffCode", WeeklyOffOTCode)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
