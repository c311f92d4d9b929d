Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The settings and data of Global's exports: the parallel database, the daily FTP export and the absentee SMS.</summary>
    Partial Public Class ServiceManagement
        Public Shared Sub GetParallelDatabaseDetailsForWeb(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj, sSource As String, URL As String)
            DeviceManagement.GetParallelDatabaseDetails(objDetails, objError)
        End Sub

        Public Shared Sub GetFTPRecordsFormatGlobalPage(ByRef objError As ErrorObj, ByRef objSettings As FormatSettings, sSource As String, URL As String)
            Try
                DatabaseConnection.ReadSettingsRow("FormatSettings", objSettings)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub GetSMSDetails(ByRef objError As ErrorObj, ByRef objSMSDetails As SMSDetails, sSource As String, URL As String)
            Try
                DatabaseConnection.ReadSettingsRow("SMSDetails", objSMSDetails)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>Marks the daily FTP export as run now.</summary>
        Public Shared Sub UpdateFTPUploadSettings(ByRef objError As ErrorObj, sSource As String, URL As String)
            Try
                DatabaseConnection.Execute("UPDATE FormatSettings SET LastRunTime=@Now", "@Now", Now.ToString("yyyy-MM-dd HH:mm:ss"))
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' The punches from FromDate to ToDate (yyyy-MM-dd) with their device and employee:
        ''' SerialNumber, DeviceFName, DeviceSName, DeviceId, UserId (the code in the device),
        ''' EmployeeCode, LogDate, Direction; narrowed by Filter as a DataView row filter.
        ''' </summary>
        Public Shared Sub GetEmployeeLogsForCustomExport(ByRef objDataView As DataView, CompanyId As String, Filter As String, ByRef objError As ErrorObj, FromDate As String, ToDate As String, sSource As String, URL As String)
            Try
                Dim logs As New DataTable()
                For Each table As String In DeviceManagement.DeviceLogsTables(CDate(FromDate), CDate(ToDate))
                    logs.Merge(DatabaseConnection.GetTable("SELECT d.SerialNumber, d.DeviceFName, d.DeviceSName, l.DeviceId, l.UserId, IFNULL(e.EmployeeCode, '') AS EmployeeCode, l.LogDate, l.Direction " &
                        "FROM " & table & " l JOIN Devices d ON d.DeviceId=l.DeviceId LEFT JOIN Employees e ON e.EmployeeCodeInDevice=l.UserId " &
                        "WHERE l.LogDate>=@From AND l.LogDate<@To ORDER BY l.LogDate", "@From", CDate(FromDate), "@To", CDate(ToDate).AddDays(1)))
                Next
                objDataView = New DataView(logs, Filter, "LogDate", DataViewRowState.CurrentRows)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The id of the device that stands for punches from the mobile app ("0" when there is none).</summary>
        Public Shared Sub GetMobileDeviceId(ByRef DeviceId As String, sSource As String, URL As String)
            Dim objDevice As New Device, objError As New ErrorObj
            MobileServiceManagement.GetMobileDeviceId(objDevice, objError)
            If objError.Message <> "" Then Throw New Exception(objError.Message)
            DeviceId = objDevice.DeviceId.ToString()
        End Sub

        ''' <summary>
        ''' The direction of the employee's punch before this one on the same day, "out" when it
        ''' is the day's first, so that punches alternate in and out.
        ''' </summary>
        Public Shared Function GetLastDirection(PunchDateTime As Date, EmployeeCodeInDevice As String, ByRef objError As ErrorObj, sSource As String, URL As String) As String
            Try
                Dim rows As DataTable = DatabaseConnection.GetTable("SELECT LogDate FROM " & DeviceManagement.DeviceLogsTable(PunchDateTime) &
                    " WHERE UserId=@User AND LogDate>=@Day AND LogDate<@Punch ORDER BY LogDate", "@User", EmployeeCodeInDevice, "@Day", PunchDateTime.Date, "@Punch", PunchDateTime)
                Return If(rows.Rows.Count Mod 2 = 1, "in", "out")
            Catch ex As Exception
                objError.Message = ex.Message
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Sends each employee absent from FromDate to ToDate (yyyy-MM-dd) an SMS through the
        ''' gateway: an HTTP GET of SMSURL with {MobileNo} and {Message} filled in. The alert then
        ''' counts as run up to ToDate.
        ''' </summary>
        Public Shared Sub SendAbsenteeSMS(ByRef objError As ErrorObj, ByRef objSMSDetails As SMSDetails, sSource As String, URL As String, FromDate As String, ToDate As String)
            Try
                Dim absentees As DataTable = DatabaseConnection.GetTable("SELECT e.EmployeeName, e.ContactNo, a.AttendanceDate FROM AttendanceLogs a JOIN Employees e ON e.EmployeeId=a.EmployeeId " &
                    "WHERE a.Absent>0 AND a.AttendanceDate>=@From AND a.AttendanceDate<=@To AND e.ContactNo<>'' ORDER BY a.AttendanceDate", "@From", CDate(FromDate), "@To", CDate(ToDate))
                Using web As New Net.WebClient()
                    For Each row As DataRow In absentees.Rows
                        Dim message As String = objSMSDetails.AbsentMessage.Replace("{EmployeeName}", CStr(row("EmployeeName"))).Replace("{Date}", CDate(row("AttendanceDate")).ToString("yyyy-MM-dd"))
                        web.DownloadString(objSMSDetails.SMSURL.Replace("{MobileNo}", Uri.EscapeDataString(CStr(row("ContactNo")))).Replace("{Message}", Uri.EscapeDataString(message)))
                    Next
                End Using
                objSMSDetails.LastRunDate = ToDate
                DatabaseConnection.Execute("UPDATE SMSDetails SET LastRunDate=@Date", "@Date", ToDate)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The id of the named row of a list (Companies, Departments, Categories), made when new; 0 for no name.</summary>
        Private Shared Function ListId(table As String, prefix As String, name As String) As Integer
            If name = "" Then Return 0
            DatabaseConnection.Execute("INSERT INTO " & table & " (" & prefix & "FName, " & prefix & "SName) SELECT @Name, @Name FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM " & table & " WHERE " & prefix & "SName=@Name)", "@Name", name)
            Return CInt(DatabaseConnection.GetTable("SELECT " & prefix & "Id FROM " & table & " WHERE " & prefix & "SName=@Name", "@Name", name).Rows(0)(0))
        End Function

        ''' <summary>Adds the employee, or updates the one with the same employee code, with company, department and category by short name.</summary>
        Public Shared Sub ImportEmployee(ByRef objEmployee As Employee, ByRef objError As ErrorObj, sSource As String, URL As String)
            Try
                Dim day = Function(d As Date) If(d.Year > 1900, CType(d, Object), Nothing)
                Dim companyId As Integer = ListId("Companies", "Company", objEmployee.CompanySName)
                Dim values As Object() = {"@Code", objEmployee.EmployeeCode, "@Name", objEmployee.EmployeeName, "@DeviceCode", If(objEmployee.DeviceCode = "", objEmployee.EmployeeCode, objEmployee.DeviceCode),
                    "@Company", If(companyId = 0, 1, companyId), "@Department", ListId("Departments", "Department", objEmployee.DepartmentSName), "@Category", ListId("Categories", "Category", objEmployee.CategorySName),
                    "@Gender", objEmployee.Gender, "@Status", If(objEmployee.Status = "", "Working", objEmployee.Status), "@Designation", objEmployee.Designation, "@Location", objEmployee.Location,
                    "@Type", objEmployee.EmployementType, "@DOJ", day(objEmployee.DOJ), "@DOC", day(objEmployee.DOC), "@DOR", day(objEmployee.DOR)}
                If DatabaseConnection.Execute("UPDATE Employees SET EmployeeName=@Name, CompanyId=@Company, DepartmentId=@Department, CategoryId=@Category, Gender=@Gender, Status=@Status, " &
                        "Designation=@Designation, Location=@Location, EmployementType=@Type, DOJ=@DOJ, DOC=@DOC, DOR=@DOR WHERE EmployeeCode=@Code", values) = 0 Then
                    DatabaseConnection.Execute("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, CompanyId, DepartmentId, CategoryId, Gender, Status, Designation, Location, EmployementType, DOJ, DOC, DOR) " &
                        "VALUES (@Code, @Name, @DeviceCode, @Company, @Department, @Category, @Gender, @Status, @Designation, @Location, @Type, @DOJ, @DOC, @DOR)", values)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
