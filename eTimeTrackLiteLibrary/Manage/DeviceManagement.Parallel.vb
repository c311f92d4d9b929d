Imports System.Data.Common
Imports MySqlConnector
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>The parallel database that punches are copied to.</summary>
    Partial Public Class DeviceManagement
        Public Shared Sub GetParallelDatabaseDetails(ByRef objDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.ReadSettingsRow("ParallelDatabaseDetails", objDetails)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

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
                Dim given As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
                Dim target As New MySqlConnectionStringBuilder() With {.Server = Part(given, "Server", "Data Source"), .Database = Part(given, "Database"),
                    .UserID = Part(given, "uid", "User ID"), .Password = Part(given, "password"), .ConnectionTimeout = 5}
                If Part(given, "Port") <> "" Then target.Port = CUInt(Part(given, "Port"))
                Using connection As New MySqlConnection(target.ConnectionString)
                    connection.Open()
                    Using check As New MySqlCommand(CheckQuery, connection)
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

        Private Shared Function Part(given As DbConnectionStringBuilder, ParamArray names As String()) As String
            For Each name As String In names
                If given.ContainsKey(name) Then Return CStr(given(name)).Trim()
            Next
            Return ""
        End Function
    End Class
End Namespace
