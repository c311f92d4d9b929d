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
                "IN TargetColumns TEXT, IN SourceValues TEXT, IN MatchCondition TEXT, IN InValue TEXT, IN OutValue TEXT, IN LogDateTimeFormat TEXT, " &
                "IN LogDateFormat TEXT, IN LogTimeFormat TEXT, IN DownloadDateFormat TEXT, IN LogDateTime2Format TEXT, IN LogDate2Format TEXT, " &
                "IN LogTime2Format TEXT, IN Reserved1 TEXT, IN Reserved2 TEXT) BEGIN " &
                "IF EXISTS (SELECT 1 FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = SourceTable) THEN " &
                "EXECUTE IMMEDIATE CONCAT('INSERT INTO ', TargetTable, ' (', TargetColumns, ') SELECT ', SourceValues, ' FROM ', SourceTable, " &
                "' l, (SELECT ? InValue, ? OutValue, ? LogDateTimeFormat, ? LogDateFormat, ? LogTimeFormat, ? DownloadDateFormat, ? LogDateTime2Format, " &
                "? LogDate2Format, ? LogTime2Format, ? Reserved1, ? Reserved2) p WHERE NOT EXISTS (SELECT 1 FROM ', TargetTable, ' t WHERE ', MatchCondition, ')') " &
                "USING InValue, OutValue, LogDateTimeFormat, LogDateFormat, LogTimeFormat, DownloadDateFormat, LogDateTime2Format, LogDate2Format, " &
                "LogTime2Format, Reserved1, Reserved2; END IF; END")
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
                add(.LogDateTime, "DATE_FORMAT(l.LogDate, p.LogDateTimeFormat)", True)
                add(.LogDate, "DATE_FORMAT(l.LogDate, p.LogDateFormat)", True)
                add(.LogTime, "DATE_FORMAT(l.LogDate, p.LogTimeFormat)", True)
                add(.DownloadDate, "DATE_FORMAT(l.DownloadDate, p.DownloadDateFormat)", False)
                add(.LogDateTime2, "DATE_FORMAT(l.LogDate, p.LogDateTime2Format)", True)
                add(.LogDate2, "DATE_FORMAT(l.LogDate, p.LogDate2Format)", True)
                add(.LogTime2, "DATE_FORMAT(l.LogDate, p.LogTime2Format)", True)
                add(.Direction, "IF(l.Direction = 'in', p.InValue, p.OutValue)", False)
                add(.WorkCode, "l.WorkCode", False)
                add(.SerialNumb, "(SELECT SerialNumber FROM Devices WHERE DeviceId = l.DeviceId)", False)
                add(.DeviceShortName, "(SELECT DeviceSName FROM Devices WHERE DeviceId = l.DeviceId)", False)
                add(.DeviceId, "l.DeviceId", False)
                add(.VerifyMode, "l.VerificationMode", False)
                If .IsReservedField1 <> 0 Then add(.ReservedField1, "p.Reserved1", False)
                If .IsReservedField2 <> 0 Then add(.ReservedField2, "p.Reserved2", False)
                If match.Count = 0 Then match = columns.Select(Function(c, i) "t." & c & " <=> " & values(i)).ToList()
                DatabaseConnection.Execute("CALL " & SyncProcedure & "(@Source, @Target, @Columns, @Values, @Match, @In, @Out, @F1, @F2, @F3, @F4, @F5, @F6, @F7, @R1, @R2)",
                    "@Source", TableName, "@Target", .DatabaseName & "." & .TableName, "@Columns", String.Join(", ", columns), "@Values", String.Join(", ", values),
                    "@Match", String.Join(" AND ", match), "@In", .InValue, "@Out", .OutValue, "@F1", DateAs(.LogDateTimeFormat), "@F2", DateAs(.LogDateFormat),
                    "@F3", DateAs(.LogTimeFormat), "@F4", DateAs(.DownloadDateFormat), "@F5", DateAs(.LogDateTime2Format), "@F6", DateAs(.LogDate2Format),
                    "@F7", DateAs(.LogTime2Format), "@R1", LiteralValue(.ReservedField1Value), "@R2", LiteralValue(.ReservedField2Value))
            End With
        End Sub

        ''' <summary>The value of a reserved field's SQL literal, as the settings hold it: 'ADMS' is ADMS, 5 is 5.</summary>
        Private Shared Function LiteralValue(text As String) As String
            If text.Length > 1 AndAlso text.StartsWith("'") AndAlso text.EndsWith("'") Then Return text.Substring(1, text.Length - 2).Replace("''", "'")
            Return text
        End Function

        ''' <summary>The DATE_FORMAT format of a .NET date format ("yyyy-MM-dd HH:mm:ss", "dd/MM/yyyy", "hh:mm tt", ...).</summary>
        Private Shared Function DateAs(format As String) As String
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
            Return result.ToString()
        End Function
    End Class
End Namespace
