using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Global.Tests;

namespace SummaryReport.Tests
{
    /// <summary>A browser's session with the running site: keeps its cookies and posts a page's form back with its hidden fields.</summary>
    class Browser
    {
        private readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { BaseAddress = Site.Client.BaseAddress };
        public string Url, Html;

        public string Get(string path) => Store(client.GetAsync(path).Result);

        public string Post(Dictionary<string, string> fields)
        {
            var form = Regex.Matches(Html, "<input[^>]*type=\"hidden\"[^>]*name=\"([^\"]+)\"[^>]*value=\"([^\"]*)\"").Cast<Match>()
                .ToDictionary(m => m.Groups[1].Value, m => WebUtility.HtmlDecode(m.Groups[2].Value));
            foreach (var field in fields) form[field.Key] = field.Value;
            return Store(client.PostAsync(Url, new FormUrlEncodedContent(form)).Result);
        }

        private string Store(HttpResponseMessage response)
        {
            Url = response.RequestMessage.RequestUri.ToString();
            client.DefaultRequestHeaders.Referrer = response.RequestMessage.RequestUri;
            return Html = response.Content.ReadAsStringAsync().Result;
        }

        /// <summary>Signs in on Default.aspx (the evaluation path while no licence key is stored).</summary>
        public static Browser SignIn(string login, string password)
        {
            var browser = new Browser();
            browser.Get("Default.aspx");
            browser.Post(new Dictionary<string, string> { { "txt_LoginName", login }, { "Txt_Password", password }, { "Btn_Ok", "Login" } });
            return browser;
        }
    }
}
