/*
 * Turns on Global's background exports by writing settings rows directly, pushes punches from
 * fresh test devices, and then reads what the loop produced: over FTP, from an HTTP listener, in a
 * second MySQL database or in the Employees table. Kept copies a settings table aside and restores
 * it on dispose, so each test's settings changes are undone even when an assertion fails. Pin,
 * Today and Yesterday are fixed once per run and shared by every test. The per-test Dispose
 * removes the devices and the employees whose codes are built from Pin.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Threading.Tasks;
using Renci.SshNet;
using Xunit;

// The export tests change the settings rows that Global's loop reads and one of them restarts the
// application: the tests of this assembly run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Global.Tests
{
    /// <summary>
    /// Global's exports, driven by the settings rows (kept and put back by each test), against the
    /// servers .ci/run starts on 127.0.0.1: vsftpd and OpenSSH with the user "transfer" (password
    /// "transfer"), and MariaDB for the parallel database.
    /// </summary>
    public class ExportTests : IDisposable
    {
        const string User = "transfer";
        /// <summary>
        /// Five levels up from the build output is the site's source folder. The tests write the
        /// Logs file, SFTP.dat and web.config's timestamp there.
        /// </summary>
        static readonly string SiteRoot = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../003_ASP/src"));
        /// <summary>
        /// Pin is a five-digit number from 10000 to 99998, since Next excludes its upper bound.
        /// Yesterday is written as the last run date so that the daily jobs are due today.
        /// </summary>
        static readonly string Pin = new Random().Next(10000, 99999).ToString(), Today = DateTime.Today.ToString("yyyyMMdd"), Yesterday = DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd");

        /// <summary>Keeps the rows of a table and puts them back when disposed.</summary>
        sealed class Kept : IDisposable
        {
            readonly string table;
            public Kept(string table)
            {
                this.table = table;
                // The old copy is dropped first, so a copy left by an aborted run does not block
                // the new one.
                Site.Sql($"DROP TABLE IF EXISTS Kept{table}; CREATE TABLE Kept{table} AS SELECT * FROM {table}");
            }
            /// <summary>
            /// Every current row is deleted and the copy reinserted with SELECT *, which relies on
            /// the copy keeping the table's column order.
            /// </summary>
            public void Dispose() => Site.Sql($"DELETE FROM {table}; INSERT INTO {table} SELECT * FROM Kept{table}; DROP TABLE Kept{table}");
        }

        /// <summary>Removes the devices and employees the test made: the trial's licence allows five devices.</summary>
        public void Dispose()
        {
            Site.RemoveDevices();
            // The SA, SP and PE codes come from the SMS and parallel-database tests, and 8{Pin}1
            // and 8{Pin}2 from the CSV import.
            foreach (string code in new[] { "SA", "SP", "PE" }.Select(prefix => prefix + Pin).Concat(new[] { $"8{Pin}1", $"8{Pin}2" }))
                Site.Sql("DELETE FROM Employees WHERE EmployeeCode=@Code", "@Code", code);
        }

        /// <summary>A new device posts punches ("yyyy-MM-dd HH:mm status") of pin twice, in the "Web Application" mode that stores them at once.</summary>
        string Push(string pin, params string[] punches)
        {
            string serial = Site.NewDevice();
            // Each punch "yyyy-MM-dd HH:mm s" is split at fixed offsets. "2025-03-04 08:00 0"
            // becomes "pin\t2025-03-04 08:00:00\t0\t1\t0".
            string body = string.Concat(punches.Select(p => string.Join("\t", pin, p.Substring(0, 16) + ":00", p.Substring(17), "1", "0") + "\n"));
            // The mode is switched only around the posts, and the finally block resets it to ''
            // even when a post or an assertion fails.
            Site.Sql("UPDATE MasterSettings SET IsServiceOrWebApplication='Web Application'");
            try
            {
                // The same body is sent under stamps 1 and 2, yet the device's TransactionStamp is
                // expected to read 1. The parallel-database test's count of 3 also shows each
                // punch stored once.
                foreach (string stamp in new[] { "1", "2" })
                    Assert.Equal("OK\r", Site.Post($"cdata.aspx?SN={serial}&table=ATTLOG&Stamp={stamp}", new StringContent(body)));
                Assert.Equal("1", Site.Sql("SELECT TransactionStamp FROM Devices WHERE SerialNumber=@SN", "@SN", serial));
            }
            finally
            {
                Site.Sql("UPDATE MasterSettings SET IsServiceOrWebApplication=''");
            }
            return serial;
        }

        static string Now(string time) => DateTime.Today.ToString("yyyy-MM-dd ") + time;

        /// <summary>
        /// Downloads by default and returns the body as text; other methods, such as MakeDirectory,
        /// are passed through.
        /// </summary>
        static string Ftp(string path, string method = WebRequestMethods.Ftp.DownloadFile)
        {
            var request = (FtpWebRequest)WebRequest.Create("ftp://127.0.0.1/" + path);
            request.Method = method;
            request.Credentials = new NetworkCredential(User, User);
            using (var response = request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
                return reader.ReadToEnd();
        }

        /// <summary>Enables the daily FTP export to the folder "exports", last run yesterday.</summary>
        static void EnableFtpExport(string reportType, string more, params object[] parameters)
        {
            // Any WebException is swallowed, so a folder that already exists from an earlier run
            // does not stop the test.
            try { Ftp("exports", WebRequestMethods.Ftp.MakeDirectory); } catch (WebException) { }
            // A LastRunTime of yesterday and a run time of 00:00 put today's run in the past. more
            // appends further SET clauses, each starting with a comma, and parameters supplies
            // their values after the fixed ones.
            Site.Sql("UPDATE FormatSettings SET EnableFTPSettings='1', SettingsType='FTP', HostName='127.0.0.1', UserName=@User, UserPassword=@User, Directory='exports', EnableProxy='0', " +
                "DailyRunTime='1900-01-01 00:00', LastRunTime=@Yesterday, FileName='yyyyMMdd', FTPReportType=@Type" + more,
                new object[] { "@User", User, "@Yesterday", Yesterday, "@Type", reportType }.Concat(parameters).ToArray());
            // Waits until LastRunTime reaches today, which the test takes as the sign that the
            // upload is done before it reads the file.
            Assert.NotNull(Site.Eventually("SELECT 1 FROM FormatSettings WHERE LastRunTime>=@Today", "@Today", DateTime.Today.ToString("yyyy-MM-dd")));
        }

        [Fact]
        public void TheDailyExportUploadsTheDaysPunchesInTheCustomFormatLeavingOutLinesAlreadyLogged()
        {
            Push(Pin, Now("07:05 0"), Now("07:06 1"), Now("12:00 0"));
            string logged = Path.Combine(SiteRoot, "Logs", "yyyyMMdd");
            Directory.CreateDirectory(Path.GetDirectoryName(logged));
            // This line marks the 07:06 punch as already logged, so the export must leave it out.
            // Its direction is O because that punch's status is 1.
            File.WriteAllText(logged, $"000{Pin},{Today}0706,O,X,\n");
            using (new Kept("FormatSettings"))
                try
                {
                    // Field format '8' pads the device code to eight digits: a five-digit Pin
                    // becomes "000" plus Pin. A status-0 punch gets "I", so 12:00 gives
                    // "000{Pin},{Today}1200,I,X".
                    EnableFtpExport("Custom", ", PrefixFileName=@Prefix, FileExtenstion='txt', FieldSeperator='Comma', Field_1_Name='Employee Device Code', Field_1_Format='8', " +
                        "Field_2_Name='Punch Date Time', Field_2_Format='yyyyMMddHHmm', Field_3_Name='Direction', Field_3_Format='I', Out_Dir_txtbox_Value='O', Field_4_Name='Reserved Field', Field_4_Format='X', " +
                        "Field_5_Name='', Field_6_Name='', Field_7_Name='', Field_8_Name=''", "@Prefix", "C" + Pin + "_");
                    // The file name is the prefix, today's date in the FileName pattern, then
                    // ".txt". The split drops empty entries, so CRLF and LF endings both work.
                    string[] lines = Ftp($"exports/C{Pin}_{Today}.txt").Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
                    Assert.Contains($"000{Pin},{Today}0705,I,X", lines);
                    Assert.Contains($"000{Pin},{Today}1200,I,X", lines);
                    Assert.DoesNotContain(lines, line => line.StartsWith($"000{Pin},{Today}0706"));
                }
                finally
                {
                    File.Delete(logged);
                }
        }

        [Fact]
        public void WithoutTheCustomFormatTheP10P20FileOfTodayIsUploaded()
        {
            string serial = Push(Pin, Now("08:15 0"), Now("17:40 1"));
            // The short name 7 shows up as 0007 after P10 or P20 in each line.
            Site.Sql("UPDATE Devices SET DeviceSName='7' WHERE SerialNumber=@SN", "@SN", serial);
            using (new Kept("FormatSettings"))
            {
                EnableFtpExport("P10P20", "");
                string file = Ftp($"exports/MUMBAI_{DateTime.Today:ddMMyyyy}.csv");
                // P10 holds the 08:15 status-0 punch and P20 the 17:40 status-1 punch. The device
                // code appears twice, padded to eight digits.
                Assert.Matches($@"(?m)^P100007{Today}081500\d{{14}}000{Pin}000{Pin}\r?$", file);
                Assert.Matches($@"(?m)^P200007{Today}174000\d{{14}}000{Pin}000{Pin}\r?$", file);
            }
        }

        /// <summary>A gateway on 127.0.0.1 that answers every request and keeps its query strings; the URL takes {MobileNo} and {Message}.</summary>
        sealed class SmsGateway : IDisposable
        {
            readonly HttpListener listener = new HttpListener();
            public readonly ConcurrentQueue<System.Collections.Specialized.NameValueCollection> Requests = new ConcurrentQueue<System.Collections.Specialized.NameValueCollection>();
            public readonly string Url;
            public SmsGateway()
            {
                // Port 0 lets the system pick a free port. The TcpListener is stopped again at
                // once so that the HttpListener can take that port.
                var free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                Url = $"http://127.0.0.1:{((IPEndPoint)free.LocalEndpoint).Port}/";
                free.Stop();
                listener.Prefixes.Add(Url);
                listener.Start();
                // A background loop records each request's query string and answers it with an
                // empty response.
                Task.Run(() =>
                {
                    while (listener.IsListening)
                    {
                        var context = listener.GetContext();
                        Requests.Enqueue(context.Request.QueryString);
                        context.Response.Close();
                    }
                });
            }
            /// <summary>
            /// Counts the recorded requests whose "to" parameter equals number.
            /// </summary>
            public int Count(string number) => Requests.Count(r => r["to"] == number);
            public void Dispose() => listener.Close();
        }

        /// <summary>An absent employee with this mobile number, no weekly off, and one present (punched today) with the number after it.</summary>
        void AbsentAndPresentEmployees(string number)
        {
            // An empty WeeklyOff1 keeps today a working day. SP gets a punch today through Push
            // and SA gets none, so only SA counts as absent.
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, ContactNo, WeeklyOff1) VALUES (@Code, 'Sam Absent', @Code, @No, ''), (@Code2, 'Pat Present', @Code2, @No2, '')",
                "@Code", "SA" + Pin, "@No", number, "@Code2", "SP" + Pin, "@No2", number + "1");
            Push("SP" + Pin, Now("09:00 0"));
        }

        /// <summary>
        /// The loop fills {MobileNo} and {Message} in the URL, and the gateway reads them back as
        /// the to and text parameters.
        /// </summary>
        static void SmsSettings(string url, string begin, string end) =>
            Site.Sql("UPDATE SMSDetails SET SMSForAbsentees=1, LastRunDate=@Yesterday, AbsentBeginTime=@Begin, AbsentEndTime=@End, SMSURL=@Url, AbsentMessage='{EmployeeName} is absent on {Date}.'",
                "@Yesterday", Yesterday, "@Begin", begin, "@End", end, "@Url", url + "sms?to={MobileNo}&text={Message}");

        [Fact]
        public void InsideItsTimeWindowEachAbsentEmployeeGetsOneSms()
        {
            string number = "98" + Pin;
            AbsentAndPresentEmployees(number);
            using (var gateway = new SmsGateway())
            using (new Kept("SMSDetails"))
            {
                // A window of 00:00 to 23:59 contains the current time, and the wait ends once
                // LastRunDate reaches today.
                SmsSettings(gateway.Url, "00:00", "23:59");
                Assert.NotNull(Site.Eventually("SELECT 1 FROM SMSDetails WHERE LastRunDate=@Today", "@Today", DateTime.Today.ToString("yyyy-MM-dd")));
                Push(Pin, Now("23:00 0"));
                // The extra push runs between the SMS run and this check. Single then requires
                // exactly one SMS to the absentee, with the message template filled in, and none
                // to the present employee.
                var sms = Assert.Single(gateway.Requests, r => r["to"] == number);
                Assert.Equal($"Sam Absent is absent on {DateTime.Today:yyyy-MM-dd}.", sms["text"]);
                Assert.Equal(0, gateway.Count(number + "1"));
            }
        }

        [Fact]
        public void OutsideItsTimeWindowNoSmsIsSent()
        {
            string number = "97" + Pin;
            AbsentAndPresentEmployees(number);
            using (var gateway = new SmsGateway())
            using (new Kept("SMSDetails"))
            {
                // The window opens an hour from now, so the current time falls outside it.
                SmsSettings(gateway.Url, DateTime.Now.AddHours(1).ToString("HH:mm"), DateTime.Now.AddHours(2).ToString("HH:mm"));
                // No Eventually is used here, so the checks read the gateway and the settings
                // right after Push's posts.
                Push(Pin, Now("23:00 0"));
                Assert.Equal(0, gateway.Count(number));
                // LastRunDate must stay at yesterday, because a skipped run does not count as
                // done.
                Assert.Equal(Yesterday, Site.Sql("SELECT LastRunDate FROM SMSDetails"));
            }
        }

        [Fact]
        public void EachStoredPunchLandsOnceInTheParallelMySqlDatabaseWithTheMappedColumns()
        {
            // The second database is named after the site's database plus "_parallel", with the
            // same environment fallbacks as Site.Sql.
            string db = (Environment.GetEnvironmentVariable("DB_NAME") ?? "etimetracklite") + "_parallel", password = Environment.GetEnvironmentVariable("DB_PASSWORD") ?? "etimetrack";
            Site.Sql($"CREATE DATABASE IF NOT EXISTS {db}; CREATE TABLE IF NOT EXISTS {db}.Punches (EmpCode VARCHAR(20), DeviceCode VARCHAR(20), PunchTime DATETIME, PunchDay VARCHAR(10), Dir VARCHAR(5), Serial VARCHAR(50), Source VARCHAR(10))");
            // A 12:00 row for the employee already exists. After three pushed punches, one of them
            // at 12:00, the count must be 3, not 4, so an existing punch is not inserted again.
            Site.Sql($"INSERT INTO {db}.Punches (EmpCode, PunchTime, PunchDay) VALUES (@Code, '2025-03-04 12:00:00', '04/03/2025')", "@Code", "PE" + Pin);
            Site.Sql("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice) VALUES (@Code, 'Pam Parallel', @Pin)", "@Code", "PE" + Pin, "@Pin", Pin);
            using (new Kept("ParallelDatabaseDetails"))
                try
                {
                    // Each mapped setting names a column of Punches. The reserved value is passed
                    // with its own quotes, and the Source column ends up holding ADMS.
                    Site.Sql("UPDATE ParallelDatabaseDetails SET IsParallelDatabaseDowload=1, DatabaseType='My Sql', ServerName='127.0.0.1', Port='3306', DatabaseName=@Db, DatabaseUserName=@User, DatabasePassword=@Password, " +
                        "TableName='Punches', EmployeeCode='EmpCode', EmployeeCodeInDevice='DeviceCode', LogDateTime='PunchTime', LogDateTimeFormat='yyyy-MM-dd HH:mm:ss', LogDate='PunchDay', LogDateFormat='dd/MM/yyyy', " +
                        "LogTime='', LogDateTime2='', LogDate2='', LogTime2='', DownloadDate='', Direction='Dir', InValue='IN', OutValue='OUT', WorkCode='', SerialNumb='Serial', DeviceShortName='', DeviceId='', VerifyMode='', " +
                        "IsReservedField1=1, ReservedField1='Source', ReservedField1Value=@Reserved, IsReservedField2=0", "@Reserved", "'ADMS'",
                        "@Db", db, "@User", Environment.GetEnvironmentVariable("DB_USER") ?? "etimetrack", "@Password", eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt(password, "YOUR_ENCRYPTION_KEY"));
                    string serial = Push(Pin, "2025-03-04 08:00 0", "2025-03-04 12:00 0", "2025-03-04 17:30 1");
                    Assert.Equal(3L, Site.Sql($"SELECT COUNT(*) FROM {db}.Punches WHERE EmpCode=@Code", "@Code", "PE" + Pin));
                    // The 08:00 punch carries the employee code, the device code Pin, the date in
                    // dd/MM/yyyy, IN for status 0, the device's serial and the reserved value.
                    Assert.Equal($"PE{Pin}|{Pin}|04/03/2025|IN|{serial}|ADMS", Site.Sql($"SELECT CONCAT_WS('|', EmpCode, DeviceCode, PunchDay, Dir, Serial, Source) FROM {db}.Punches WHERE PunchTime='2025-03-04 08:00:00'"));
                    Assert.Equal("OUT", Site.Sql($"SELECT Dir FROM {db}.Punches WHERE PunchTime='2025-03-04 17:30:00'"));
                }
                finally
                {
                    // The second database is dropped even when an assertion fails.
                    Site.Sql($"DROP DATABASE {db}");
                }
        }

        [Fact]
        public void AtApplicationStartWithSftpDatTheEmployeeCsvIsImportedAndRemovedButNotOneWithAWrongHeader()
        {
            // The fingerprint is captured from the server's host key as "name 256 SHA-256", the
            // form written to SFTP.dat, and CanTrust accepts the key.
            string fingerprint = null, sftpDat = Path.Combine(SiteRoot, "SFTP.dat"), header = "EmployeeCode,EmployeeName,DOJ,Gender,Status,Company,Division,Department,SubDepartment,Designation,Location,LWD,DOC";
            using (var sftp = new SftpClient("127.0.0.1", User, User))
            {
                sftp.HostKeyReceived += (sender, e) => { fingerprint = $"{e.HostKeyName} 256 {e.FingerPrintSHA256}"; e.CanTrust = true; };
                sftp.Connect();
                // The folder name includes Pin, so runs don't share files. good has the expected
                // file name; bad has the same name plus "b".
                string folder = sftp.WorkingDirectory + "/hr" + Pin, good = folder + $"/EmployeeReport_Biometric_Page1_Component1_{Pin}.csv", bad = folder + $"/EmployeeReport_Biometric_Page1_Component1_{Pin}b.csv";
                sftp.CreateDirectory(folder);
                // good carries the full expected header and two employees; bad has a two-column
                // header.
                sftp.WriteAllText(good, $"{header}\n8{Pin}1,Ann Lee,2024-01-02,F,Active,Acme,North,Sales,Retail,Clerk,Pune,,2024-07-01\n8{Pin}2,Bo Ray,2024-02-03,M,Active,Acme,North,Sales,Retail,Driver,Pune,,\n");
                sftp.WriteAllText(bad, $"Code,Name\n8{Pin}3,Cy Bad\n");
                try
                {
                    File.WriteAllLines(sftpDat, new[] { "HostName=127.0.0.1", "UserName=" + User, "Password=" + User, "SshHostKeyFingerprint=" + fingerprint, "subdirectory=" + folder.TrimStart('/') });
                    // Touching web.config makes ASP.NET restart the application. The request after
                    // the pause starts it again, and the import runs at that start.
                    File.SetLastWriteTime(Path.Combine(SiteRoot, "web.config"), DateTime.Now);
                    System.Threading.Thread.Sleep(3000);
                    Assert.Equal(HttpStatusCode.OK, Site.Client.GetAsync("LogOut.aspx").Result.StatusCode);
                    // F becomes Female, Active becomes Working, and the company and department are
                    // matched by their short names.
                    Assert.Equal("Ann Lee|Female|Working|Acme|Sales|Clerk|2024-01-02", Site.Eventually("SELECT CONCAT_WS('|', e.EmployeeName, e.Gender, e.Status, c.CompanySName, d.DepartmentSName, e.Designation, e.DOJ) " +
                        "FROM Employees e JOIN Companies c ON c.CompanyId=e.CompanyId JOIN Departments d ON d.DepartmentId=e.DepartmentId WHERE e.EmployeeCode=@Code", "@Code", $"8{Pin}1"));
                    Assert.Equal("Bo Ray", Site.Eventually("SELECT EmployeeName FROM Employees WHERE EmployeeCode=@Code", "@Code", $"8{Pin}2"));
                    // The imported file is removed from the server, while the file with the wrong
                    // header is left in place and its employee is not created.
                    Assert.False(sftp.Exists(good));
                    Assert.True(sftp.Exists(bad));
                    Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM Employees WHERE EmployeeCode=@Code", "@Code", $"8{Pin}3"));
                }
                finally
                {
                    File.Delete(sftpDat);
                    // Files are deleted first because the directory must be empty before
                    // DeleteDirectory.
                    foreach (var file in sftp.ListDirectory(folder).Where(f => f.IsRegularFile)) sftp.DeleteFile(file.FullName);
                    sftp.DeleteDirectory(folder);
                }
            }
        }
    }
}
