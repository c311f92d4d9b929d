using System;
using System.Net.Http;
using System.Threading;
using MySqlConnector;

namespace Global.Tests
{
    /// <summary>The running site (SITE_URL) and its database (DB_NAME, DB_USER, DB_PASSWORD).</summary>
    static class Site
    {
        public static readonly HttpClient Client = new HttpClient { BaseAddress = new Uri(Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8080/") };

        public static string Post(string path, HttpContent body) => Client.PostAsync(path, body).Result.Content.ReadAsStringAsync().Result;

        public static object Sql(string statement, params object[] parameters)
        {
            string Env(string name, string fallback) => Environment.GetEnvironmentVariable(name) ?? fallback;
            using (var connection = new MySqlConnection($"Server=127.0.0.1;Database={Env("DB_NAME", "etimetracklite")};User ID={Env("DB_USER", "etimetrack")};Password={Env("DB_PASSWORD", "etimetrack")}"))
            {
                connection.Open();
                using (var command = new MySqlCommand(statement, connection))
                {
                    for (int i = 0; i < parameters.Length; i += 2) command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1]);
                    return command.ExecuteScalar();
                }
            }
        }

        /// <summary>Registers a device with a new serial number, as a row of Devices (no page adds one); it carries no activation code.</summary>
        public static string NewDevice()
        {
            string serial = "G" + Guid.NewGuid().ToString("N").Substring(0, 10);
            Sql("INSERT INTO Devices (SerialNumber) VALUES (@SN)", "@SN", serial);
            return serial;
        }

        /// <summary>Removes the devices NewDevice made, after a test: the trial's licence allows five devices.</summary>
        public static void RemoveDevices() => Sql("DELETE FROM Devices WHERE SerialNumber LIKE 'G__________'");

        /// <summary>
        /// Waits up to 60 s for Global's background loop to make the query answer non-null. A page is
        /// asked for each time: after the host restarts the application, the next request starts it.
        /// </summary>
        public static object Eventually(string statement, params object[] parameters)
        {
            for (var until = DateTime.Now.AddSeconds(60); DateTime.Now < until; Thread.Sleep(500))
            {
                Client.GetAsync("LogOut.aspx").Wait();
                object value = Sql(statement, parameters);
                if (value != null && value != DBNull.Value) return value;
            }
            return null;
        }
    }
}
