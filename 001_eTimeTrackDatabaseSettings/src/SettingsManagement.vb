''' <summary>
''' Exposes shared wrappers around DatabaseConnection for reading and saving database connection
''' settings, plus two small text files in the application base directory. The database methods do
''' not throw: they put any exception text or validation message into objError.Message. Callers
''' check that field afterwards. Each save runs only while that message is empty and calls
''' UnloadDB(True) once the save returns. The scheduler login pair writes and reads a four-line file
''' in the same fixed order.
''' </summary>
Public Class SettingsManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' Errors from the underlying call are not rethrown; the caller learns of a failure only by
    ''' checking objError.Message.
    ''' </summary>
    Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String, ByRef objError As ErrorObj)
        Try

            eTimeTrackDatabaseSettings.DatabaseConnection.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, password, Port, Service)

        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the SQL and Oracle saves, no fields are checked here, but a message already set by
    ''' the caller still blocks the save. CBool turns the text flag into a Boolean; text it cannot
    ''' convert throws, and that message lands in objError.
    ''' </summary>
    Public Shared Sub SaveDBSettings(Provider As String, DataSource As String, IsPasswordProtected As String, password As String, ByRef objError As ErrorObj)
        Try
            If objError.Message = "" Then
                eTimeTrackDatabaseSettings.DatabaseConnection.SaveDBSettings(Provider, DataSource, CBool(IsPasswordProtected), password)
                eTimeTrackDatabaseSettings.DatabaseConnection.UnloadDB(True)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub SaveSqlDBSettings(Provider As String, Server As String, Database As String, Authentication As String, User As String, password As String, ByRef objError As ErrorObj)
        Try
            ' Only the first empty field is reported: with both Server and Database empty the
            ' message is "Please enter server name". User and password are not checked.
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf Database = "" Then
                objError.Message = "Please enter database name"
            ElseIf Authentication = "" Then
                objError.Message = "Please enter Authentication type"
            End If
            ' Also skips the save when the caller passed in an objError that already holds a
            ' message.
            If objError.Message = "" Then
                eTimeTrackDatabaseSettings.DatabaseConnection.SaveSqlDBSettings(Provider, Server, Database, Authentication, User, password)
                eTimeTrackDatabaseSettings.DatabaseConnection.UnloadDB(True)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Checks the five fields in order and reports only the first empty one; Provider is not
    ''' checked.
    ''' </summary>
    Public Shared Sub SaveOracleDBSettings(Provider As String, Server As String, UserName As String, Password As String, Port As String, Service As String, ByRef objError As ErrorObj)
        Try
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf UserName = "" Then
                objError.Message = "Please enter Database UserName"
            ElseIf Password = "" Then
                objError.Message = "Please enter " & " Database Password"
            ElseIf Port = "" Then
                objError.Message = "Please enter " & " Port Number"
            ElseIf Service = "" Then
                objError.Message = "Please enter Database Service"

            End If
            If objError.Message = "" Then
                eTimeTrackDatabaseSettings.DatabaseConnection.SaveOracleDBSettings(Provider, Server, UserName, Password, Port, Service)
                eTimeTrackDatabaseSettings.DatabaseConnection.UnloadDB(True)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Exceptions here are not caught and reach the caller.
    ''' </summary>
    Public Shared Sub SaveSchedularLoginSettings(ByVal IsAutoLogin As String, ByVal IsRememberPassword As String, ByVal UserName As String, ByVal Password As String)
        Dim UserFile As String = AppDomain.CurrentDomain.BaseDirectory & "\SchedularLoginSettings.txt"
        ' Truncate empties the existing file, so the seek to the end lands at position 0 and the
        ' file ends up holding only the four new lines.
        Dim fs As IO.FileStream = New IO.FileStream(UserFile, IO.FileMode.Truncate, IO.FileAccess.Write)
        Dim sr As IO.StreamWriter
        sr = New IO.StreamWriter(fs)
        sr.BaseStream.Seek(0, IO.SeekOrigin.End)

        sr.WriteLine(IsAutoLogin)
        sr.WriteLine(IsRememberPassword)
        sr.WriteLine(UserName)
        Dim Encrytp As New Encryption64
        ' getSchedularLoginSettings decrypts with the same key string, so the two must stay
        ' identical.
        Password = Encryption64.Encrypt(Password, "ENCRYPTION_KEY_PLACEHOLDER")
        Encrytp = Nothing
        sr.WriteLine(Password)
        sr.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Reads the lines in the order SaveSchedularLoginSettings writes them. If both flags are
    ''' False, the stored name and password lines are not read and both outputs become empty
    ''' strings.
    ''' </summary>
    Public Shared Sub getSchedularLoginSettings(ByRef IsAutoLogin As Boolean, ByRef IsRememberPassword As Boolean, ByRef UserName As String, ByRef Password As String)
        Dim UserFile As String = AppDomain.CurrentDomain.BaseDirectory & "\SchedularLoginSettings.txt"
        Using sr As IO.StreamReader = IO.File.OpenText(UserFile)
            sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            IsAutoLogin = CBool(sr.ReadLine)
            IsRememberPassword = CBool(sr.ReadLine)
            If IsAutoLogin = True Or IsRememberPassword = True Then
                UserName = sr.ReadLine
                Dim Encrytp As New Encryption64
                Password = Encryption64.Decrypt(sr.ReadLine, "ENCRYPTION_KEY_PLACEHOLDER")
                Encrytp = Nothing
            Else
                UserName = ""
                Password = ""
            End If
            sr.Close()
        End Using
    End Sub
    Public Shared Sub GetSQLProviderType(ByRef SQLType As String)
        Try
            ' This default stays if the file is missing or unreadable, because the exception is
            ' swallowed. An empty file makes ReadLine return Nothing, which replaces the default.
            SQLType = "sqloledb"
            Dim FileName As String = AppDomain.CurrentDomain.BaseDirectory & "\SQLType.txt"
            Using sr As IO.StreamReader = IO.File.OpenText(FileName)
                sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                SQLType = sr.ReadLine
                sr.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub
End Class
