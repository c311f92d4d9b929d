using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace Controls.Tests
{
    /// <summary>
    /// A browser's session with the running site (SITE_URL, default http://127.0.0.1:8080/): keeps
    /// its cookies and posts a page's form back with its hidden fields.
    /// </summary>
    public class WebSession
    {
        public static readonly string BaseUrl = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8080/";
        private readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { BaseAddress = new Uri(BaseUrl) };
        public string Url { get; private set; }
        public string Html { get; private set; }

        public WebSession()
        {
            client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (Controls.Tests)");
        }

        public string Get(string path)
        {
            return Store(client.GetAsync(path).Result);
        }

        /// <summary>The body of a response as raw bytes (for resources such as images).</summary>
        public byte[] Bytes(string path)
        {
            HttpResponseMessage response = client.GetAsync(WebUtility.HtmlDecode(path)).Result;
            Xunit.Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            return response.Content.ReadAsByteArrayAsync().Result;
        }

        /// <summary>Posts the current page's form with its hidden fields and the given fields.</summary>
        public string Post(params string[] fields)
        {
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Html, "<input[^>]*type=\"hidden\"[^>]*name=\"([^\"]+)\"[^>]*value=\"([^\"]*)\""))
                form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            for (int i = 0; i < fields.Length; i += 2)
                form[fields[i]] = fields[i + 1];
            return Store(client.PostAsync(Url, new FormUrlEncodedContent(form)).Result);
        }

        private string Store(HttpResponseMessage response)
        {
            Url = response.RequestMessage.RequestUri.ToString();
            Html = response.Content.ReadAsStringAsync().Result;
            Xunit.Assert.True(response.IsSuccessStatusCode, Html);
            return Html;
        }

        /// <summary>The text of the element with this id.</summary>
        public string Text(string id)
        {
            Match m = Regex.Match(Html, "id=\"" + id + "\"[^>]*>([^<]*)<");
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        /// <summary>Runs SQL on the site's database (the one setup-db.sh made).</summary>
        public static object Sql(string statement, params object[] parameters)
        {
            string database = Environment.GetEnvironmentVariable("DB_NAME") ?? "etimetracklite";
            string user = Environment.GetEnvironmentVariable("DB_USER") ?? "etimetrack";
            string password = Environment.GetEnvironmentVariable("DB_PASSWORD") ?? "etimetrack";
            using (var connection = new MySqlConnection("Server=127.0.0.1;Database=" + database + ";User ID=" + user + ";Password=" + password))
            {
                connection.Open();
                using (var command = new MySqlCommand(statement, connection))
                {
                    for (int i = 0; i < parameters.Length; i += 2)
                        command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1]);
                    return command.ExecuteScalar();
                }
            }
        }
    }
}
