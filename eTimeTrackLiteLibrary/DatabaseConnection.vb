' MariaDB stands in for Microsoft SQL Server: the "MS SQL Server" database type
' (DBTypeCode "789") connects to MariaDB through MySqlConnector, with the saved server,
' database, user and password. "Oracle" goes through System.Data.OracleClient; "MS Access"
' needs an OleDb provider, which Mono lacks.
Imports System.IO
Imports MySqlConnector

''' <summary>
''' The database settings, kept as Key=Value lines in Settings.txt in the program's base
''' directory, and the connection that the rest of the library opens with them.
''' </summary>
Public Class DatabaseConnection
    Public Shared CurrentURL As String = ""
    Public Shared objOLEConnection As System.Data.Common.DbConnection
    Public Shared objOLEConnectionTrans As System.Data.Common.DbTransaction
    Public Shared objOleDBCommand As System.Data.Common.DbCommand

    ''' <summary>
    ''' Holds the settings read from Settings.txt. Nothing means they are not loaded yet;
    ''' WriteSettings and UnloadDB set it back to Nothing so the next lookup reads the file again.
    ''' </summary>
    Private Shared _settings As Dictionary(Of String, String)

    Public Shared ReadOnly Property SettingsFile As String
        Get
            ' The path follows the application's base directory, not the current working
            ' directory.
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.txt")
        End Get
    End Property

    ''' <summary>
    ''' Loads lazily on the first call, then answers from the cache. A missing file gives an empty
    ''' dictionary, so every Setting returns "".
    ''' </summary>
    Private Shared Function Settings() As Dictionary(Of String, String)
        If _settings Is Nothing Then
            Dim values As New Dictionary(Of String, String)
            If File.Exists(SettingsFile) Then
                For Each line As String In File.ReadAllLines(SettingsFile)
                    ' Splits at the first "=" only, so "Password=a=b" stores Password as "a=b". A
                    ' line with no "=", or one that starts with "=", is skipped. A repeated key
                    ' keeps its last value, and keys are compared case-sensitively.
                    Dim separator As Integer = line.IndexOf("="c)
                    If separator > 0 Then values(line.Substring(0, separator)) = line.Substring(separator + 1)
                Next
            End If
            _settings = values
        End If
        Return _settings
    End Function

    ''' <summary>
    ''' A key that is not present reads as "", never Nothing.
    ''' </summary>
    Private Shared Function Setting(name As String) As String
        Dim value As String = Nothing
        Return If(Settings().TryGetValue(name, value), value, "")
    End Function

    ''' <summary>"789" when the stored database type is MS SQL Server.</summary>
    Public Shared ReadOnly Property DBTypeCode As String
        Get
            ' The comparison is exact and case-sensitive. Any other text, including "", gives "".
            Return If(Setting("Provider") = "MS SQL Server", "789", "")
        End Get
    End Property

    Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String)
        Provider = Setting("Provider")
        Server = Setting("Server")
        DataSource = Setting("DataSource")
        Authentication = Setting("Authentication")
        ' Only the exact text "True" counts as true, which is what Boolean.ToString writes in
        ' WriteSettings.
        IsPasswordProtected = Setting("IsPasswordProtected") = "True"
        User = Setting("User")
        password = Setting("Password")
        Port = Setting("Port")
        Service = Setting("Service")
    End Sub

    ''' <summary>
    ''' Rewrites the whole file with all nine keys in a fixed order, so a key not written here is
    ''' lost. Clearing the cache afterwards makes the next Setting call see the new values.
    ''' </summary>
    Private Shared Sub WriteSettings(Provider As String, Server As String, DataSource As String, Authentication As String, IsPasswordProtected As Boolean, User As String, password As String, Port As String, Service As String)
        File.WriteAllLines(SettingsFile, {"Provider=" & Provider, "Server=" & Server, "DataSource=" & DataSource,
            "Authentication=" & Authentication, "IsPasswordProtected=" & IsPasswordProtected.ToString(),
            "User=" & User, "Password=" & password, "Port=" & Port, "Service=" & Service})
        _settings = Nothing
    End Sub

    Public Shared Sub SaveDBSettings(Provider As String, DataSource As String, IsPasswordProtected As Boolean, password As String)
        ' For a file database, only Provider, DataSource, the password flag and Password are kept;
        ' the other keys are blanked.
        WriteSettings(Provider, "", DataSource, "", IsPasswordProtected, "", password, "", "")
    End Sub

    Public Shared Sub SaveSqlDBSettings(Provider As String, Server As String, Database As String, Authentication As String, User As String, password As String)
        ' The database name is stored under the DataSource key, which GetConnection reads back as
        ' the MariaDB database.
        WriteSettings(Provider, Server, Database, Authentication, False, User, password, "", "")
    End Sub

    Public Shared Sub SaveOracleDBSettings(Provider As String, Server As String, UserName As String, Password As String, Port As String, Service As String)
        ' Oracle keeps its host under Server, with Port and Service, and leaves DataSource empty.
        WriteSettings(Provider, Server, "", "", False, UserName, Password, Port, Service)
    End Sub

    ''' <summary>Forgets the loaded settings; with reload, reads Settings.txt again at once.</summary>
    Public Shared Sub UnloadDB(reload As Boolean)
        _settings = Nothing
        ' Clearing the MySqlConnector pools drops idle connections opened with the old settings,
        ' so new ones use the reloaded values.
        MySqlConnection.ClearAllPools()
        If reload Then Settings()
    End Sub

    Private Shared Function SqlConnectionString(Server As String, Database As String, User As String, password As String) As String
        ' ConnectionTimeout is in seconds. AllowUserVariables lets statements use @variables that
        ' are not passed as parameters. ConvertZeroDateTime turns a zero date into
        ' DateTime.MinValue instead of throwing when it is read.
        Return New MySqlConnectionStringBuilder() With {.Server = Server, .Database = Database, .UserID = User,
            .Password = password, .ConnectionTimeout = 5, .AllowUserVariables = True, .ConvertZeroDateTime = True}.ConnectionString
    End Function

    ''' <summary>An open connection to the stored database.</summary>
    Public Shared Function GetConnection() As MySqlConnection
        ' Opens straight away and throws if it cannot connect. The caller owns the open connection
        ' and must dispose it.
        Dim connection As New MySqlConnection(SqlConnectionString(Setting("Server"), Setting("DataSource"), Setting("User"), Setting("Password")))
        connection.Open()
        Return connection
    End Function

    Private Shared Function CreateCommand(connection As MySqlConnection, sql As String, parameters As Object()) As MySqlCommand
        Dim command As New MySqlCommand(sql, connection)
        ' Reads the flat array as name, value pairs. For example, ("@Code", "E1", "@Date", d)
        ' becomes two parameters. A trailing name with no value is ignored, an empty array adds
        ' none, and a Nothing value is sent as DBNull.
        For i As Integer = 0 To parameters.Length - 2 Step 2
            command.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
        Next
        Return command
    End Function

    ''' <summary>Runs a statement whose parameters come as name, value pairs; answers the rows it changed.</summary>
    Friend Shared Function Execute(sql As String, ParamArray parameters As Object()) As Integer
        ' Both resources are disposed in reverse order when the Using ends, even if the statement
        ' throws.
        Using connection As MySqlConnection = GetConnection(), command As MySqlCommand = CreateCommand(connection, sql, parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The rows of a query whose parameters come as name, value pairs.</summary>
    Friend Shared Function GetTable(sql As String, ParamArray parameters As Object()) As System.Data.DataTable
        ' The returned DataTable is disconnected, so it stays usable after the connection closes.
        Using connection As MySqlConnection = GetConnection(), adapter As New MySqlDataAdapter(CreateCommand(connection, sql, parameters))
            Dim table As New System.Data.DataTable()
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ''' <summary>Fills the properties of obj from the columns of the same names in the first row of the table.</summary>
    Friend Shared Sub ReadSettingsRow(table As String, obj As Object)
        ' Only the first row is used; with no rows, obj is left unchanged. A column with no
        ' property of exactly the same name, or a NULL value, leaves that property at its current
        ' value.
        Dim rows As DataTable = DatabaseConnection.GetTable("SELECT * FROM " & table)
        If rows.Rows.Count = 0 Then Return
        For Each column As DataColumn In rows.Columns
            Dim field As System.Reflection.PropertyInfo = obj.GetType().GetProperty(column.ColumnName)
            ' Convert.ChangeType turns the column value into the property's type and throws if it
            ' cannot.
            If field IsNot Nothing AndAlso Not IsDBNull(rows.Rows(0)(column)) Then field.SetValue(obj, Convert.ChangeType(rows.Rows(0)(column), field.PropertyType))
        Next
    End Sub

    ''' <summary>"" when the connection opens, else the error's text.</summary>
    Private Shared Function TryOpen(connection As System.Data.Common.DbConnection) As String
        Try
            ' The Using closes the connection right after it opens, so this only tests it. Any
            ' exception's message becomes the result.
            Using connection
                connection.Open()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Shared Function TestDB(Provider As String, DataSource As String, IsPasswordProtected As Boolean, password As String) As String
        ' Always answers with this message, whatever arguments are passed.
        Return "No OleDb provider for MS Access databases is installed."
    End Function

    Public Shared Function TestSqlDB(Provider As String, Server As String, Database As String, Authentication As String, User As String, password As String) As String
        ' Builds the string the same way GetConnection does, so passing this test with the values
        ' to be saved means the same values will connect once saved.
        Return TryOpen(New MySqlConnection(SqlConnectionString(Server, Database, User, password)))
    End Function

    Public Shared Function TestOracleDB(Host As String, UserName As String, Password As String, Port As String, Service As String) As String
        ' This outer Try also catches errors from building the OracleConnection, which happens
        ' before TryOpen's own Try is entered. Pooling=false keeps the test connection out of any
        ' pool.
        Try
            Return TryOpen(New System.Data.OracleClient.OracleConnection("Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & Host & ")(PORT=" & Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & Service & ")));User Id=" & UserName & ";Password=" & Password & ";Pooling=false"))
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
