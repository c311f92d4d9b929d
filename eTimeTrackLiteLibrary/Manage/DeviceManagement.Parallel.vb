Imports System.Data.Common
Imports MySqlConnector
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The parallel database that punches are copied to.</summary>
    Partial Public Class DeviceManagement
        ''' <summary>
        ''' Passes objDetails to DatabaseConnection.ReadSettingsRow under the settings name
        ''' "ParallelDatabaseDetails". Failures never reach the caller as exceptions; they only show
        ''' up in objError.Message, so callers must check that field.
        ''' </summary>
        Public Shared Sub GetParallelDatabaseDetails(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.ReadSettingsRow("ParallelDatabaseDetails", objDetails)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Gives the same result as GetParallelDatabaseDetails. It forwards both ByRef arguments,
        ''' so the caller's objects are filled in the same way.
        ''' </summary>
        Public Shared Sub GetParallelDatabaseDetailsForWeb(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            GetParallelDatabaseDetails(objDetails, objError)
        End Sub

        ''' <summary>
        ''' Runs the insert unless the check query finds the row already there. The connection
        ''' string names an OLE DB provider; MariaDB stands in for SQL Server here, so its
        ''' Server/database/uid/password are used to reach MariaDB.
        ''' </summary>
        Public Shared Sub AddDeviceLogsToParallelDatabase(InsertQuery As String, CheckQuery As String, ConnectionString As String, ByRef objError As ErrorObj)
            AddDeviceLogsToParallelMySqlDatabase(InsertQuery, CheckQuery, ConnectionString, objError)
        End Sub

        Public Shared Sub AddDeviceLogsToParallelMySqlDatabase(InsertQuery As String, CheckQuery As String, ConnectionString As String, ByRef objError As ErrorObj)
            Try
                ' DbConnectionStringBuilder accepts any key=value string without checking provider
                ' keywords, so an OLE DB string can be read one key at a time. Its key lookups
                ' ignore case.
                Dim given As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
                ' Part tries each keyword in the order listed, so "Server" wins over "Data Source"
                ' when both are present. A missing keyword gives "". For Port, "" leaves the
                ' driver's default port in place.
                Using connection As MySqlConnection = OpenParallel(Part(given, "Server", "Data Source"), Part(given, "Port"), Part(given, "Database"), Part(given, "uid", "User ID"), Part(given, "password"))
                    Using check As New MySqlCommand(CheckQuery, connection)
                        ' ExecuteScalar returns Nothing only when the check yields no row. A found
                        ' row returns a value, even one holding DBNull, and the Return inside the
                        ' Using blocks still disposes the command and the connection.
                        If check.ExecuteScalar() IsNot Nothing Then Return
                    End Using
                    Using insert As New MySqlCommand(InsertQuery, connection)
                        insert.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Builds a new connection string, so only these five values and a 5-second connect timeout
        ''' reach the driver. The caller owns the opened connection and disposes it with Using.
        ''' </summary>
        Private Shared Function OpenParallel(Server As String, Port As String, Database As String, User As String, Password As String) As MySqlConnection
            Dim target As New MySqlConnectionStringBuilder() With {.Server = Server, .Database = Database, .UserID = User, .Password = Password, .ConnectionTimeout = 5}
            ' Sets Port only when it is non-empty. A non-numeric Port makes CUInt throw, and the
            ' caller's Try catches it. For example, "3307" sets port 3307.
            If Port <> "" Then target.Port = CUInt(Port)
            Dim connection As New MySqlConnection(target.ConnectionString)
            connection.Open()
            Return connection
        End Function

        ''' <summary>
        ''' Copies a punch just stored to the parallel database when the export is on, as Global's
        ''' UploadLogsToParallelDatabase does: each mapped column gets its value (the punch time in
        ''' the column's format, the direction as InValue/OutValue, the device's serial number,
        ''' short name and id, the reserved fields' values as written), unless a row of that
        ''' employee at that time is there already. A failure is kept as the device's error message;
        ''' the punch stays imported.
        ''' </summary>
        Friend Shared Sub ExportToParallelDatabase(objDetails As ParallelDatabaseDetails, objLog As DeviceLogs)
            ' Returns before any lookup or connection when there are no settings or the export
            ' flag is 0.
            If objDetails Is Nothing OrElse objDetails.IsParallelDatabaseDowload = 0 Then Return
            ' objDevice carries only the id until GetDeviceDetailsById fills in SerialNumber and
            ' DeviceSName. Lookup failures go into the local objError and do not stop the export.
            Dim objDevice As New Device With {.DeviceId = objLog.DeviceId}
            Dim objError As New ErrorObj
            Try
                GetDeviceDetailsById(objDevice, objError)
                ' When several employees share the device code, the first returned row wins. That
                ' code is used only when the punch arrived without an EmployeeCode.
                Dim codes As DataTable = DatabaseConnection.GetTable("SELECT EmployeeCode FROM Employees WHERE EmployeeCodeInDevice=@Code", "@Code", objLog.DeviceEmpCode)
                If objLog.EmployeeCode = "" AndAlso codes.Rows.Count > 0 Then objLog.EmployeeCode = CStr(codes.Rows(0)(0))
                Dim punch As Date = CDate(objLog.LogDateInString), d As ParallelDatabaseDetails = objDetails
                Dim columns As New List(Of String), values As New List(Of String), keys As New List(Of String), parameters As New List(Of Object)
                ' Map appends a column and binds it as @vN, where N is the column's 1-based
                ' position. The name and value are pushed into parameters as a flat pair: even
                ' index for the name, odd index for the value. Blank column names are skipped, so
                ' the numbering stays dense. For example, if the first mapped column is "EmpCode",
                ' the result is columns ["EmpCode"], values ["@v1"], parameters ["@v1", code] and
                ' keys ["EmpCode=@v1"].
                Dim Map = Sub(column As String, value As Object, isKey As Boolean)
                              If column.Trim() = "" Then Return
                              columns.Add(column) : values.Add("@v" & columns.Count) : parameters.AddRange({"@v" & columns.Count, value})
                              If isKey Then keys.Add(column & "=@v" & columns.Count)
                          End Sub
                Map(d.EmployeeCode, objLog.EmployeeCode, True)
                ' The device code becomes a match key only when no employee-code column is mapped.
                ' This means a row is always matched by some employee identity.
                Map(d.EmployeeCodeInDevice, objLog.DeviceEmpCode, d.EmployeeCode.Trim() = "")
                For Each column As String() In {({d.LogDateTime, d.LogDateTimeFormat}), ({d.LogDate, d.LogDateFormat}), ({d.LogTime, d.LogTimeFormat}),
                        ({d.LogDateTime2, d.LogDateTime2Format}), ({d.LogDate2, d.LogDate2Format}), ({d.LogTime2, d.LogTime2Format})}
                    ' Each date column gets the punch in its own .NET format, and every one of
                    ' them is a key. For example, a punch at 09:05:00 with format "HH:mm" is
                    ' written and matched as "09:05".
                    Map(column(0), punch.ToString(column(1)), True)
                Next
                ' The download time is not a key, so a later re-download of the same punch is
                ' still found by the check.
                Map(d.DownloadDate, CDate(objLog.DownloadDate).ToString(d.DownloadDateFormat), False)
                ' Only the exact lower-case "in" yields InValue. Any other direction, including
                ' "", yields OutValue.
                Map(d.Direction, If(objLog.DeviceDirection = "in", d.InValue, d.OutValue), False)
                Map(d.WorkCode, objLog.WorkCode, False)
                Map(d.SerialNumb, objDevice.SerialNumber, False)
                Map(d.DeviceShortName, objDevice.DeviceSName, False)
                Map(d.DeviceId, objDevice.DeviceId, False)
                Map(d.VerifyMode, objLog.VerifyModeName, False)
                For Each reserved As String() In {({CStr(d.IsReservedField1), d.ReservedField1, d.ReservedField1Value}), ({CStr(d.IsReservedField2), d.ReservedField2, d.ReservedField2Value})}
                    ' The enable flag is compared as text against "0". The stored value is a SQL
                    ' literal, and LiteralValue strips its quotes, so 'ADMS' is bound as ADMS.
                    If reserved(0) <> "0" Then Map(reserved(1), LiteralValue(reserved(2)), False)
                Next
                ' The configured port is passed only when DatabaseType is "My Sql"; otherwise ""
                ' leaves the driver's default. With no key columns, the check has no WHERE clause,
                ' so the insert runs only while the table is empty.
                Using connection As MySqlConnection = OpenParallel(d.ServerName, If(d.DatabaseType = "My Sql", d.Port, ""), d.DatabaseName, d.DatabaseUserName, Encryption64.Decrypt(d.DatabasePassword, "YOUR_ENCRYPTION_KEY")),
                      check As New MySqlCommand("SELECT 1 FROM " & d.TableName & If(keys.Count = 0, "", " WHERE " & String.Join(" AND ", keys)), connection),
                      insert As New MySqlCommand("INSERT INTO " & d.TableName & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", values) & ")", connection)
                    ' Walks the flat list two entries at a time; the bound Count - 2 keeps i + 1
                    ' in range. Both commands get every pair. The check uses the key subset of the
                    ' @vN names, and the insert uses all of them.
                    For i As Integer = 0 To parameters.Count - 2 Step 2
                        check.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
                        insert.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
                    Next
                    If check.ExecuteScalar() Is Nothing Then insert.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' Any failure (lookup, date parse, connection or SQL) is stored as a device error
                ' whose data is the device code and the punch time. The exception is not rethrown,
                ' so the punch already stored stays imported.
                AddDeviceErrorMessage(objDevice.SerialNumber, "Parallel Database export Error:- " & ex.Message, objLog.DeviceEmpCode & " " & objLog.LogDateInString, Now.ToString("yyyy-MM-dd HH:mm"), objError)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the trimmed value of the first keyword present, or "" when none is. For example,
        ''' "Server=host;Port=3307" with ("Server", "Data Source") gives "host".
        ''' </summary>
        Private Shared Function Part(given As DbConnectionStringBuilder, ParamArray names As String()) As String
            For Each name As String In names
                If given.ContainsKey(name) Then Return CStr(given(name)).Trim()
            Next
            Return ""
        End Function
    End Class
End Namespace
