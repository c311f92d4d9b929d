using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;

namespace Web.Tests
{
    /// <summary>
    /// A browser's session with the running site (SITE_URL, default http://127.0.0.1:8080/): keeps its
    /// cookies, sends the last page as the referrer, and posts a page's form back with its hidden fields.
    /// </summary>
    public class WebSession
    {
        public static readonly string BaseUrl = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8080/";
        private readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { BaseAddress = new Uri(BaseUrl) };
        public string Url { get; private set; }
        public string Html { get; private set; }
        /// <summary>The last response's body as bytes (a download).</summary>
        public byte[] Body { get; private set; }

        public WebSession()
        {
            // As a browser sends it: EasyMenu reads the user agent when it renders.
            client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (Backend tests)");
        }

        /// <summary>Form fields from name, value pairs.</summary>
        public static Dictionary<string, string> Fields(params string[] pairs)
        {
            var result = new Dictionary<string, string>();
            for (int i = 0; i < pairs.Length - 1; i += 2) result[pairs[i]] = pairs[i + 1];
            return result;
        }

        /// <summary>The group "id" of the pattern's first match on the grid's pages, turning them until one shows it.</summary>
        public string FindInGrid(string grid, string pattern)
        {
            for (int page = 1; ; page++)
            {
                Match row = Regex.Match(Html, pattern);
                if (row.Success) return row.Groups["id"].Value;
                Xunit.Assert.Contains("name=\"" + grid + "$page\" value=\"" + page + "\"", Html);
                Post(Fields(grid + "$page", page.ToString()));
            }
        }

        /// <summary>A session signed in through the administrator login page (and its evaluation notice).</summary>
        public static WebSession SignIn(string login, string password)
        {
            var browser = new WebSession();
            browser.Get("Default.aspx");
            browser.Post(new Dictionary<string, string> { ["txt_LoginName"] = login, ["Txt_Password"] = password, ["Btn_Ok"] = "Login" });
            if (browser.Url.Contains("EvalutionPeriod.aspx")) browser.Post(new Dictionary<string, string> { ["btn_EvalutionOk"] = "OK" });
            return browser;
        }

        /// <summary>Signs in as a user who has every permission of the administrator but this one.</summary>
        public static WebSession SignInWithout(string permission)
        {
            string login = "user" + Guid.NewGuid().ToString("N").Substring(0, 8);
            object userId = Sql("INSERT INTO Users (Login, Password, CompanyIdList) VALUES (@Login, @Password, '1'); SELECT LAST_INSERT_ID()",
                "@Login", login, "@Password", eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword("pw"));
            Sql("INSERT INTO UserPermissions (UserId, PermissionName) SELECT @Id, PermissionName FROM UserPermissions WHERE UserId=1 AND PermissionName<>@Name", "@Id", userId, "@Name", permission);
            return SignIn(login, "pw");
        }

        public string Get(string path) => Store(client.GetAsync(path).Result);

        /// <summary>The body of a response as raw bytes (for resources such as images).</summary>
        public byte[] Bytes(string path)
        {
            HttpResponseMessage response = client.GetAsync(WebUtility.HtmlDecode(path)).Result;
            Xunit.Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            return response.Content.ReadAsByteArrayAsync().Result;
        }

        /// <summary>Posts the current page's form with its hidden fields and the given fields.</summary>
        public string Post(IDictionary<string, string> fields)
        {
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Html, "<input[^>]*type=\"hidden\"[^>]*name=\"([^\"]+)\"[^>]*value=\"([^\"]*)\""))
                form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            foreach (var field in fields) form[field.Key] = field.Value;
            // Encoded here: FormUrlEncodedContent refuses a field as long as a big page's view state.
            string body = string.Join("&", form.Select(f => WebUtility.UrlEncode(f.Key) + "=" + WebUtility.UrlEncode(f.Value)));
            return Store(client.PostAsync(Url, new StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")).Result);
        }

        private string Store(HttpResponseMessage response)
        {
            Url = response.RequestMessage.RequestUri.ToString();
            client.DefaultRequestHeaders.Referrer = response.RequestMessage.RequestUri;
            Html = response.Content.ReadAsStringAsync().Result;
            Body = response.Content.ReadAsByteArrayAsync().Result;
            Xunit.Assert.True(response.IsSuccessStatusCode, Html);
            return Html;
        }

        /// <summary>The text of the element with this id.</summary>
        public string Text(string id)
        {
            Match m = Regex.Match(Html, "id=\"" + id + "\"[^>]*>([^<]*)<");
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        /// <summary>Runs SQL on the site's database (the one setup-db.sh made); answers the first value.</summary>
        public static object Sql(string statement, params object[] parameters) => Global.Tests.Site.Sql(statement, parameters);
    }
}
