Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>
    ''' 006's sync of the monthly punch tables to the parallel database. Both databases are on the
    ''' same server (MariaDB standing in for SQL Server), so a stored procedure in the main database
    ''' copies a month's rows across in one INSERT ... SELECT, leaving out the rows already there.
    ''' </summary>
    Partial Public Class DeviceManagement
        Private Const SyncProcedure As String = "SyncParallelDeviceLogs"

        ''' <summary>
        ''' On an MS SQL Server database (DBTypeCode "789"), creates the procedure when it is missing,
        ''' or drops and recreates it when asked; Created tells whether it was made now.
        ''' </summary>
        Public Shared Sub CreateStoredProcedureForSQLToSyncParallelLogs(DropStoredProcedure As Boolean, ByRef Created As Boolean)
            If DatabaseConnection.DBTypeCode <> "789" Then Return
            Dim exists As Boolean = DatabaseConnection.GetTable("SELECT 1 FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @Name",
                "@Name", SyncProcedure).Rows.Count > 0
            If exists AndAlso Not DropStoredProcedure Then Return
            If exists Then DatabaseConnection.Execute("DROP PROCEDURE " & SyncProcedure)
            DatabaseConnection.Execute("CREATE PROCEDURE " & SyncProcedure & "(IN SourceTable VARCHAR(64), IN TargetTable VARCHAR(401), " &
                "IN TargetColumns TEXT, IN SourceValues TEXT, IN MatchCondition TEXT) BEGIN " &
                "IF EXISTS (SELECT 1 FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = SourceTable) THEN " &
                "EXECUTE IMMEDIATE CONCAT('INSERT INTO ', TargetTable, ' (', TargetColumns, ') SELECT ', SourceValues, ' FROM ', SourceTable, " &
                "' l WHERE NOT EXISTS (SELECT 1 FROM ', TargetTable, ' t WHERE ', MatchCondition, ')'); END IF; END")
            Created = True
        End Sub

        ''' <summary>
        ''' Copies the rows of a monthly table DeviceLogs_M_YYYY (none when it doesn't exist) to the
        ''' parallel table: each mapped column takes its value in its format, as the live export
        ''' writes them; a row counts as there when the employee and the log time columns match.
        ''' </summary>
        Public Shared Sub SyncParallelDBData(TableName As String, objDetails As ParallelDatabaseDetails)
            Dim columns As New List(Of String), values As New List(Of String), match As New List(Of String)
            Dim add = Sub(column As String, value As String, isKey As Boolean)
                          If column Is Nothing OrElse column.Trim() = "" Then Return
                          columns.Add(column.Trim()) : values.Add(value)
                          If isKey Then match.Add("t." & column.Trim() & " <=> " & value)
                      End Sub
            With objDetails
                add(.EmployeeCode, "(SELECT EmployeeCode FROM Employees WHERE EmployeeCodeInDevice = l.UserId LIMIT 1)", True)
                add(.EmployeeCodeInDevice, "l.UserId", .EmployeeCode.Trim() = "")
                add(.LogDateTime, DateAs("l.LogDate", .LogDateTimeFormat), True)
                add(.LogDate, DateAs("l.LogDate", .LogDateFormat), True)
                add(.LogTime, DateAs("l.LogDate", .LogTimeFormat), True)
                add(.DownloadDate, DateAs("l.DownloadDate", .DownloadDateFormat), False)
                add(.LogDateTime2, DateAs("l.LogDate", .LogDateTime2Format), True)
                add(.LogDate2, DateAs("l.LogDate", .LogDate2Format), True)
                add(.LogTime2, DateAs("l.LogDate", .LogTime2Format), True)
                add(.Direction, "IF(l.Direction = 'in', " & Literal(.InValue) & ", " & Literal(.OutValue) & ")", False)
                add(.WorkCode, "l.WorkCode", False)
                add(.SerialNumb, "(SELECT SerialNumber FROM Devices WHERE DeviceId = l.DeviceId)", False)
                add(.DeviceShortName, "(SELECT DeviceSName FROM Devices WHERE DeviceId = l.DeviceId)", False)
                add(.DeviceId, "l.DeviceId", False)
                add(.VerifyMode, "l.VerificationMode", False)
                If .IsReservedField1 <> 0 Then add(.ReservedField1, .ReservedField1Value, False)
                If .IsReservedField2 <> 0 Then add(.ReservedField2, .ReservedField2Value, False)
                If match.Count = 0 Then match = columns.Select(Function(c, i) "t." & c & " <=> " & values(i)).ToList()
                DatabaseConnection.Execute("CALL " & SyncProcedure & "(@Source, @Target, @Columns, @Values, @Match)", "@Source", TableName,
                    "@Target", .DatabaseName & "." & .TableName, "@Columns", String.Join(", ", columns), "@Values", String.Join(", ", values),
                    "@Match", String.Join(" AND ", match))
            End With
        End Sub

        Private Shared Function Literal(text As String) As String
            Return "'" & If(text, "").Replace("\", "\\").Replace("'", "''") & "'"
        End Function

        ''' <summary>DATE_FORMAT of a date column in a .NET date format ("yyyy-MM-dd HH:mm:ss", "dd/MM/yyyy", "hh:mm tt", ...).</summary>
        Private Shared Function DateAs(column As String, format As String) As String
            Dim tokens As String() = {"yyyy", "%Y", "yy", "%y", "MMMM", "%M", "MMM", "%b", "MM", "%m", "M", "%c", "dddd", "%W", "ddd", "%a",
                "dd", "%d", "d", "%e", "HH", "%H", "H", "%k", "hh", "%h", "h", "%l", "mm", "%i", "m", "%i", "ss", "%s", "s", "%s", "tt", "%p", "%", "%%"}
            If format Is Nothing OrElse format = "" Then format = "yyyy-MM-dd HH:mm:ss"
            Dim result As New System.Text.StringBuilder(), i As Integer = 0
            While i < format.Length
                Dim k As Integer = 0
                While k < tokens.Length AndAlso (i + tokens(k).Length > format.Length OrElse format.Substring(i, tokens(k).Length) <> tokens(k))
                    k += 2
                End While
                If k < tokens.Length Then
                    result.Append(tokens(k + 1)) : i += tokens(k).Length
                Else
                    result.Append(format(i)) : i += 1
                End If
            End While
            Return "DATE_FORMAT(" & column & ", " & Literal(result.ToString()) & ")"
        End Function
    End Class
End Namespace
