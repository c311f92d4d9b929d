Imports System.Windows.Forms
Imports eTimeTrackLiteLibrary.Data.Common
Imports Xunit

' Runs against the local MariaDB that setup-db.sh prepares (DB_NAME, DB_USER, DB_PASSWORD).
Public Class DatabaseSettingsTests
    ''' <summary>
    ''' Same environment names and defaults as WebSession uses for the site's database.
    ''' </summary>
    Private Shared ReadOnly Database As String = If(Environment.GetEnvironmentVariable("DB_NAME"), "etimetracklite")
    Private Shared ReadOnly User As String = If(Environment.GetEnvironmentVariable("DB_USER"), "etimetrack")
    Private Shared ReadOnly Password As String = If(Environment.GetEnvironmentVariable("DB_PASSWORD"), "etimetrack")

    ''' <summary>
    ''' The save reports problems through the ErrorObj it fills; these tests read an empty Message
    ''' as success.
    ''' </summary>
    Private Shared Function SaveSql(server As String) As ErrorObj
        Dim err As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MS SQL Server", server, Database, "Sql Server Authentication", User, Password, err)
        Return err
    End Function

    <Fact>
    Public Sub DialogShowsTheStoredSettings()
        ' Saves first so the dialog shows known values whatever another test stored before.
        Assert.Equal("", SaveSql("127.0.0.1").Message)
        Using form As New frmDatabaseSettings()
            form.LoadDatabaseDetails()
            ' Find searches nested containers. If the name is missing, indexing the empty result
            ' throws and fails the test.
            Dim text = Function(name As String) form.Controls.Find(name, True)(0).Text
            Assert.Equal("MS SQL Server", text("drp_dataType"))
            Assert.Equal("127.0.0.1", text("txt_DatabaseServer"))
            Assert.Equal(Database, text("txt_DatabaseName"))
            Assert.Equal("Sql Server Authentication", text("drp_AuthenticationType"))
            Assert.Equal(User, text("txt_DatabaseUserName"))
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionOpensTheDatabaseOrGivesTheServersError()
        Assert.Equal("", DatabaseConnection.TestSqlDB("MS SQL Server", "127.0.0.1", Database, "Sql Server Authentication", User, Password))
        ' The refusal for a missing database is expected to name that database.
        Assert.Contains("nosuchdb", DatabaseConnection.TestSqlDB("MS SQL Server", "127.0.0.1", "nosuchdb", "Sql Server Authentication", User, Password))
    End Sub

    <Fact>
    Public Sub SaveStoresTheSqlSettingsAndTheLibraryConnectsWithThem()
        ' Saves SQL settings first, since the Oracle test overwrites the stored provider.
        Assert.Equal("", SaveSql("127.0.0.1").Message)
        Dim provider = "", server = "", dataSource = "", authentication = "", user = "", pwd = "", port = "", service = ""
        Dim isProtected As Boolean
        SettingsManagement.GetDBSettings(provider, server, dataSource, authentication, isProtected, user, pwd, port, service, New ErrorObj)
        Assert.Equal({"MS SQL Server", "127.0.0.1", Database, User}, {provider, server, dataSource, user})
        Assert.Equal("789", DatabaseConnection.DBTypeCode)
        ' GetConnection is expected to use the settings just saved, which the database name
        ' confirms.
        Using connection = eTimeTrackLiteLibrary.DatabaseConnection.GetConnection()
            Assert.Equal(Database, connection.Database)
        End Using

        ' An empty server is refused with a message and nothing is stored, so the earlier server
        ' is still read back.
        Assert.Equal("Please enter server name", SaveSql("").Message)
        SettingsManagement.GetDBSettings(provider, server, dataSource, authentication, isProtected, user, pwd, port, service, New ErrorObj)
        Assert.Equal("127.0.0.1", server)
    End Sub

    <Fact>
    Public Sub OracleSettingsNeedEveryFieldAndTestAnswersAnErrorText()
        Dim err As New ErrorObj
        SettingsManagement.SaveOracleDBSettings("Oracle", "127.0.0.1", "scott", "tiger", "", "ORCL", err)
        ' The expected text keeps the library's double space exactly as written.
        Assert.Equal("Please enter  Port Number", err.Message)

        err = New ErrorObj
        SettingsManagement.SaveOracleDBSettings("Oracle", "127.0.0.1", "scott", "tiger", "1521", "ORCL", err)
        Assert.Equal("", err.Message)
        Dim provider = "", server = "", dataSource = "", authentication = "", user = "", pwd = "", port = "", service = ""
        SettingsManagement.GetDBSettings(provider, server, dataSource, authentication, False, user, pwd, port, service, New ErrorObj)
        Assert.Equal({"Oracle", "127.0.0.1", "scott", "tiger", "1521", "ORCL"}, {provider, server, user, pwd, port, service})
        ' Test answers an error text instead of throwing; any non-empty text passes.
        Assert.NotEqual("", DatabaseConnection.TestOracleDB("127.0.0.1", "scott", "tiger", "1521", "ORCL"))
    End Sub
End Class
