Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySqlConnector

''' <summary>
''' A browser's session with the running site (SITE_URL, default http://127.0.0.1:8080/): keeps
''' its cookies, sends the last page as the referrer, and posts a page's forms back with their hidden fields.
''' </summary>
Public Class WebSession
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly client As New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    Public Property Url As String

    ''' <summary>Named as a browser names itself (some controls read the User-Agent).</summary>
    Public Sub New()
        client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (WebSession)")
    End Sub
    Public Property Html As String
    ''' <summary>The last response's body as bytes (a download).</summary>
    Public Property Body As Byte()

    Public Function [Get](path As String) As String
        Return Store(client.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the current page's form with its hidden fields and the given fields.</summary>
    Public Function Post(fields As Dictionary(Of String, String)) As String
        Return Store(PostForm(fields))
    End Function

    ''' <summary>Posts the current page's form, URL-encoded; a value of several lines posts each line, as a list box's several choices.</summary>
    Private Function PostForm(fields As Dictionary(Of String, String)) As HttpResponseMessage
        ' Encoded here: FormUrlEncodedContent refuses a field as long as a big page's view state.
        Dim body As String = String.Join("&", FormOf(fields).SelectMany(Function(f) f.Value.Split(ChrW(10)).Select(Function(v) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(v))))
        Return client.PostAsync(Url, New StringContent(body, System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
    End Function

    ''' <summary>The current page's hidden fields with the given fields.</summary>
    Private Function FormOf(fields As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*type=""hidden""[^>]*name=""([^""]+)""[^>]*value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each field In fields
            form(field.Key) = field.Value
        Next
        Return form
    End Function

    ''' <summary>Posts the current page's form as multipart data with the files (field name, file name, bytes).</summary>
    Public Function PostFiles(fields As Dictionary(Of String, String), ParamArray files As Tuple(Of String, String, Byte())()) As String
        Dim content As New MultipartFormDataContent()
        For Each field In FormOf(fields)
            content.Add(New StringContent(field.Value), field.Key)
        Next
        For Each file In files
            content.Add(New ByteArrayContent(file.Item3), file.Item1, file.Item2)
        Next
        Return Store(client.PostAsync(Url, content).Result)
    End Function

    ''' <summary>Posts the current page's form and answers the response's bytes (a download); the page stays the current one.</summary>
    Public Function PostForBytes(fields As Dictionary(Of String, String)) As Byte()
        Return PostForm(fields).Content.ReadAsByteArrayAsync().Result
    End Function

    Private Function Store(response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri.ToString()
        client.DefaultRequestHeaders.Referrer = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Body = response.Content.ReadAsByteArrayAsync().Result
        Return Html
    End Function

    ''' <summary>The text of the element with this id.</summary>
    Public Function Text(id As String) As String
        Dim m As Match = Regex.Match(Html, "id=""" & id & """[^>]*>([^<]*)<")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The site's database, its login and password (DB_NAME, DB_USER, DB_PASSWORD; setup-db.sh's defaults).</summary>
    Public Shared ReadOnly Database As String = If(Environment.GetEnvironmentVariable("DB_NAME"), "etimetracklite"),
        DatabaseUser As String = If(Environment.GetEnvironmentVariable("DB_USER"), "etimetrack"),
        DatabasePassword As String = If(Environment.GetEnvironmentVariable("DB_PASSWORD"), "etimetrack")

    ''' <summary>Points the library, in this process, at the site's database, as the settings dialog saves it.</summary>
    Public Shared Sub UseSiteDatabase()
        eTimeTrackLiteLibrary.DatabaseConnection.SaveSqlDBSettings("MS SQL Server", "127.0.0.1", Database, "Sql Server Authentication", DatabaseUser, DatabasePassword)
    End Sub

    ''' <summary>Runs SQL on the site's database (the one setup-db.sh made).</summary>
    Public Shared Function Sql(statement As String, ParamArray parameters As Object()) As Object
        Using connection As New MySqlConnection("Server=127.0.0.1;Database=" & Database & ";User ID=" & DatabaseUser & ";Password=" & DatabasePassword)
            connection.Open()
            Using command As New MySqlCommand(statement, connection)
                For i As Integer = 0 To parameters.Length - 2 Step 2
                    command.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
                Next
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Form fields from name, value pairs.</summary>
    Public Shared Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function

    ''' <summary>A session signed in through the administrator login page and its evaluation notice.</summary>
    Public Shared Function SignIn(login As String, password As String) As WebSession
        Dim browser As New WebSession()
        browser.Get("Default.aspx")
        browser.Post(Fields("txt_LoginName", login, "Txt_Password", password, "Btn_Ok", "Login"))
        If browser.Url.Contains("EvalutionPeriod.aspx") Then browser.Post(Fields("btn_EvalutionOk", "OK"))
        Return browser
    End Function

    ''' <summary>Signs in as a user who has every permission of the administrator but this one.</summary>
    Public Shared Function SignInWithout(permission As String) As WebSession
        Dim login = "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim userId = CInt(Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES (@Login, @Password, '1'); SELECT LAST_INSERT_ID()",
                              "@Login", login, "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw")))
        Sql("INSERT INTO UserPermissions (UserId, PermissionName) SELECT @Id, PermissionName FROM UserPermissions WHERE UserId=1 AND PermissionName<>@Name", "@Id", userId, "@Name", permission)
        Return SignIn(login, "pw")
    End Function
End Class
