/*
 * Runs the site's background processing from the ASP.NET application object instead of from page
 * requests. Application_Start inserts short-lived cache items whose removal callbacks start
 * background threads. One thread repeats ProcessDeviceLogs for as long as a never-expiring
 * sentinel item stays in the cache; when SFTP.dat exists, another thread runs ProcessSFTPData and
 * re-inserts its own item so that pass recurs about every six hours. ProcessDeviceLogs reloads
 * settings into static fields, then drains queued device rows (punch logs, user and biometric
 * operations, attendance photos and JSON payloads), checking each device's serial number and
 * activation before storing data and deleting the row. The same pass can write daily punch files
 * to an FTP server and trigger absentee SMS, and service calls are given the Settings.txt path and
 * the URL saved in Application["GlobalPageRequestURL"] at start-up.
 */
using System;
using System.Net;
using System.Net.Mail;
using System.Web;
using System.Web.Security;
using System.IO;
using System.Data;
using WinSCP;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Data;
using System.Web.Configuration;
using System.Diagnostics;
using System.Threading;
using System.Web.Caching;
using System.Web.SessionState;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Utilities;
using System.Timers;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.FileIO;
using System.Text;
using System.Text.RegularExpressions;

namespace ASP
{
    [System.Runtime.CompilerServices.CompilerGlobalScope()]
    public class Global_asax : System.Web.HttpApplication
    {

        #region "Section for defining"
        const string torraNiaCacheItemKey = "torraNiaCacheItem";
        /// <summary>
        /// Parallel-database export settings, replaced at the start of every ProcessDeviceLogs pass
        /// by GetParallelDatabaseExportDetails. Being static, the same instance is seen on the
        /// worker threads by EscapeSqlValue, AddMonthwiseDeviceLogs, AddAttendancePhoto and
        /// UploadLogsToParallelDatabase. If the loading call throws, the previous pass's value (or
        /// null before the first successful load) stays in place.
        /// </summary>
        static ParallelDatabaseDetails oParallelDatabaseDetails;
        static System.Timers.Timer timer = null;
        static System.Timers.Timer timer1 = null;
        /// <summary>
        /// FTP export settings loaded by GetFTPFormatSettings on each pass. They decide whether the
        /// export runs, how CreateFormat lays out each output line, which file CheckDuplicateValue
        /// reads, and where UploadAttLogsFileOnFTPServer sends the file.
        /// </summary>
        static FormatSettings oFTPFormatSettings;
        /// <summary>
        /// Absentee SMS settings loaded by GetSMSDetails on each pass; the instance is passed by
        /// reference to SendAbsenteeSMS, which may replace or change it.
        /// </summary>
        static SMSDetails oSMSAlertDetails;
        /// <summary>
        /// Holds the message from the most recent settings load (parallel database, FTP or SMS);
        /// each of those Get methods overwrites it. Inside UploadLogsToParallelDatabase the ref
        /// parameter of the same name hides this field, and Application_Error uses global:: to
        /// reach the ErrorMessage type rather than this field.
        /// </summary>
        static string ErrorMessage = "";
        /// <summary>
        /// Maps verification-mode numbers, as strings, to their names. LoadVerificationMode swaps
        /// in a fresh dictionary on each pass, and the JSON log stage indexes it directly, so a
        /// mode number missing from it throws KeyNotFoundException and ends that stage for the
        /// pass.
        /// </summary>
        static Dictionary<string, string> dictVerifyMode = new Dictionary<string, string>();
        /// <summary>
        /// Delegate given to the cache when "eTimeWebService" is inserted; the cache invokes it
        /// when the item expires or is removed, and that starts the device-processing thread.
        /// </summary>
        static System.Web.Caching.CacheItemRemovedCallback OnCacheRemove = null;
        /// <summary>
        /// Delegate for the SFTP item. CacheItemRemovedCallbackSFTP passes this same field when it
        /// re-inserts "eTimeWebServiceSFTP", so each later expiry runs another SFTP pass.
        /// </summary>
        static System.Web.Caching.CacheItemRemovedCallback OnCacheRemoveSFTP = null;
        #endregion

        #region "Section for Defining Session,Application and Event"

        /// <summary>
        /// Exposes the request's profile typed as DefaultProfile; the new modifier hides the base
        /// Profile member, and the cast throws InvalidCastException if the configured profile is of
        /// another type.
        /// </summary>
        protected new System.Web.Profile.DefaultProfile Profile {
            get { return ((System.Web.Profile.DefaultProfile)(this.Context.Profile)); }
        }

      
        /// <summary>
        /// Runs once when the application domain starts, before any worker thread exists; the
        /// request URL captured here is what the workers later pass to every settings load.
        /// </summary>
        public void Application_Start(object sender, EventArgs e)
        {
            // Under IIS integrated mode the request is unavailable during start-up, and reading it
            // throws HttpException. The catch stores an empty string, so the many later
            // Application["GlobalPageRequestURL"].ToString() calls get a value instead of null.
            try
            {
                Application["GlobalPageRequestURL"] = System.Web.HttpContext.Current.Request.Url.ToString();
                // The same URL is copied into the static ServiceManagement.CurrentPageURL; in the
                // failure case that property keeps whatever it held, since only the Application
                // entry is reset.
                ServiceManagement.CurrentPageURL = System.Web.HttpContext.Current.Request.Url.ToString();
            }
            catch (HttpException)
            {
                Application["GlobalPageRequestURL"] = "";
            }
            // One second is the delay before the scheduling items expire; their removal callbacks,
            // not this method, start the worker threads.
            RegisterCacheEntry(1);


        }

        public void Application_End(object sender, EventArgs e)
        {
            Application.Clear();
            // The loop runs while this item is there: without it the loop ends with the application.
            HttpRuntime.Cache.Remove("eTimeWebService1");

        }

        /// <summary>
        /// Schedules work through cache expiry. Each job gets one item that expires after the given
        /// number of seconds and carries a removal callback, plus a companion item with no expiry
        /// and no callback. NotRemovable priority keeps the cache from dropping these items under
        /// memory pressure, which would otherwise fire the callback early or end the worker loop.
        /// Returns true in every path.
        /// </summary>
        private bool RegisterCacheEntry(int seconds)
        {
            OnCacheRemove = new System.Web.Caching.CacheItemRemovedCallback(CacheItemRemovedCallback);
            // Expires the given number of seconds after now (one second when called from
            // Application_Start); on expiry CacheItemRemovedCallback starts the device loop.
            HttpRuntime.Cache.Insert("eTimeWebService", seconds, null, DateTime.Now.AddSeconds(seconds), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, OnCacheRemove);
            // Sentinel for the device loop: DateTime.MaxValue means no absolute expiry, so the
            // item stays until Application_End removes it, and the loop tests for it before each
            // pass.
            HttpRuntime.Cache.Insert("eTimeWebService1", seconds, null, DateTime.MaxValue, System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, null);

            // The SFTP job is scheduled only when SFTP.dat is in the application base directory;
            // ProcessSFTPData reads the connection details from that same file.
            if (File.Exists(AppDomain.CurrentDomain.BaseDirectory + "SFTP.dat"))
            {
                OnCacheRemoveSFTP = new System.Web.Caching.CacheItemRemovedCallback(CacheItemRemovedCallbackSFTP);
                // Uses the same short trigger as the device job; after the first pass,
                // CacheItemRemovedCallbackSFTP re-inserts this key with a six-hour expiry.
                HttpRuntime.Cache.Insert("eTimeWebServiceSFTP", seconds, null, DateTime.Now.AddSeconds(seconds), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, OnCacheRemoveSFTP);
                HttpRuntime.Cache.Insert("eTimeWebServiceSFTP1", seconds, null, DateTime.MaxValue, System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, null);
            }
            return true;
        }

        /// <summary>
        /// Invoked by the cache when "eTimeWebService" leaves it. It does not re-insert that item;
        /// the thread it starts repeats ProcessDeviceLogs with a 100 ms pause until the sentinel
        /// "eTimeWebService1" is gone. ProcessDeviceLogs ends with its own 5-second sleep, so
        /// passes start a little over 5 seconds apart, plus their processing time. IsBackground
        /// lets the process end without waiting for this thread.
        /// </summary>
        public void CacheItemRemovedCallback(string key, object value, CacheItemRemovedReason reason)
        {
            // Mono calls this inside the cache's lock: the loop runs on a thread of its own.
            new Thread(() => {
            // The sentinel is tested before each pass, so removing it stops the loop only after
            // the pass already running has finished.
            while (HttpRuntime.Cache["eTimeWebService1"] != null)
            {
                // Any exception escaping a pass is swallowed so that one bad pass does not end the
                // loop; ProcessDeviceLogs also catches inside each of its stages.
                try
                {
                    string strWebFolderPath = AppDomain.CurrentDomain.BaseDirectory + "";
                    ProcessDeviceLogs(strWebFolderPath);
                }
                catch (Exception ex)
                {
                }
                // Short pause between passes, added to the 5-second sleep at the end of
                // ProcessDeviceLogs.
                Thread.Sleep(100);
            }
            }) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Runs a single SFTP pass on a background thread and then re-arms its own cache item. SFTP
        /// passes therefore chain one after another instead of looping the way the device thread
        /// does.
        /// </summary>
        public void CacheItemRemovedCallbackSFTP(string key, object value, CacheItemRemovedReason reason)
        {
            new Thread(() => {
            try
            {
                string strWebFolderPath = AppDomain.CurrentDomain.BaseDirectory + "";
                // ProcessSFTPData catches its own failures; this try only guards the thread so
                // that the re-insert below is still reached.
                ProcessSFTPData(strWebFolderPath);
            }
            catch (Exception ex)
            {
            }
            Thread.Sleep(100);
            // The item is re-inserted after the try/catch, so even a failed pass schedules the
            // next one. The six-hour absolute expiry counts from the end of this pass, and passing
            // OnCacheRemoveSFTP again is what keeps the chain going.
            HttpRuntime.Cache.Insert("eTimeWebServiceSFTP", 30, null, DateTime.Now.AddHours(6), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, OnCacheRemoveSFTP);
            }) { IsBackground = true }.Start();
        }

        // Mono's cache can leave its expiry timer stopped; reading a due item removes it and calls its callback.
        protected void Application_BeginRequest(object sender, EventArgs e)
        {
            HttpRuntime.Cache.Get("eTimeWebService");
            HttpRuntime.Cache.Get("eTimeWebServiceSFTP");
        }

        // Handle an application error.
        protected void Application_Error(object sender, System.EventArgs e)
        {

            // A request-validation failure (input ASP.NET rejects as potentially dangerous, such
            // as markup in a form field) is answered by redirecting to the same URL with
            // app_error=Error appended; any other error only has its stack trace stored.
            Exception objError = Server.GetLastError();
            if (objError is System.Web.HttpRequestValidationException)
            {
                string str = this.Context.Request.Url.ToString();

                string pagename = str.Split(new string[] { this.Context.Request.ApplicationPath }, StringSplitOptions.None).Last();
                // ClearError stops ASP.NET from rendering its own error page, so the redirect
                // below is what the client receives.
                Server.ClearError();
                Response.Redirect(this.Context.Request.Url.ToString() + "?app_error=Error");
            }
            else
            {
                ErrorMessage objerrorMessage = new ErrorMessage();
                // global:: selects the ErrorMessage type in the global namespace; without it the
                // name would bind to this class's static string field ErrorMessage. The stack
                // trace goes into that type's static CustomError.
                global::ErrorMessage.CustomError = objError.StackTrace.ToString();
            }
        }

        /// <summary>
        /// Raises the start event at the beginning of each new session.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <code>EventArgs</code> that contains the event data.</param>
        protected void Session_Start(object sender, EventArgs e)
        {


        }

        #endregion

        #region "Section for ProcessSFTPData"
        /// <summary>
        /// Downloads every file from the configured SFTP folder into the local SFTPFiles folder,
        /// imports employees from any CSV whose name contains
        /// "EmployeeReport_Biometric_Page1_Component1", and deletes every local copy. A remote file
        /// is removed only when its import finished with no header or row error, so a file with any
        /// failure is downloaded and tried again on the next pass. Files that are not such a CSV
        /// stay on the server, and all failures are swallowed.
        /// </summary>
        public void ProcessSFTPData(object strWebFolderPath)
        {
            // ErrorFiles is created under the folder passed in; the backslash joins assume
            // Windows-style paths.
            string ErrorDirPath = strWebFolderPath.ToString() + "\\ErrorFiles";
            if (!(Directory.Exists(ErrorDirPath)))
            {
                Directory.CreateDirectory(ErrorDirPath);
            }

            ErrorObj RtnError = new ErrorObj();
            string filepath = "";
            string FilePath = "";
            DirectoryInfo di = new DirectoryInfo(Convert.ToString(strWebFolderPath));
            // Only the top level of the folder is searched, and the exact, case-sensitive name
            // Settings.txt is required. If it is absent, FilePath stays empty and is passed on as
            // the settings source.
            FileInfo[] FilesInDir = di.GetFiles("*.txt");

            // Find the files that match the search pattern
            foreach (FileInfo foundFile in FilesInDir)
            {
                if (foundFile.Name == "Settings.txt")
                {
                    FilePath = foundFile.FullName;
                }
            }
            DirectoryInfo[] DirectoryList;
            if (di.Exists)
            {
                DirectoryList = di.GetDirectories();
                foreach (DirectoryInfo subDir in DirectoryList)
                {
                    if (subDir.Name == "DeviceInfo")
                    {
                        filepath = subDir.FullName;
                    }
                }
            }

            RtnError = new ErrorObj();
            try
            {
                // Downloads land here and the credentials come from SFTP.dat; both sit in the
                // application base directory, not under the strWebFolderPath argument.
                string strWebFolderPath1 = AppDomain.CurrentDomain.BaseDirectory + "SFTPFiles";
                string FilePath1 = AppDomain.CurrentDomain.BaseDirectory + "SFTP.dat";
                string strHost = "";
                string strusername = "";
                string strpassword = "";
                string strsshkeyfingerprint = "";
                string subdirectory = "";
                // SFTP.dat is read as five lines in this order: HostName=, UserName=, Password=,
                // SshHostKeyFingerprint= and subdirectory=. A missing file, or one shorter than
                // five lines (ReadLine returns null past the end, so Replace throws), ends the
                // pass in the outer catch.
                using (StreamReader sr = File.OpenText(FilePath1))
                {
                    sr.BaseStream.Seek(0, SeekOrigin.Begin);
                    strHost = sr.ReadLine();
                    strusername = sr.ReadLine();
                    strpassword = sr.ReadLine();
                    strsshkeyfingerprint = sr.ReadLine();
                    subdirectory = sr.ReadLine().Replace("subdirectory=", "");
                }

                SessionOptions sessionOptions = new SessionOptions();
                sessionOptions.Protocol = Protocol.Sftp;
                // Each prefix is removed wherever it occurs in its line, so "HostName=host1"
                // becomes "host1"; a line written without its prefix is used as it stands.
                sessionOptions.HostName = strHost.Replace("HostName=", "");
                sessionOptions.UserName = strusername.Replace("UserName=", "");
                sessionOptions.Password = strpassword.Replace("Password=", "");
                // WinSCP compares the server's host key with this fingerprint when the session
                // opens and refuses to connect when they differ.
                sessionOptions.SshHostKeyFingerprint = strsshkeyfingerprint.Replace("SshHostKeyFingerprint=", "");
                using (Session session1 = new Session())
                {
                    // A connection or authentication failure throws to the outer catch, and
                    // nothing is downloaded this pass.
                    session1.Open(sessionOptions);

                    if (!(Directory.Exists(strWebFolderPath1)))
                    {
                        Directory.CreateDirectory(strWebFolderPath1);
                    }

                    // Failures during transfer or import are swallowed here so that session1.Close
                    // below still runs.
                    try
                    {
                        TransferOptions transferOptions = new TransferOptions();
                        transferOptions.TransferMode = TransferMode.Binary;

                        string DirPath = "";
                        if (subdirectory != "")
                        {
                            DirPath = "/" + subdirectory + "/*";
                        }
                        else
                        {
                            DirPath = "/*";
                        }

                        // The third argument, false, leaves the remote files in place; removal
                        // happens one file at a time further down. Check() throws if any transfer
                        // failed, which skips the whole import loop for this pass.
                        TransferOperationResult removalOperationResult = session1.GetFiles(DirPath, strWebFolderPath1 + "\\", false, transferOptions);
                        removalOperationResult.Check();
                        MasterSettings Objmaster = new MasterSettings();
                        // Master settings are loaded once per pass; GetEmployeevalueFromCSVFile
                        // uses them to decide whether alphanumeric employee codes are accepted.
                        ServiceManagement.GetMasterSettingsDetails1(ref Objmaster, ref RtnError, FilePath, Application["GlobalPageRequestURL"].ToString(), false);

                        foreach (TransferEventArgs transferevent in removalOperationResult.Transfers)
                        {
                            // The remote path is kept unchanged for RemoveFile. FileName1 drops
                            // "subdirectory/", so
                            // "/HR/EmployeeReport_Biometric_Page1_Component1.csv" becomes
                            // "/EmployeeReport_Biometric_Page1_Component1.csv".
                            string remoteFFileName = Convert.ToString(transferevent.FileName);
                            string FileName1 = Convert.ToString(transferevent.FileName);

                            if (subdirectory != "")
                            {
                                FileName1 = FileName1.Replace(subdirectory + "/", "");
                            }

                            // A remote name that cannot be mapped to a file directly inside the
                            // download folder is skipped, with neither import nor remote removal.
                            string localFilePath = GetLocalSFTPFilePath(strWebFolderPath1, FileName1);
                            if (localFilePath == null)
                            {
                                continue;
                            }

                            // The test is case-sensitive and can match anywhere in the name; a
                            // file that does not match is only deleted locally.
                            if (FileName1.Contains("EmployeeReport_Biometric_Page1_Component1"))
                            {
                                RtnError = new ErrorObj();
                                int i = 0;

                                //*** FILE EXTANSION VALIDATION ***
                                string outPutFilePath = localFilePath;
                                string Extension = Path.GetExtension(outPutFilePath);
                                // The extension test is exact and case-sensitive, so a file ending
                                // in ".CSV" is deleted locally without import and stays on the
                                // server.
                                if (Extension == ".csv")
                                {
                                    //try to Import the Employee from SFTP
                                    try
                                    {
                                        // Set when any data row fails. RtnError is reset for every
                                        // line, so after the loop it reflects only the header
                                        // check or the last line; this flag carries the failures
                                        // of earlier rows.
                                        bool hasRowError = false;
                                        string[] lines = File.ReadAllLines(outPutFilePath);
                                        foreach (string SingleLine in lines)
                                        {
                                            RtnError = new ErrorObj();
                                            RtnError.Message = "";
                                            Employee objemployee = new Employee();

                                            // Each physical line is parsed on its own, honouring
                                            // quoted fields such as "Sales, North". Because
                                            // ReadAllLines splits the file first, a quoted field
                                            // cannot span lines. The while loop keeps the last
                                            // record read, and an empty line leaves line as an
                                            // empty array.
                                            Microsoft.VisualBasic.FileIO.TextFieldParser tf = new Microsoft.VisualBasic.FileIO.TextFieldParser(new System.IO.StringReader(SingleLine));
                                            tf.HasFieldsEnclosedInQuotes = true;
                                            tf.SetDelimiters(",");
                                            string[] line = new string[0];
                                            while (!tf.EndOfData)
                                            {
                                                line = tf.ReadFields();
                                            }
                                            tf.Close();

                                            string[] FileLine = line;

                                            //CHECK THERE IS A HEADER IN THE FILE OR NOT
                                            if (i == 0)
                                            {
                                                // A header mismatch deletes the local file and stops
                                                // reading. RtnError still holds the message
                                                // afterwards, so the remote file is not removed. The
                                                // second File.Delete after the loop does not fail,
                                                // because File.Delete ignores a missing file.
                                                CheckHeader(FileLine, ref RtnError);
                                                if (RtnError.Message != "")
                                                {
                                                    File.Delete(localFilePath);
                                                    break;
                                                }
                                            }
                                            else
                                            {
                                                // The blank-line test comes first so that
                                                // FileLine[0] is never read for an empty line, whose
                                                // field array is empty. Rows with an empty first
                                                // field are skipped too and count as neither success
                                                // nor failure.
                                                if ((Strings.Trim(SingleLine) != "" && FileLine[0] != ""))
                                                {
                                                    // A row with fewer than eleven fields throws inside
                                                    // GetEmployeevalueFromCSVFile and lands in the catch
                                                    // below: the local file is deleted and the remote
                                                    // file stays for the next pass.
                                                    GetEmployeevalueFromCSVFile(FileLine, ref objemployee, Objmaster, ref RtnError);
                                                    if (Convert.ToString(RtnError.Message) == "")
                                                    {
                                                        // Only rows that parsed without a message are
                                                        // imported; a parse or import message marks the
                                                        // whole file as failed.
                                                        ServiceManagement.ImportEmployee(ref objemployee, ref RtnError, FilePath, Application["GlobalPageRequestURL"].ToString());
                                                    }
                                                    if (Convert.ToString(RtnError.Message) != "")
                                                    {
                                                        hasRowError = true;
                                                    }
                                                }

                                            }

                                            i = i + 1;
                                        }
                                        // The local copy is removed after a complete read,
                                        // whatever the outcome of the rows.
                                        File.Delete(localFilePath);
                                        if (RtnError.Message == "" && !hasRowError)
                                        {
                                            // Removing the remote file only on full success is
                                            // what makes a failed file reappear in the next
                                            // download.
                                            session1.RemoveFile(remoteFFileName);
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // Any exception while reading or importing discards the
                                        // local copy and leaves the remote file for a retry.
                                        File.Delete(localFilePath);
                                    }
                                }
                                else
                                {
                                    File.Delete(localFilePath);
                                }
                            }
                            else
                            {
                                File.Delete(localFilePath);
                            }
                        }
                    }
                    catch (Exception ex)
                    {

                    }
                    //Disconnect, clean up

                    session1.Close();
                }
            }
            catch (Exception ex)
            {

            }

            di = null;
            FilesInDir = null;
        }

        /// <summary>
        /// Maps a remote name to a path directly inside localFolder, or returns null.
        /// Path.GetFileName drops remote directories, and GetFullPath normalises the combined path
        /// before two checks: it must be longer than the folder path and begin with it. Example:
        /// folder "C:\app\SFTPFiles" and remote "/HR/a.csv" give "C:\app\SFTPFiles\a.csv". A remote
        /// name ending in "/" gives an empty file name, a path equal to the folder, and null; ".."
        /// resolves to the parent folder and also gives null.
        /// </summary>
        private static string GetLocalSFTPFilePath(string localFolder, string remoteFileName)
        {
            // The trailing separator makes the prefix test exact, so "C:\app\SFTPFiles2\x" does
            // not pass as being inside "C:\app\SFTPFiles".
            string folderPath = Path.GetFullPath(localFolder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string localPath = Path.GetFullPath(Path.Combine(folderPath, Path.GetFileName(remoteFileName)));
            // Case is ignored to match how Windows compares file paths.
            if (localPath.Length <= folderPath.Length || !localPath.StartsWith(folderPath, StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }
            return localPath;
        }
        #endregion

        #region "Section for LoadVerificationMode"
        /// <summary>
        /// Replaces the static dictionary with an empty one, then lets the service fill it from the
        /// given settings source; the stages that follow read the new instance.
        /// </summary>
        private void LoadVerificationMode(string sSource)
        {
            dictVerifyMode = new Dictionary<string, string>();
            ServiceManagement.GetVerificationMode(ref dictVerifyMode, sSource, Application["GlobalPageRequestURL"].ToString());
        }
        #endregion

        #region "Section for ProcessDeviceLogs"
        /// <summary>
        /// Performs one pass over everything queued by devices, in a fixed order: settings reload,
        /// device transaction logs, user and biometric operations, attendance photos, FTP export,
        /// absentee SMS, then the JSON transaction and user queues. Each stage has its own
        /// try/catch, so an exception ends only that stage, and rows not yet deleted are met again
        /// on the next pass. Each queued row's device is looked up by serial number; rows from
        /// unknown devices, or from devices failing activation, are deleted unprocessed.
        /// </summary>
        public void ProcessDeviceLogs(object strWebFolderPath)
        {

            // Created so that the handlers, which receive this path as DirPath, have an ErrorFiles
            // folder to refer to.
            string ErrorDirPath = strWebFolderPath.ToString() + "\\ErrorFiles";
            if (!(Directory.Exists(ErrorDirPath)))
            {
                Directory.CreateDirectory(ErrorDirPath);
            }

            ErrorObj RtnError = new ErrorObj();
            string filepath = "";
            string FilePath = "";
            DirectoryInfo di = new DirectoryInfo(Convert.ToString(strWebFolderPath));
            FileInfo[] FilesInDir = di.GetFiles("*.txt");

            // Find the files that match the search pattern
            foreach (FileInfo foundFile in FilesInDir)
            {
                // The last exact, case-sensitive match wins; with no Settings.txt, the empty
                // FilePath is passed on as the settings source.
                if (foundFile.Name == "Settings.txt")
                {
                    FilePath = foundFile.FullName;
                }
            }
            DirectoryInfo[] DirectoryList;
            if (di.Exists)
            {
                DirectoryList = di.GetDirectories();
                foreach (DirectoryInfo subDir in DirectoryList)
                {
                    if (subDir.Name == "DeviceInfo")
                    {
                        filepath = subDir.FullName;
                    }
                }
            }

            // These four loads must run before the stages below, which read the static fields they
            // set. The parallel-database details are read in the log stages, the FTP settings in
            // the export, the SMS settings in the absentee stage, and the verification-mode
            // dictionary in the JSON log stage. If one of the first three throws, its field keeps
            // the previous pass's value; LoadVerificationMode has no catch, so a failure there
            // ends the whole pass in the caller's catch.
            GetParallelDatabaseExportDetails(FilePath);
            GetFTPFormatSettings(FilePath);
            GetSMSDetails(FilePath);
            LoadVerificationMode(FilePath);

            RtnError = new ErrorObj();
            // Shared by every row of this stage and passed by reference into
            // AddMonthwiseDeviceLogs, which sets it true on success or on duplicate-key errors and
            // false on other errors. It is read right after that call to decide whether to move
            // the device's transaction stamp.
            bool isDirty = false;
            try
            {

                DataSet deviceData = new DataSet();
                // Each row carries a name of the form a_b_c: part 1 (b) is the stamp to store for
                // the device and part 2 (c) is the serial number, so "x_42_SN7" gives stamp "42"
                // and serial "SN7". A name with fewer than three parts throws
                // IndexOutOfRangeException, ending this stage for the pass with that row still
                // queued.
                ServiceManagement.GetDeviceTransactionDump(ref deviceData, FilePath, Application["GlobalPageRequestURL"].ToString());
                for (int i = 0; i < deviceData.Tables[0].Rows.Count; i++)
                {
                    string strDeviceDetails = Convert.ToString(deviceData.Tables[0].Rows[i]["DeviceTransactionName"]);
                    string strDeviceTransactionData = Convert.ToString(deviceData.Tables[0].Rows[i]["DeviceTransactionData"]);

                    string[] arrDeviceDBName = (strDeviceDetails).Split('_');

                    string SerialNo1 = arrDeviceDBName[1].ToString();
                    bool IsErrorOccured = false;
                    RtnError = new ErrorObj();
                    int DeviceId = 0;
                    int MasterId = 0;
                    string FaceDeviceType = "";
                    string ValidActivatedDevice_N = "";
                    bool ValidActivatedDevice = false;

                    // CheckDeviceExists returns false for an unknown serial number or a lookup
                    // error; otherwise it reports activation through ValidActivatedDevice. Both a
                    // false result and an invalid activation delete the row without storing its
                    // logs.
                    if (CheckDeviceExists(arrDeviceDBName[2].ToString(), ref DeviceId, FilePath, ErrorDirPath, ref MasterId, ref FaceDeviceType, ref ValidActivatedDevice))
                    {
                        if (ValidActivatedDevice)
                        {
                            ValidActivatedDevice_N = "Valid";
                            // The row is deleted only when AddMonthwiseDeviceLogs returns true,
                            // which includes duplicate-key errors and photo-upload payloads; any
                            // other failure leaves the row for the next pass.
                            if (AddMonthwiseDeviceLogs(DeviceId, strDeviceTransactionData, ref isDirty, ref IsErrorOccured, arrDeviceDBName[2].ToString(), FilePath, ErrorDirPath, MasterId))
                            {
                                // The transaction stamp is updated before the row is deleted, and
                                // a failed update is ignored.
                                if (isDirty)
                                {
                                    //Call the function to modify the Device Transaction_Stamp
                                    if (!(UpdateDeviceTransactionStamp(arrDeviceDBName[2].ToString(), SerialNo1, FilePath)))
                                    {
                                    }
                                }
                                ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                        }
                        else
                        {
                            ValidActivatedDevice_N = "W-Error";
                            ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        try
                        {
                            // The status text, "Valid" or "W-Error", is written for every known
                            // device; a failure here is swallowed so the remaining rows are still
                            // handled.
                            ServiceManagement.UpdateDeviceValidActivationStaus(arrDeviceDBName[2].ToString(), ValidActivatedDevice_N, FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        catch (Exception ex)
                        {

                        }
                    }
                    else
                    {
                        ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                    }
                }
                deviceData.Dispose();
                deviceData = null;
            }
            catch (Exception ex) { }

            try
            {

                DataSet userData = new DataSet();
                // User rows use the same a_b_c naming: b is stored as the operation stamp and c is
                // the serial number.
                ServiceManagement.GetDeviceUserDump(ref userData, FilePath, Application["GlobalPageRequestURL"].ToString());
                for (int i = 0; i < userData.Tables[0].Rows.Count; i++)
                {
                    string strDeviceUserName = Convert.ToString(userData.Tables[0].Rows[i]["DeviceUserName"]);
                    string strDeviceUserData = Convert.ToString(userData.Tables[0].Rows[i]["DeviceUserData"]);

                    string[] arrDeviceDBName = (strDeviceUserName).Split('_');

                    string SerialNo1 = arrDeviceDBName[1].ToString();


                    int DeviceId = 0;
                    int MasterId = 0;
                    string FaceDeviceType = "";
                    string ValidActivatedDevice_N = "";
                    bool ValidActivatedDevice = false;

                    if (CheckDeviceExists(arrDeviceDBName[2].ToString(), ref DeviceId, FilePath, ErrorDirPath, ref MasterId, ref FaceDeviceType, ref ValidActivatedDevice))
                    {
                        if (ValidActivatedDevice)
                        {
                            ValidActivatedDevice_N = "Valid";

                            // Operation-log lines are recorded first and the result is ignored, so
                            // a failure there neither keeps the row nor stops ExecuteOperation.
                            if (!(AddDeviceOperationLogs(strDeviceUserData, arrDeviceDBName[2].ToString(), FilePath, ErrorDirPath)))
                            {
                            }

                            // The row is deleted only when every line of the payload was handled.
                            // Otherwise the whole payload, including lines already saved, is
                            // processed again on the next pass.
                            if (ExecuteOperation(arrDeviceDBName[2].ToString(), strDeviceUserData, FilePath, ErrorDirPath, Convert.ToString(DeviceId), Convert.ToString(MasterId), FaceDeviceType))
                            {
                                ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                            RtnError = new ErrorObj();
                            // The operation stamp is updated whether or not ExecuteOperation
                            // succeeded, and its result is ignored.
                            if (UpdateDeviceOpStamp(arrDeviceDBName[2].ToString(), SerialNo1, FilePath))
                            { }
                        }
                        else
                        {
                            ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            ValidActivatedDevice_N = "W-Error";
                        }
                        try
                        {
                            ServiceManagement.UpdateDeviceValidActivationStaus(arrDeviceDBName[2].ToString(), ValidActivatedDevice_N, FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        catch (Exception ex)
                        {

                        }
                    }
                    else
                    {
                        ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                    }
                }
                userData.Dispose();
                userData = null;
            }
            catch (Exception ex) { }
            try
            {

                DataSet photoData = new DataSet();
                ServiceManagement.GetAttendancePhotoDump(ref photoData, FilePath, Application["GlobalPageRequestURL"].ToString());
                for (int i = 0; i < photoData.Tables[0].Rows.Count; i++)
                {
                    string strAttendancePhotoName = Convert.ToString(photoData.Tables[0].Rows[i]["AttendancePhotoName"]);
                    // The photo column must hold bytes; a DBNull value fails this cast and ends
                    // the stage. The bytes are decoded as ASCII to read the text header lines, and
                    // are also passed whole so the image can be cut from their end.
                    byte[] photodataobj = (byte[])photoData.Tables[0].Rows[i]["AttendancePhotoData"];
                    string strAttendancePhotoData = System.Text.Encoding.ASCII.GetString(photodataobj);

                    string[] arrDeviceDBName = (strAttendancePhotoName).Split('_');

                    // The first part loses "photostamp" after lower-casing, so "PhotoStamp123_SN7"
                    // gives stamp "123" and serial "SN7"; any letters left in the stamp are
                    // lower-cased as well.
                    string StampDateTime = arrDeviceDBName[0].ToString().ToLower().Replace("photostamp", "");


                    int DeviceId = 0;
                    int MasterId = 0;
                    string FaceDeviceType = "";
                    string ValidActivatedDevice_N = "";
                    bool ValidActivatedDevice = false;

                    if (CheckDeviceExists(arrDeviceDBName[1].ToString(), ref DeviceId, FilePath, ErrorDirPath, ref MasterId, ref FaceDeviceType, ref ValidActivatedDevice))
                    {
                        if (ValidActivatedDevice)
                        {
                            ValidActivatedDevice_N = "Valid";
                            // The row is deleted only when AddAttendancePhoto returns true; the
                            // photo stamp below is updated either way.
                            if (AddAttendancePhoto(arrDeviceDBName[1].ToString(), strAttendancePhotoData, FilePath, ErrorDirPath, photodataobj, DeviceId))
                            {

                                ServiceManagement.DeleteAttendancePhoto(Convert.ToInt32(photoData.Tables[0].Rows[i]["AttendancePhotoId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                            RtnError = new ErrorObj();
                            if (UpdateDeviceAttendancePhotoStamp(arrDeviceDBName[1].ToString(), StampDateTime, FilePath))
                            { }
                        }
                        else
                        {
                            ValidActivatedDevice_N = "W-Error";
                            ServiceManagement.DeleteAttendancePhoto(Convert.ToInt32(photoData.Tables[0].Rows[i]["AttendancePhotoId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        try
                        {
                            ServiceManagement.UpdateDeviceValidActivationStaus(arrDeviceDBName[1].ToString(), ValidActivatedDevice_N, FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        catch (Exception ex)
                        {

                        }

                    }
                    else
                    {
                        ServiceManagement.DeleteAttendancePhoto(Convert.ToInt32(photoData.Tables[0].Rows[i]["AttendancePhotoId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                    }

                }
                photoData.Dispose();
                photoData = null;
            }
            catch (Exception ex) { }

            //UPLOAD DATA TO FTP SERVER
            bool isPreCheck = false;

            try
            {


                // isPreCheck is false at this point, so the export runs whenever EnableFTPSettings
                // is "1". If the FTP settings were never loaded, the null reference lands in this
                // stage's catch and the pass moves on to the SMS stage.
                if ((!isPreCheck) && (oFTPFormatSettings.EnableFTPSettings).ToString() == "1")
                {
                    string strLastRunTime = "";
                    strLastRunTime = oFTPFormatSettings.LastRunTime;
                    // Any "1900" in the stored last-run text is replaced by the current year,
                    // leaving day and month as they were, before the next run time is computed.
                    if (strLastRunTime.Contains("1900"))
                    {
                        strLastRunTime = strLastRunTime.Replace("1900", Convert.ToString(DateTime.Now.Year));
                    }

                    // The next run is the day after the last run, at DailyRunTime's hour and
                    // minute. With the last run on day D and a daily time of 09:30, the export
                    // becomes due once the clock passes 09:30 on day D+1.
                    DateTime NextFtpRunTime = Convert.ToDateTime(strLastRunTime).AddDays(1);
                    string strNextFtpRunTime = NextFtpRunTime.ToString("yyyy-MM-dd");
                    DateTime FtpRunTime = Convert.ToDateTime(oFTPFormatSettings.DailyRunTime);
                    string NextFtpRunTime1 = strNextFtpRunTime + " " + FtpRunTime.ToString("HH") + ":" + FtpRunTime.ToString("mm");

                    if (DateTime.Compare(DateTime.Now, Convert.ToDateTime(NextFtpRunTime1)) > 0)
                    {
                        // "Custom" exports every day from the last run date to today using the
                        // configured field layout; any other report type exports only today, in a
                        // fixed-width layout.
                        if (oFTPFormatSettings.FTPReportType == "Custom")
                        {
                            //upload logs between date
                            string fromdate = Convert.ToDateTime(strLastRunTime).ToString("yyyy-MM-dd");
                            string todate = DateTime.Now.ToString("yyyy-MM-dd");

                            DataView dvemployeedevicelogs = new DataView();
                            ErrorObj objerror = new ErrorObj();
                            DataView dvdevice = new DataView();
                            string filter = "";
                            filter = " Logdate>=#" + fromdate + " 00:00# and Logdate<=#" + todate + " 23:59:59#";
                            ServiceManagement.GetEmployeeLogsForCustomExport(ref dvdevice, "", filter, ref objerror, fromdate, todate, FilePath, Application["GlobalPageRequestURL"].ToString());
                            // Files are written only when the query returned rows; otherwise
                            // neither the uploads nor the settings update below happen.
                            if (RtnError.Message == "" && dvdevice.Count > 0)
                            {
                                isPreCheck = true;
                                // One file per calendar day, inclusive at both ends: a last run
                                // two days ago gives three iterations, for two days ago, yesterday
                                // and today.
                                for (DateTime startDate = Convert.ToDateTime(fromdate); startDate.Date <= Convert.ToDateTime(todate).Date; startDate = startDate.AddDays(1))
                                {


                                    // A fresh copy of the table is filtered for each day; DataView
                                    // filter expressions put date literals between # signs.
                                    DataTable dttable = dvdevice.ToTable();
                                    filter = " Logdate>=#" + startDate.ToString("yyyy-MM-dd 00:00") + "# and Logdate<=#" + startDate.ToString("yyyy-MM-dd 23:59") + "# ";
                                    DataView dv = new DataView(dttable, filter, "", DataViewRowState.CurrentRows);
                                    if (dv.Count > 0)
                                    {
                                        int j = 0;
                                        StringBuilder objsb = new StringBuilder();
                                        string strSourceFileName = "";

                                        // The name is the trimmed prefix, then the day formatted
                                        // with the FileName pattern, then "." and the extension,
                                        // in the application folder. Prefix "ATT", pattern
                                        // "ddMMyyyy" and extension "txt" give "ATT", the
                                        // eight-digit day and ".txt". The same FileName value also
                                        // names the duplicate log that CheckDuplicateValue reads.
                                        strSourceFileName = AppDomain.CurrentDomain.BaseDirectory + "\\" + Strings.Trim(oFTPFormatSettings.PrefixFileName) + startDate.ToString(oFTPFormatSettings.FileName) + "." + oFTPFormatSettings.FileExtenstion;

                                        while (dv.Count > j)
                                        {

                                            string SerialNumber = "";
                                            // Missing columns are tolerated only for serial number
                                            // and device name; the columns read after these must
                                            // exist, or the stage ends.
                                            try
                                            {
                                                SerialNumber = Convert.ToString(dv[j]["SerialNumber"]);
                                            }
                                            catch (Exception ex)
                                            {

                                            }
                                            string DeviceFName = "";
                                            try
                                            {
                                                DeviceFName = Convert.ToString(dv[j]["DeviceFName"]);
                                            }
                                            catch (Exception ex)
                                            {

                                            }
                                            string EmployeeCode = Convert.ToString(dv[j]["UserId"]);
                                            string EmployeeCodeinDevice = Convert.ToString(dv[j]["EmployeeCode"]);
                                            string PunchDateTime = Convert.ToString(dv[j]["LogDate"]);
                                            string Direction = Convert.ToString(dv[j]["Direction"]);
                                            string DeviceDirection = "";

                                            // "in" and "out" become "0" and "1", with matching
                                            // device directions. Any other value is treated as
                                            // alternating in/out and gets "0", which leaves
                                            // CreateFormat to choose from the employee's previous
                                            // punch.
                                            if (Direction == "in") { Direction = Convert.ToString(0); DeviceDirection = "in"; }
                                            else if (Direction == "out") { Direction = Convert.ToString(1); DeviceDirection = "out"; }
                                            else { DeviceDirection = "altinout"; Direction = "0"; }
                                            string LogFormat = "";
                                            string FieldSeperator = oFTPFormatSettings.FieldSeperator;
                                            string CommaSpaceorFieldSeperator = "";
                                            // An unrecognised separator name behaves like "None"
                                            // and joins fields with nothing.
                                            if (FieldSeperator == "Comma")
                                                CommaSpaceorFieldSeperator = ",";
                                            else if (FieldSeperator == "Space")
                                                CommaSpaceorFieldSeperator = " ";
                                            else if (FieldSeperator == "Tab")
                                                CommaSpaceorFieldSeperator = "\t";
                                            else if (FieldSeperator == "None")
                                                CommaSpaceorFieldSeperator = "";
                                            // Eight fixed field slots are appended in order. Each
                                            // call adds the formatted value plus the separator, or
                                            // nothing when the slot's name is not one CreateFormat
                                            // knows. Note the argument order: UserId goes into the
                                            // parameter named EmployeeCodeinDevice, and the
                                            // EmployeeCode column into the one named EmployeeCode.
                                            CreateFormat(oFTPFormatSettings.Field_1_Name, oFTPFormatSettings.Field_1_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_2_Name, oFTPFormatSettings.Field_2_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_3_Name, oFTPFormatSettings.Field_3_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_4_Name, oFTPFormatSettings.Field_4_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_5_Name, oFTPFormatSettings.Field_5_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_6_Name, oFTPFormatSettings.Field_6_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_7_Name, oFTPFormatSettings.Field_7_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            CreateFormat(oFTPFormatSettings.Field_8_Name, oFTPFormatSettings.Field_8_Format, oFTPFormatSettings.Out_Dir_txtbox_Value, SerialNumber, DeviceFName, EmployeeCode, EmployeeCodeinDevice, PunchDateTime, Direction, DeviceDirection, ref LogFormat, FilePath, Application["GlobalPageRequestURL"].ToString());
                                            // Lines already present in the duplicate log are left
                                            // out of the file.
                                            if (!CheckDuplicateValue(LogFormat, oFTPFormatSettings.FileName))
                                            {
                                                string between = LogFormat;
                                                // TrimEnd removes every trailing separator, so
                                                // "12,A,," becomes "12,A": empty trailing fields
                                                // disappear as well.
                                                LogFormat = between.TrimEnd(Microsoft.VisualBasic.CompilerServices.Conversions.ToChar(CommaSpaceorFieldSeperator));

                                                // Lines are joined by newlines, with none before the
                                                // first row of the day.
                                                if (j == 0)
                                                {
                                                    objsb.Append(LogFormat);
                                                }
                                                else
                                                {
                                                    objsb.AppendLine();
                                                    objsb.Append(LogFormat);
                                                }

                                            }


                                            j++;
                                        }

                                        // One upload per day that has rows. An exception from the
                                        // upload ends the whole export for this pass, so later
                                        // days and the settings update are skipped.
                                        UploadAttLogsFileOnFTPServer(strSourceFileName, Convert.ToString(objsb));
                                    }
                                }

                                objerror = new ErrorObj();
                                // Called once, after all days are written.
                                ServiceManagement.UpdateFTPUploadSettings(ref objerror, FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                            dvemployeedevicelogs.Dispose();
                            dvdevice.Dispose();
                            dvemployeedevicelogs = null;
                            dvdevice = null;
                            isPreCheck = false;
                        }
                        else
                        {
                            // A missing or unparseable mobile device id leaves MobileDeviceId at
                            // 0, which only changes the filter below.
                            int MobileDeviceId = 0;
                            try
                            {
                                //Get the Mobile Device Id
                                string DeviceId1 = Convert.ToString(MobileDeviceId);
                                ServiceManagement.GetMobileDeviceId(ref DeviceId1, FilePath, Application["GlobalPageRequestURL"].ToString());
                                MobileDeviceId = Convert.ToInt32(DeviceId1);
                            }
                            catch (Exception ex)
                            {
                            }
                            //upload logs between date
                            string fromdate = Convert.ToString(DateTime.Now.ToString("yyyy-MM-dd"));
                            string todate = Convert.ToString(DateTime.Now.ToString("yyyy-MM-dd"));

                            DataView dvemployeedevicelogs = new DataView();
                            ErrorObj objerror = new ErrorObj();
                            DataView dvdevice = new DataView();
                            string filter = "";
                            // Device 1 is always excluded from this export, and so is the mobile
                            // device when its id is known: id 5 gives "DeviceId not in(1,5)".
                            if (MobileDeviceId > 0)
                            {
                                filter = " Logdate>=#" + fromdate + " 00:00# and Logdate<=#" + todate + " 23:59:59# and DeviceId not in(1," + Convert.ToString(MobileDeviceId) + ") ";
                            }
                            else
                            {
                                filter = " Logdate>=#" + fromdate + " 00:00# and Logdate<=#" + todate + " 23:59:59# and DeviceId <> 1 ";
                            }
                            ServiceManagement.GetEmployeeLogsForCustomExport(ref dvdevice, "", filter, ref objerror, fromdate, todate, FilePath, Application["GlobalPageRequestURL"].ToString());
                            if (RtnError.Message == "" && dvdevice.Count > 0)
                            {
                                isPreCheck = true;
                                for (DateTime startDate = Convert.ToDateTime(fromdate); startDate.Date <= Convert.ToDateTime(todate).Date; startDate = startDate.AddDays(1))
                                {


                                    DataTable dttable = dvdevice.ToTable();
                                    filter = " Logdate>=#" + startDate.ToString("yyyy-MM-dd 00:00") + "# and Logdate<=#" + startDate.ToString("yyyy-MM-dd 23:59") + "# ";
                                    DataView dv = new DataView(dttable, filter, "", DataViewRowState.CurrentRows);
                                    if (dv.Count > 0)
                                    {
                                        int j = 0;
                                        StringBuilder objsb = new StringBuilder();
                                        // The file is named "MUMBAI_" + ddMMyyyy + ".csv" in the
                                        // application folder; the configured prefix, pattern and
                                        // extension play no part in this branch.
                                        string strSourceFileName = AppDomain.CurrentDomain.BaseDirectory + "\\MUMBAI_" + startDate.ToString("ddMMyyyy") + ".csv";

                                        while (dv.Count > j)
                                        {
                                            string SerialNumber = "";
                                            try
                                            {
                                                SerialNumber = Convert.ToString(dv[j]["SerialNumber"]);
                                            }
                                            catch (Exception ex)
                                            {

                                            }
                                            string DeviceFName = "";
                                            try
                                            {
                                                DeviceFName = Convert.ToString(dv[j]["DeviceFName"]);
                                            }
                                            catch (Exception ex)
                                            {

                                            }
                                            string EmployeeCode = Convert.ToString(dv[j]["UserId"]);
                                            string EmployeeCodeinDevice = Convert.ToString(dv[j]["EmployeeCode"]);
                                            string PunchDateTime = Convert.ToString(dv[j]["LogDate"]);
                                            string DeviceSName = Convert.ToString(dv[j]["DeviceSName"]);

                                            int DeviceSName_I = 0;
                                            string EmployeeCodeinDevice_1 = EmployeeCode;

                                            // Codes shorter than eight characters are left-padded
                                            // with zeros, so "123" becomes "00000123"; longer
                                            // codes are used as they are.
                                            if (EmployeeCode.Length < 8)
                                                EmployeeCodeinDevice_1 = EmployeeCode.PadLeft(8, '0');

                                            try
                                            {
                                                // The short name is padded to four digits only when
                                                // it parses as an integer: "007" parses to 7, which
                                                // has one digit, so the name becomes "0007". A
                                                // non-numeric name throws and is left unchanged.
                                                DeviceSName_I = Convert.ToInt32(DeviceSName);

                                                if (DeviceSName_I.ToString().Length < 4)
                                                    DeviceSName = DeviceSName.PadLeft(4, '0');
                                            }

                                            catch (Exception ex)
                                            {
                                            }

                                            string Direction = Convert.ToString(dv[j]["Direction"]);

                                            // Only "in" and "out" punches are written, as P10 and
                                            // P20; others are skipped.
                                            if (Direction == "in") { Direction = "P10"; }
                                            else if (Direction == "out") { Direction = "P20"; }
                                            else { Direction = "altinout"; }

                                            string LogFormat = "";
                                            if (Direction != "altinout")
                                            {
                                                // Fixed-width record: direction code, 4-character
                                                // device name, punch date yyyyMMdd and time HHmmss,
                                                // the current date and time in the same formats,
                                                // then the padded code twice. An "in" punch on
                                                // device "7" by user "123" at 08:05:09 gives "P10",
                                                // "0007", the punch date, "080509", the current date
                                                // and time, "00000123", "00000123": 51 characters
                                                // when the code fits in eight.
                                                LogFormat = LogFormat + Direction;
                                                LogFormat = LogFormat + DeviceSName;
                                                LogFormat = LogFormat + Convert.ToDateTime(PunchDateTime).ToString("yyyyMMdd");
                                                LogFormat = LogFormat + Convert.ToDateTime(PunchDateTime).ToString("HHmmss");
                                                LogFormat = LogFormat + DateTime.Now.ToString("yyyyMMdd");
                                                LogFormat = LogFormat + DateTime.Now.ToString("HHmmss");
                                                LogFormat = LogFormat + EmployeeCodeinDevice_1;
                                                LogFormat = LogFormat + EmployeeCodeinDevice_1;

                                                if (!CheckDuplicateValue(LogFormat, oFTPFormatSettings.FileName))
                                                {

                                                    if (j == 0)
                                                    {
                                                        objsb.Append(LogFormat);
                                                    }
                                                    else
                                                    {
                                                        objsb.AppendLine();
                                                        objsb.Append(LogFormat);
                                                    }
                                                }

                                            }

                                            j++;
                                        }

                                        // Writes and sends the day's file; an exception here is
                                        // caught by the stage's catch, as in the Custom branch.
                                        UploadAttLogsFileOnFTPServer(strSourceFileName, Convert.ToString(objsb));
                                    }
                                    dv.Dispose();
                                    dv = null;
                                }

                                objerror = new ErrorObj();
                                ServiceManagement.UpdateFTPUploadSettings(ref objerror, FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                            isPreCheck = false;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                isPreCheck = false;

            }


            //SEND ABSENCE SMS
            try
            {
                // Absentee SMS is due only once the day after the last run date has begun, and
                // only while the time of day lies between the configured begin and end times. With
                // the last run on day D and a window of 10:00–11:00, passes from day D+1 onward
                // that fall between 10:00 and 11:00 trigger it.
                if (oSMSAlertDetails.SMSForAbsentees)
                {
                    string strLastRunDate = Convert.ToDateTime(oSMSAlertDetails.LastRunDate).ToString("yyyy-MM-dd");
                    string AbsentTimeBegining = Convert.ToDateTime(oSMSAlertDetails.AbsentBeginTime).ToString("HH:mm");
                    string AbsentEndTime = Convert.ToDateTime(oSMSAlertDetails.AbsentEndTime).ToString("HH:mm");
                    DateTime objAbsentTimeBegining = Convert.ToDateTime(AbsentTimeBegining);
                    DateTime objAbsentEndTime = Convert.ToDateTime(AbsentEndTime);
                    DateTime NextDateShould = Convert.ToDateTime(Convert.ToDateTime(strLastRunDate).AddDays(1).ToString("yyyy-MM-dd"));
                    if (DateTime.Compare(DateTime.Now, NextDateShould) > 0)
                    {
                        if (DateTime.Now.TimeOfDay >= objAbsentTimeBegining.TimeOfDay)
                        {
                            if (DateTime.Now.TimeOfDay <= objAbsentEndTime.TimeOfDay)
                            {
                                DateTime fromdate = Convert.ToDateTime(NextDateShould.ToString("yyyy-MM-dd"));
                                DateTime todate = Convert.ToDateTime(DateTime.Now.ToString("yyyy-MM-dd"));

                                // Attendance is recalculated for all employees from the first day
                                // after the last run through today, before SMS is sent for the
                                // same range.
                                ServiceManagement.CalculateAttendanceProcess(fromdate, todate, "EmployeeId>0", FilePath, Application["GlobalPageRequestURL"].ToString());
                                RtnError = new ErrorObj();
                                ServiceManagement.SendAbsenteeSMS(ref RtnError, ref oSMSAlertDetails, FilePath, Application["GlobalPageRequestURL"].ToString(), NextDateShould.ToString("yyyy-MM-dd"), DateTime.Now.ToString("yyyy-MM-dd"));

                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {


            }

            try
            {
                DataSet deviceData = new DataSet();
                // JSON payload rows: part 1 of the name is the serial number, and the data is a
                // JSON list of log records.
                ServiceManagement.GetMUAIDeviceTransactionDump(ref deviceData, FilePath, Application["GlobalPageRequestURL"].ToString());
                for (int i = 0; i < deviceData.Tables[0].Rows.Count; i++)
                {
                    string strDeviceDetails = Convert.ToString(deviceData.Tables[0].Rows[i]["DeviceTransactionName"]);
                    string strDeviceTransactionData = Convert.ToString(deviceData.Tables[0].Rows[i]["DeviceTransactionData"]);

                    string[] arrDeviceDBName = (strDeviceDetails).Split('_');

                    RtnError = new ErrorObj();
                    int DeviceId = 0;
                    int MasterId = 0;
                    string FaceDeviceType = "";
                    string ValidActivatedDevice_N = "";
                    bool ValidActivatedDevice = false;

                    if (CheckDeviceExists(arrDeviceDBName[1].ToString(), ref DeviceId, FilePath, ErrorDirPath, ref MasterId, ref FaceDeviceType, ref ValidActivatedDevice))
                    {
                        if (ValidActivatedDevice)
                        {
                            ValidActivatedDevice_N = "Valid";

                            List<LogData> userDataDeviceLogsList = new List<LogData>();
                            userDataDeviceLogsList = Newtonsoft.Json.JsonConvert.DeserializeObject<List<LogData>>(strDeviceTransactionData);
                            if (userDataDeviceLogsList.Count > 0)
                            {
                                int logcount = 0;
                                string logformat = "";
                                for (; logcount <= (userDataDeviceLogsList.Count - 1); logcount++)
                                {
                                    string VerifyMode = Convert.ToString(15);
                                    if (Convert.ToDouble(Strings.Trim(Convert.ToString(userDataDeviceLogsList[logcount].VerificationMode))) == 0)
                                    {
                                        VerifyMode = Convert.ToString(15);
                                    }
                                    else if (Convert.ToDouble(Strings.Trim(Convert.ToString(userDataDeviceLogsList[logcount].VerificationMode))) == 1)
                                    {
                                        VerifyMode = Convert.ToString(18);
                                    }
                                    else if (Convert.ToDouble(Strings.Trim(Convert.ToString(userDataDeviceLogsList[logcount].VerificationMode))) == 2)
                                    {
                                        VerifyMode = Convert.ToString(4);
                                    }
                                    DeviceLogs objDeviceLogs = new DeviceLogs();

                                    objDeviceLogs.DeviceId = DeviceId;
                                    objDeviceLogs.DeviceDirection = "";
                                    objDeviceLogs.DeviceEmpCode = Strings.Trim(Convert.ToString(userDataDeviceLogsList[logcount].UserCode));
                                    // The punch date is rewritten as yyyy-MM-dd HH:mm:ss; a date
                                    // that does not parse throws and ends the stage.
                                    objDeviceLogs.LogDateInString = Convert.ToDateTime(userDataDeviceLogsList[logcount].PunchDate).ToString("yyyy-MM-dd HH:mm:ss");
                                    objDeviceLogs.WorkCode = "0";
                                    objDeviceLogs.PunchDirectionId = 0;
                                    objDeviceLogs.DownloadDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm");
                                    objDeviceLogs.VerifyMode = Convert.ToInt32(VerifyMode);
                                    // The mapped number is looked up in the verification-mode
                                    // dictionary loaded this pass; a number missing there throws.
                                    objDeviceLogs.VerifyModeName = dictVerifyMode[(objDeviceLogs.VerifyMode).ToString()];
                                    // The log is added first. Its error message is then
                                    // overwritten by the employee lookup, and neither result stops
                                    // the loop or keeps the row.
                                    DeviceManagement.AddDeviceLogs(ref objDeviceLogs, ref RtnError);
                                    int EmployeeId1 = 0;
                                    int EmployeeOptionsId1 = 0;
                                    string strEmployeecode1 = "";

                                    int iShiftpolicy_or_attendancetype = 0;
                                    string shiftName = "";

                                    // The employee code found for the device code is used only
                                    // when exporting to the parallel database below.
                                    EmployeeManagement.getEmployeeIdbyDeviceCode(objDeviceLogs.DeviceEmpCode, Convert.ToInt32("0"), ref EmployeeId1, ref RtnError, ref iShiftpolicy_or_attendancetype, ref strEmployeecode1, ref shiftName, ref EmployeeOptionsId1);
                                    try
                                    {
                                        // Parallel export is attempted only when enabled.
                                        // logformat receives the error text from
                                        // UploadLogsToParallelDatabase, so after the first failed
                                        // upload the remaining logs of this row are not exported;
                                        // a successful upload leaves it empty and export
                                        // continues.
                                        if (oParallelDatabaseDetails.IsParallelDatabaseDowload != 0)
                                        {
                                            objDeviceLogs.EmployeeCode = strEmployeecode1;

                                            if (logformat == "")
                                            {
                                                UploadLogsToParallelDatabase(objDeviceLogs, ref logformat);
                                            }

                                        }
                                    }
                                    catch (Exception ex)
                                    {

                                    }
                                    objDeviceLogs = null;
                                }
                                // The row is deleted after all its logs were attempted, even if
                                // some of them failed.
                                ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            }
                        }
                        else
                        {
                            ValidActivatedDevice_N = "W-Error";
                            ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        try
                        {
                            ServiceManagement.UpdateDeviceValidActivationStaus(arrDeviceDBName[1].ToString(), ValidActivatedDevice_N, FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        catch (Exception ex)
                        {

                        }
                    }
                    else
                    {
                        ServiceManagement.DeleteTransaction(Convert.ToInt32(deviceData.Tables[0].Rows[i]["DeviceTransactionId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                    }
                }
                deviceData.Dispose();
                deviceData = null;
            }
            catch (Exception ex) { }

            try
            {
                DataSet userData = new DataSet();
                ServiceManagement.GetMUAIDeviceUserDump(ref userData, FilePath, Application["GlobalPageRequestURL"].ToString());
                for (int i = 0; i < userData.Tables[0].Rows.Count; i++)
                {
                    string strDeviceUserName = Convert.ToString(userData.Tables[0].Rows[i]["DeviceUserName"]);
                    string strDeviceUserData = Convert.ToString(userData.Tables[0].Rows[i]["DeviceUserData"]);

                    string[] arrDeviceDBName = (strDeviceUserName).Split('_');

                    int DeviceId = 0;
                    int MasterId = 0;
                    string FaceDeviceType = "";
                    string ValidActivatedDevice_N = "";
                    bool ValidActivatedDevice = false;

                    if (CheckDeviceExists(arrDeviceDBName[1].ToString(), ref DeviceId, FilePath, ErrorDirPath, ref MasterId, ref FaceDeviceType, ref ValidActivatedDevice))
                    {
                        if (ValidActivatedDevice)
                        {
                            RtnError = new ErrorObj();
                            ValidActivatedDevice_N = "Valid";

                            List<UsersData> userDataList = new List<UsersData>();
                            // Each item in the list carries a base64 user code and name, a card
                            // number and a base64 photo string.
                            userDataList = Newtonsoft.Json.JsonConvert.DeserializeObject<List<UsersData>>(strDeviceUserData);

                            DataView dvSlaveDevice = new DataView();
                            // Slave devices are fetched only for a master (MasterId 1); for any
                            // other device the view stays empty and no commands are queued.
                            if (MasterId == 1)
                            {
                                //fetch the slave device
                                DeviceManagement.GetSlaveDeviceListByMaster(ref dvSlaveDevice, Convert.ToString(DeviceId), ref RtnError);
                            }

                            if (userDataList.Count > 0)
                            {
                                for (int z = 0; z <= (userDataList.Count - 1); z++)
                                {
                                    Employee objemployee = new Employee();
                                    RtnError = new ErrorObj();

                                    string CardNumber = "";
                                    string EmployeeFace = "";
                                    string EmployeePin = "";

                                    string Pin = "";
                                    string Department_N = "";

                                    byte[] item = null;
                                    byte[] item1 = null;
                                    // Code and name arrive as base64-encoded UTF-8, so "MTIz"
                                    // decodes to "123". Invalid base64 throws FormatException and
                                    // ends the stage for this pass.
                                    item = Convert.FromBase64String(Convert.ToString(userDataList[z].UserCode));
                                    Pin = System.Text.Encoding.UTF8.GetString(item);
                                    item = null;

                                    item1 = Convert.FromBase64String(Convert.ToString(userDataList[z].UserName));
                                    Department_N = System.Text.Encoding.UTF8.GetString(item1);

                                    objemployee.DeviceCode = Pin;
                                    objemployee.EmployeeName = Department_N;

                                    CardNumber = userDataList[z].CardNumber;
                                    EmployeePin = Convert.ToString(0);

                                    objemployee.DeviceExpiryRule = 0;
                                    objemployee.DeviceExpirySartDate = "2000-01-01";
                                    objemployee.DeviceExpiryEndDate = "2025-01-01";

                                    // The photo text is stored encrypted with Encryption64;
                                    // ExecuteDeviceCommands_AddUserToMAIDevice decrypts it again
                                    // before sending.
                                    if ((Convert.ToString(userDataList[z].UserPhotoBase64string) != ""))
                                    {
                                        EmployeeFace = Encryption64.Encrypt(Convert.ToString(userDataList[z].UserPhotoBase64string), "YOUR_ENCRYPTION_KEY");
                                    }

                                    //1. Check For MUAI Employee exits.. or not
                                    int resultemployeeid = 0;
                                    int EmployeeOptionsId = 0;
                                    string DeviceExpiryRule = "";
                                    int DeviceExpiryRule_I = 0;
                                    DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Convert.ToString(DeviceId), Convert.ToString(MasterId), ref DeviceExpiryRule, ref DeviceExpiryRule_I);

                                    // Only users whose code already belongs to an employee are
                                    // linked, saved and pushed to slaves; unknown codes are
                                    // skipped without a message.
                                    if (resultemployeeid > 0)
                                    {
                                        //2. Add User to Main Device
                                        RtnError = new ErrorObj();
                                        DeviceManagement.InsertIntoDeviceUsers(Convert.ToString(DeviceId), resultemployeeid, EmployeePin, ref RtnError);

                                        RtnError = new ErrorObj();

                                        DeviceManagement.SaveEmployeeBioForWebMUAIDevice(resultemployeeid, objemployee.EmployeeName, CardNumber, EmployeeFace, "121", "10", ref RtnError);

                                        ExecuteDeviceCommands_AddUserToMAIDevice(objemployee.DeviceCode, objemployee.EmployeeName, CardNumber, EmployeeFace, dvSlaveDevice);
                                    }
                                }
                            }
                            // The row is removed after all its users are handled, whether or not
                            // individual saves reported errors.
                            ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            dvSlaveDevice.Dispose();
                            dvSlaveDevice = null;
                        }
                        else
                        {
                            ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                            ValidActivatedDevice_N = "W-Error";
                        }
                        try
                        {
                            ServiceManagement.UpdateDeviceValidActivationStaus(arrDeviceDBName[1].ToString(), ValidActivatedDevice_N, FilePath, Application["GlobalPageRequestURL"].ToString());
                        }
                        catch (Exception ex)
                        {

                        }
                    }
                    else
                    {
                        ServiceManagement.DeleteUser(Convert.ToInt32(userData.Tables[0].Rows[i]["DeviceUserId"]), FilePath, Application["GlobalPageRequestURL"].ToString());
                    }
                }
                userData.Dispose();
                userData = null;
            }
            catch (Exception ex) { }

            // A fixed 5-second pause at the end of every pass; with the caller's 100 ms sleep, it
            // sets the minimum spacing between passes.
            Thread.Sleep(5000);
            di = null;
            FilesInDir = null;

        }
        #endregion

        #region "Section for Uploading ATT Logs File On FTP Server"
        public void UploadAttLogsFileOnFTPServer(string SourceFileName, string sb)
        {

            try
            {

                if (oFTPFormatSettings.SettingsType == "FTP")
                {
                    WebClient request = new WebClient();
                    FileInfo Fileinfo = new FileInfo(SourceFileName);
                    string ftpHostName = oFTPFormatSettings.HostName;
                    string ftpUserName = oFTPFormatSettings.UserName;
                    string ftpUserPass = oFTPFormatSettings.UserPassword;
                    // These credentials are used for the FTP login; a proxy, when enabled, gets
                    // its own credentials.
                    request.Credentials = new NetworkCredential(ftpUserName, ftpUserPass);

                    if (oFTPFormatSettings.EnableProxy == "1")
                    {
                        string ftpProxyAddress = "http://" + oFTPFormatSettings.ProxyAddress;
                        string ftpProxyUsername = oFTPFormatSettings.ProxyUserName;
                        string ftpProxyPassword = oFTPFormatSettings.ProxyPassword;

                        WebProxy objProxy = new WebProxy();
                        objProxy.Address = new Uri(ftpProxyAddress);
                        objProxy.Credentials = new NetworkCredential(ftpProxyUsername, ftpProxyPassword);
                        request.Proxy = objProxy;
                    }

                    string ServerFilePath = oFTPFormatSettings.Directory;
                    string FulFilePath = "ftp://" + ftpHostName + "/" + ServerFilePath + "/" + Fileinfo.Name;

                    // A leftover local file is deleted first, so the upload never contains text
                    // from an earlier run. After this, the first branch below (Append mode on a
                    // new file) is the one normally taken.
                    if (File.Exists(SourceFileName))
                    {
                        File.Delete(SourceFileName);
                    }

                    FileStream File_obj;
                    StreamWriter writer;
                    if (!(File.Exists(SourceFileName)))
                    {
                        File_obj = new FileStream(SourceFileName, FileMode.Append, System.IO.FileAccess.Write);
                        writer = new StreamWriter(File_obj);
                        writer.BaseStream.Seek(0, SeekOrigin.End);
                    }
                    else
                    {
                        File_obj = new FileStream(SourceFileName, FileMode.Truncate, System.IO.FileAccess.Write);
                        writer = new StreamWriter(File_obj);
                        writer.BaseStream.Seek(0, SeekOrigin.End);
                    }

                    // WriteLine adds a line break after the last record.
                    writer.WriteLine(sb.ToString());
                    writer.Close();
                    File_obj.Close();



                    request.UploadFile(FulFilePath, SourceFileName);
                    if (File.Exists(SourceFileName))
                    {
                        // The local file is removed only after a successful upload; if UploadFile
                        // throws, the file stays until the next call deletes it.
                        File.Delete(SourceFileName);
                    }
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }
        #endregion

        #region "Section for Checking for Duplicate Value"
        /// <summary>
        /// Returns true when LogFormat equals a whole line of Logs\&lt;FileName&gt; in the
        /// application folder, compared exactly and case-sensitively. A missing or unreadable file
        /// makes OpenText throw and the method return false, so every line then counts as new. The
        /// Logs folder is created if it is missing.
        /// </summary>
        public bool CheckDuplicateValue(string LogFormat, string FileName)
        {
            if (!(Directory.Exists(AppDomain.CurrentDomain.BaseDirectory + "Logs")))
            {
                Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory + "Logs");
            }
            string FilePath = AppDomain.CurrentDomain.BaseDirectory + "Logs" + "\\" + FileName;
            try
            {
                using (StreamReader objreader = File.OpenText(FilePath))
                {
                    string currentLine = objreader.ReadLine();
                    while (currentLine != null)
                    {
                        //Compares the string from file with the string to be checked
                        if (currentLine == LogFormat)
                        {
                            return true;
                        }
                        currentLine = objreader.ReadLine();
                    }
                    objreader.Dispose();
                    objreader.Close();
                }
            }
            catch (Exception ex)
            {
                return false;
            }

            return false;

        }
        #endregion

        #region "Section for CreateFormat"
        /// <summary>
        /// Appends one output field to LogFormat (passed by reference) and returns null.
        /// objDropDownList names the field, objTextBoxField holds its width or format, and
        /// objTextField2 the text for an "out" direction. Field names must match exactly; an
        /// unknown name appends nothing, not even a separator. Because the caller swaps the two
        /// employee-code arguments, "Employee Code" prints the view's EmployeeCode column and
        /// "Employee Device Code" prints its UserId column; "Device SerialNumber" prints the serial
        /// passed as DeviceId.
        /// </summary>
        public object CreateFormat(string objDropDownList, string objTextBoxField, string objTextField2, string DeviceId, string DeviceName, string EmployeeCodeinDevice, string EmployeeCode, string PunchDateTime, string LogDirection, string DeviceDirection, ref string LogFormat, string sSource, string sPreviousPage)
        {
            string FieldSeperator = oFTPFormatSettings.FieldSeperator;
            string CommaSpaceorFieldSeperator = "";
            if (FieldSeperator == "Comma")
                CommaSpaceorFieldSeperator = ",";
            else if (FieldSeperator == "Space")
                CommaSpaceorFieldSeperator = " ";
            else if (FieldSeperator == "Tab")
                CommaSpaceorFieldSeperator = "\t";
            else if (FieldSeperator == "None")
                CommaSpaceorFieldSeperator = "";


            //Device Serial Number
            if (objDropDownList == "Device SerialNumber")
            {
                // Zero-padded to the width in objTextBoxField: serial "42" with width "6" appends
                // "000042" plus the separator.
                LogFormat = LogFormat + FormatFieldValue(Convert.ToString(DeviceId), objTextBoxField) + CommaSpaceorFieldSeperator;

            }
            //Device Full Name
            else if (objDropDownList == "Device Name")
            {
                LogFormat = LogFormat + FormatFieldValue(DeviceName, objTextBoxField) + CommaSpaceorFieldSeperator;
            }
            //Employee Code
            else if (objDropDownList == "Employee Code")
            {
                LogFormat = LogFormat + FormatFieldValue(EmployeeCode, objTextBoxField) + CommaSpaceorFieldSeperator;
            }
            //Employee Device Code
            else if (objDropDownList == "Employee Device Code")
            {
                LogFormat = LogFormat + FormatFieldValue(EmployeeCodeinDevice, objTextBoxField) + CommaSpaceorFieldSeperator;
            }
            //Punch Date Time
            else if (objDropDownList == "Punch Date Time")
            {
                // Here objTextBoxField is a .NET date format string: "yyyyMMdd HHmm" renders a
                // punch at 08:05 as the date followed by " 0805".
                LogFormat = LogFormat + Convert.ToDateTime(PunchDateTime).ToString(objTextBoxField) + CommaSpaceorFieldSeperator;
            }
            //Direction
            else if (objDropDownList == "Direction")
            {
                string DirIn = objTextBoxField;
                string DirOut = objTextField2;


                // The only caller in this class passes "in", "out" or "altinout", so it never
                // takes the "inout" branch.
                if (DeviceDirection == "inout")
                {
                    if (Convert.ToDouble(LogDirection) == 0)
                    {

                        LogFormat = LogFormat + DirIn + CommaSpaceorFieldSeperator;

                    }
                    else if (Convert.ToDouble(LogDirection) == 1)
                    {
                        LogFormat = LogFormat + DirOut + CommaSpaceorFieldSeperator;

                    }

                }
                else if (DeviceDirection == "altinout")
                {
                    string isdirection = "";
                    ErrorObj objError = new ErrorObj();
                    // The direction alternates from the employee's previous punch: a previous "in"
                    // writes the out text, a previous "out" writes the in text, and any other
                    // answer writes nothing, not even the separator.
                    isdirection = ServiceManagement.GetLastDirection(Convert.ToDateTime(PunchDateTime), EmployeeCodeinDevice, ref objError, sSource, sPreviousPage);
                    if (isdirection == "in") { LogFormat = LogFormat + DirOut + CommaSpaceorFieldSeperator; }
                    else if (isdirection == "out") { LogFormat = LogFormat + DirIn + CommaSpaceorFieldSeperator; }

                }
                else if (DeviceDirection == "in")
                {
                    LogFormat = LogFormat + DirIn + CommaSpaceorFieldSeperator;

                }
                else if (DeviceDirection == "out")
                {
                    LogFormat = LogFormat + DirOut + CommaSpaceorFieldSeperator;

                }

            }
            //Time in Minutes
            else if (objDropDownList == "Time in Minutes")
            {
                string strTimeinMinutes = "";
                // Minutes since midnight: 08:05 gives 8 × 60 + 5 = 485, and width "4" pads it to
                // "0485".
                strTimeinMinutes = FormatFieldValue((((Convert.ToInt32(Convert.ToDateTime(PunchDateTime).ToString("HH"))) * 60) + Convert.ToInt32(Convert.ToDateTime(PunchDateTime).ToString("mm"))).ToString(), objTextBoxField);
                LogFormat = LogFormat + strTimeinMinutes + CommaSpaceorFieldSeperator;
            }
            else if (objDropDownList == "Reserved Field")
            {
                // Reserved fields write the configured text as it stands.
                string DirIn = objTextBoxField;

                LogFormat = LogFormat + DirIn + CommaSpaceorFieldSeperator;

            }

            return null;

        }
        #endregion


        #region "Section for Formatting Field Values"
        /// <summary>
        /// Left-pads with zeros to the given width. An empty width returns the value unchanged; a
        /// width shorter than the value leaves it as it is ("123456" with "4" stays "123456"); a
        /// non-numeric width throws FormatException.
        /// </summary>
        public string FormatFieldValue(string FieldValue, string Fieldlength)
        {
            if (Fieldlength != "")
            {
                FieldValue = FieldValue.PadLeft(Convert.ToInt32(Fieldlength), '0');
            }
            return FieldValue;
        }
        #endregion

        #region "Section for Updating Device Transaction Stamp"
        /// <summary>
        /// Stores the transaction stamp for the device with this serial number; true means the
        /// service left no error message.
        /// </summary>
        public bool UpdateDeviceTransactionStamp(string SerialNumber, string TransactionStamp, string sSource)
        {
            ErrorObj RtnError = new ErrorObj();
            ServiceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, ref TransactionStamp, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            if ((Convert.ToString(RtnError.Message) != ""))
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        #endregion

        #region "Section for CheckDevice Exists"
        /// <summary>
        /// Returns false when the lookup reports an error or finds no device, and true for any
        /// known device; activation comes back through ValidActivatedDevice. If the stored
        /// activation code differs from the actual one, a remote service is asked (10-second
        /// timeout) and any code it returns is saved. The device is valid when the codes then
        /// match, or when the service call failed or returned empty. Stored "A", actual "B": a
        /// reply setting "B" saves it and validates; a non-empty reply leaving "A" invalidates.
        /// </summary>
        public bool CheckDeviceExists(string SerialNumber, ref int DeviceId, string sSource, string DirPath, ref int MasterId, ref string FaceDeviceType, ref bool ValidActivatedDevice)
        {
            ErrorObj objerrobj = new ErrorObj();
            // Reset first, so a lookup that sets no id counts as an unknown device.
            DeviceId = 0;
            string DatabaseActivationcode = "";
            string ActualActivationCode = "";
            ValidActivatedDevice = false;
            ServiceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref objerrobj, sSource, Application["GlobalPageRequestURL"].ToString(), ref MasterId, ref FaceDeviceType, ref DatabaseActivationcode);
            if ((Convert.ToString(objerrobj.Message) != ""))
            {
                return false;
            }
            else if (DeviceId != 0)
            {
                string CheckActivationCode = "";
                DataTable CompData1;
                CompData1 = new DataTable("SourceTableName");
                // Fetched for this serial number and compared with the stored code below.
                ServiceManagement.GetActualDeviceActivationCode(SerialNumber, ref ActualActivationCode);
                if (DatabaseActivationcode != ActualActivationCode)
                {
                    MasterSettings objMaster = new MasterSettings();
                    ServiceManagement.GetMasterSettingsDetails(ref objMaster, ref objerrobj, sSource, Application["GlobalPageRequestURL"].ToString(), false);

                    DeviceManagement.CreateMetaDatatableForDeviceActivationService(ref CompData1, SerialNumber, objMaster);
                    try
                    {
                        DeviceActivationReference.DeviceActivationCodeWebService objws = new DeviceActivationReference.DeviceActivationCodeWebService();
                        objws.Timeout = 10000;
                        CheckActivationCode = objws.CheckForDeviceActivationCode(CompData1, ref DatabaseActivationcode);
                        // The service returns its code through the ref argument; an empty value is
                        // not saved, so the stored code in the database stays as it was.
                        if (DatabaseActivationcode != "")
                        {
                            objerrobj = new ErrorObj();
                            ServiceManagement.UpdateDeviceActivationCodeBySerialNumber(DeviceId, DatabaseActivationcode, ref objerrobj, sSource, Application["GlobalPageRequestURL"].ToString());
                        }
                    }
                    catch (Exception ex)
                    {
                        CheckActivationCode = "";
                    }
                    objMaster = null;
                }
                else
                {
                    // A non-empty marker makes the check below compare the codes, which already
                    // match here, so the device is valid.
                    CheckActivationCode = "Already exists in DB";
                }
                if (CheckActivationCode != "")
                {
                    if (DatabaseActivationcode == ActualActivationCode)
                    {
                        ValidActivatedDevice = true;
                    }
                }
                else
                {
                    // An empty result, from an exception or an empty reply, marks the device valid
                    // without matching codes.
                    ValidActivatedDevice = true;
                }

                CompData1.Dispose();
                CompData1 = null;
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion


        #region "Section for adding Month wise device logs"
        /// <summary>
        /// Stores one payload of punch logs for a device and reports whether its queued row may be
        /// deleted. Payloads containing "CMD=uploadphoto" are ignored and reported as done. isDirty
        /// is set true after the service call and reset to false only for errors other than
        /// duplicate-key ones. A message containing "PRIMARY KEY" still returns true, so logs sent
        /// a second time do not keep the row queued.
        /// </summary>
        public bool AddMonthwiseDeviceLogs(int DeviceId, string strData, ref bool isDirty, ref bool IsErrorOccured, string SerialNo, string sSource, string DirPath, int MasterId)
        {

            if (strData.Contains("CMD=uploadphoto"))
            {
                return true;
            }

            ErrorObj objErrorObj = new ErrorObj();
            // The parallel-database settings and the verification-mode dictionary loaded this pass
            // go to the service along with the payload; strData is passed by reference and may
            // come back changed for the error call below.
            ServiceManagement.AddDeviceLogsForWebMonthwise(DeviceId, ref strData, ref isDirty, ref objErrorObj, oParallelDatabaseDetails, sSource, SerialNo, Application["GlobalPageRequestURL"].ToString(), MasterId, ref dictVerifyMode);
            isDirty = true;
            if ((Convert.ToString(objErrorObj.Message) != ""))
            {
                ErrorOccured(objErrorObj, strData, SerialNo, sSource, "AddMonthwiseDeviceLogs", DirPath);

                if (objErrorObj.Message.Contains("PRIMARY KEY"))
                    return true;
                else
                {
                    isDirty = false;
                    return false;
                }
            }
            else
            {
                return true;
            }

        }
        #endregion


        #region "Section for Error Occured"
        /// <summary>
        /// Classifies an error: true for a non-empty message that does not contain "PRIMARY KEY";
        /// false for an empty message or a duplicate-key one.
        /// </summary>
        public bool ErrorOccured(ErrorObj objErrorObj, string StrData, string SerialNo, string sSource, string FunName, string DirPath)
        {

            if (objErrorObj.Message.Contains("PRIMARY KEY"))
            {
                return false;
            }
            else if ((Convert.ToString(objErrorObj.Message) != ""))
            {
                return true;
            }
            else
            {
                return false;
            }


        }
        #endregion

        #region "Section for Updating Device OpStamp"
        /// <summary>
        /// Same pattern as UpdateDeviceTransactionStamp, for the operation stamp.
        /// </summary>
        public bool UpdateDeviceOpStamp(string SerialNumber, string OpStamp, string sSource)
        {
            ErrorObj RtnError = new ErrorObj();
            ServiceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber, ref OpStamp, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            if ((Convert.ToString(RtnError.Message) != ""))
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        #endregion

        #region "Section for Executing Operation"
        /// <summary>
        /// Sends each line of a user/operation payload to its handler by the tag in its first
        /// tab-separated field, returning false at the first failing handler. Lines are split by
        /// turning "\n" into "\r\n" and splitting on '\r', so each piece after the first starts
        /// with "\n", and the loop skips the last piece. "USER PIN=1\tName=A\n" gives "USER
        /// PIN=1\tName=A" and "\n", and only the first is used, so a final line without a trailing
        /// newline is not handled.
        /// </summary>
        public bool ExecuteOperation(string SerialNumber, string strData, string sSource, string DirPath, string DeviceId, string MasterId, string FaceDeviceType)
        {
            int i = 0;
            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            for (; i < (lines.Length - 1); i++)
            {
                string[] tabline = lines[i].Split('\t');

                // Matching uses Contains, so a tag must not occur inside another one: "USERPIC
                // PIN" does not contain "USER PIN", so it reaches its own branch.
                if (tabline[0].Contains("USER PIN"))
                {
                    if (!(AddUsers(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId)))
                    {
                        return false;
                    }
                }

                else if (tabline[0].Contains("FP PIN"))
                {
                    if (!(AddUserFPs(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId)))
                    {
                        return false;
                    }
                }

                else if (tabline[0].Contains("OPLOG 9"))
                {
                    // OPLOG 9 lines are skipped; OPLOG lines other than 9 and 13 pass every branch
                    // and are only recorded, by AddDeviceOperationLogs.
                    continue;
                }

                else if (tabline[0].Contains("OPLOG 13"))
                {
                    if (!(DeleteAllUsers()))
                    {
                        return false;
                    }
                }

                else if (tabline[0].Contains("BIODATA Pin"))
                {
                    if (!(AddUserBiodata(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId, FaceDeviceType)))
                    {
                        return false;
                    }
                }

                else if (tabline[0].Contains("FACE PIN"))
                {
                    if (!(AddUserFaces(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId)))
                    {
                        return false;
                    }

                }
                else if (tabline[0].Contains("BIOPHOTO PIN"))
                {
                    // Biophoto lines go to AddUserFaces, which handles both the FACE and BIOPHOTO
                    // tags.
                    if (!(AddUserFaces(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId)))
                    {
                        return false;
                    }
                }
                else if (tabline[0].Contains("USERPIC PIN"))
                {
                    if (!(AddUserPic(SerialNumber, lines[i], sSource, DirPath, DeviceId, MasterId)))
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        #endregion

        #region "Section for Deleting Users"
        public bool DeleteAllUsers()
        {
            ErrorObj RtnError = new ErrorObj();
            return true;
        }
        #endregion

        #region "Section to Add Users"
        /// <summary>
        /// Parses "USER PIN=" lines, each a tab-separated list such as "USER
        /// PIN=12\tName=A\tPri=0\tPasswd=\tCard=99\tGrp=1". It links the employee to the device,
        /// saves name, password, card and group, syncs the privilege and queues add-user commands
        /// for slave devices. Returns false only when an exception is thrown; service error
        /// messages are passed to ErrorOccured, and its result is not checked.
        /// </summary>
        public bool AddUsers(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId)
        {
            ErrorObj RtnError = new ErrorObj();
            int EmployeeOptionsId = 0;
            string arrtemp2 = "";
            string Password = "";
            string Privilege = "0";
            string Card = "";
            string GroupId = "";
            string Expires = "9";
            System.Collections.ArrayList userpin = new System.Collections.ArrayList();

            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            DataView objdataview = new DataView();
            // Conversion.Val reads the number at the start of the text, so "1" and " 1" both count
            // as a master; only a master loads a slave list.
            if (Conversion.Val(MasterId) == 1)
            {
                ServiceManagement.GetSlaveDeviceListByMaster(ref objdataview, DeviceId, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            }

            RtnError = new ErrorObj();
            int i = 0;
            try
            {
                for (; i < lines.Length; i++)
                {
                    string[] lines1 = lines[i].Split('=');

                    if (lines1[0].Contains("USER PIN"))
                    {
                        lines[i] = lines[i].Replace("\t", "\t");

                        string[] arrtemp = lines[i].Split('\t');

                        Employee objemployee = new Employee();

                        RtnError = new ErrorObj();

                        // The leading "\n" left by the caller's split is removed along with the
                        // prefix, so "\nUSER PIN=12" becomes "12". The name is taken from the
                        // second field by position.
                        objemployee.DeviceCode = arrtemp[0].Replace("USER PIN=", "");
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));
                        objemployee.EmployeeName = Strings.Trim(arrtemp[1].Replace("Name=", ""));

                        Card = "";
                        GroupId = Convert.ToString(0);
                        try
                        {
                            // The remaining fields are found by prefix, in any order; a field
                            // containing "Vice" is passed over.
                            for (int j = 0; j < arrtemp.Length; j++)
                            {
                                if (arrtemp[j].Contains("Passwd="))
                                {
                                    Password = arrtemp[j].Replace("Passwd=", "");
                                }
                                else if (arrtemp[j].Contains("Vice"))
                                {

                                }
                                else if (arrtemp[j].Contains("Card="))
                                {
                                    Card = arrtemp[j].Replace("Card=", "");
                                    Card = Card.Replace("Vice", "");
                                }
                                else if (arrtemp[j].Contains("Grp="))
                                {
                                    GroupId = arrtemp[j].Replace("Grp=", "");
                                }
                                else if (arrtemp[j].Contains("Pri="))
                                {
                                    Privilege = arrtemp[j].Replace("Pri=", "");
                                }
                            }
                        }
                        catch (Exception ex)
                        {

                        }
                        objemployee.DeviceExpiryRule = 0;
                        objemployee.DeviceExpirySartDate = "2000-01-01";
                        objemployee.DeviceExpiryEndDate = "2025-01-01";
                        try
                        {
                            // Expiry fields are read by position: the tenth field must carry
                            // "Expires=", and with rule 1 the next two give the start and end.
                            // Missing fields throw inside this try, and the defaults set above are
                            // kept.
                            objemployee.DeviceExpiryRule = Convert.ToInt32(Strings.Trim(arrtemp[9].Replace("Expires=", "")));
                            if (objemployee.DeviceExpiryRule == 1)
                            {
                                objemployee.DeviceExpirySartDate = Strings.Trim(arrtemp[10].Replace("StartDatetime=", ""));
                                objemployee.DeviceExpiryEndDate = Strings.Trim(arrtemp[11].Replace("EndDatetime=", ""));
                            }
                            else
                            {
                                objemployee.DeviceExpiryRule = 0;
                            }

                        }
                        catch (Exception ex)
                        {

                        }

                        int resultemployeeid = 0;
                        // A non-numeric Pri value throws here, and the catch makes the method
                        // return false.
                        int resultemployeeoptionsid = Convert.ToInt32(Privilege);
                        int EmployeedeviceOptionsId = Convert.ToInt32(Privilege);
                        arrtemp2 = "";
                        int DeviceExpiryRule_I = 0;
                        // EmployeedeviceOptionsId is passed by reference and may come back
                        // changed; if it then differs from the device's Pri value, that device
                        // value is saved for the employee below.
                        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeedeviceOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref arrtemp2, ref DeviceExpiryRule_I);//Check employee
                        RtnError = new ErrorObj();
                        ServiceManagement.InsertToDeviceUsers(sSource, Convert.ToString(DeviceId), resultemployeeid, GroupId, ref RtnError, Application["GlobalPageRequestURL"].ToString());

                        RtnError = new ErrorObj();
                        // The final -1 sits in the argument position where AddUserFPs passes the
                        // finger index, and userpin is an empty list.
                        ServiceManagement.SaveEmployeeBioForWeb(sSource, resultemployeeid, objemployee.EmployeeName, Password, Card, Convert.ToInt32(GroupId), userpin, "", Expires, ref RtnError, Application["GlobalPageRequestURL"].ToString(), objdataview, objemployee.DeviceCode, objemployee.DeviceExpiryRule.ToString(), objemployee.DeviceExpirySartDate, objemployee.DeviceExpiryEndDate, -1);//check for device privilege
                        EmployeeOptionsId = EmployeedeviceOptionsId;
                        if (resultemployeeoptionsid != EmployeedeviceOptionsId)
                        {
                            Privilege = Convert.ToString(resultemployeeoptionsid);
                            EmployeeOptionsId = Convert.ToInt32(Privilege);
                            ServiceManagement.SaveEmployeePrivilege(resultemployeeid, Privilege, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
                        }

                        if (resultemployeeid > 0)
                        {
                            try
                            {
                                // Commands go only to the slave devices of a master; for other
                                // devices the view is empty.
                                if (objdataview.Count > 0)
                                {
                                    ExecuteDeviceCommands_AddUser(objemployee.DeviceCode, objemployee.EmployeeName, Convert.ToString(EmployeeOptionsId), Password, Card, GroupId, objdataview, sSource, objemployee.DeviceExpiryRule.ToString(), objemployee.DeviceExpirySartDate, objemployee.DeviceExpiryEndDate);
                                }
                            }
                            catch (Exception ex)
                            {

                            }
                        }

                        // The result is ignored, so failures from the saves above do not make this
                        // method return false.
                        ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUsers", DirPath);
                    }
                }
            }
            catch (Exception ex)
            {
                // lines[i] is the line being handled when the exception occurred, because i is
                // declared outside the loop.
                RtnError = new ErrorObj();
                RtnError.Message = "AddUser: " + ex.Message;
                ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUsers", DirPath);
                return false;
            }
            objdataview.Dispose();
            objdataview = null;
            userpin = null;

            return true;

        }
        #endregion

        #region "Section to Add User FPs"
        /// <summary>
        /// Parses "FP PIN=" lines by position: FID in the second field, Size in the third and the
        /// template after "TMP=" in the fifth, as in "FP
        /// PIN=12\tFID=3\tSize=512\tValid=1\tTMP=...". The template is saved for the employee with
        /// that device code. Returns false at the first save error or on any exception.
        /// </summary>
        public bool AddUserFPs(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId)
        {
            ErrorObj RtnError = new ErrorObj();

            int EmployeeOptionsId = 0;
            string CardNumber = "";
            int EmployeePin = 0;
            string EmployeeFace = "";
            string Expires = "9";
            string DeviceExpiryRule = "";
            int DeviceExpiryRule_I = 0;

            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            DataView objdataview = new DataView();
            if (Conversion.Val(MasterId) == 1)
            {
                ServiceManagement.GetSlaveDeviceListByMaster(ref objdataview, DeviceId, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            }
            int i = 0;
            try
            {
                for (; i < lines.Length; i++)
                {
                    string[] lines1 = lines[i].Split('=');
                    if (lines1[0].Contains("FP PIN"))
                    {

                        System.Collections.ArrayList myal = new System.Collections.ArrayList();

                        Employee objemployee = new Employee();

                        RtnError = new ErrorObj();

                        lines[i] = lines[i].Replace("\t", "\t");
                        string[] arrtemp = lines[i].Split('\t');

                        objemployee.DeviceCode = arrtemp[0].Replace("FP PIN=", "");
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));

                        string FingerIndex = arrtemp[1].Replace("FID=", "");
                        int Size = Convert.ToInt32(arrtemp[2].Replace("Size=", ""));

                        // The size picks the version string passed in the Expires position: 512
                        // gives "9", and 1024 gives "10".
                        if (Size < 700)
                        {
                            Expires = "9";
                        }
                        else
                        {
                            Expires = "10";
                        }

                        string fpTemplate = arrtemp[4].Replace("TMP=", "");
                        myal.Add(fpTemplate);

                        int resultemployeeid = 0;
                        DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref DeviceExpiryRule, ref DeviceExpiryRule_I);//Check employee

                        RtnError = new ErrorObj();

                        string Password = "";
                        ServiceManagement.SaveEmployeeBioForWeb(sSource, resultemployeeid, Password, "", CardNumber, EmployeePin, myal, EmployeeFace, Expires, ref RtnError, Application["GlobalPageRequestURL"].ToString(), objdataview, objemployee.DeviceCode, "-1", "", "", Convert.ToInt32(FingerIndex));

                        if ((ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserFPs", DirPath)))
                        {
                            return false;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                RtnError = new ErrorObj();
                RtnError.Message = "AddUserFPs: " + ex.Message;
                ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserFPs", DirPath);
                return false;
            }
            objdataview.Dispose();
            objdataview = null;
            return true;
        }
        #endregion

        #region "Section to Add User Faces"
        /// <summary>
        /// Handles face-template lines ("FACE PIN=" with FID, SIZE and TMP fields) and biophoto
        /// lines ("BIOPHOTO PIN=" with Size and Content). Each template is encrypted with
        /// Encryption64 and saved as a "Face" biodata entry for the employee with that device code.
        /// Returns false at the first save error or on any exception.
        /// </summary>
        public bool AddUserFaces(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId)
        {
            ErrorObj RtnError = new ErrorObj();
            int EmployeeOptionsId = 0;

            string EmployeeFace = "";
            string Expires = "9";
            int size = 0;

            string DeviceExpiryRule = "";
            int DeviceExpiryRule_I = 0;
            string FaceIndex = "";

            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            DataView objSlavedatview = new DataView();
            if (Conversion.Val(MasterId) == 1)
            {
                ServiceManagement.GetSlaveDeviceListByMaster(ref objSlavedatview, DeviceId, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            }
            int i = 0;
            try
            {
                for (; i < lines.Length; i++)
                {
                    string[] lines1 = lines[i].Split('=');
                    if (lines1[0].Contains("FACE PIN"))
                    {
                        List<BioDataBioTemplate> objBiodata = new List<BioDataBioTemplate>();
                        BioDataBioTemplate objbio = new BioDataBioTemplate();
                        Employee objemployee = new Employee();
                        RtnError = new ErrorObj();

                        lines[i] = lines[i].Replace("\t", "\t");
                        string[] arrtemp = lines[i].Split('\t');

                        objemployee.DeviceCode = arrtemp[0].Replace("FACE PIN=", "");
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));
                        FaceIndex = arrtemp[1].Replace("FID=", "");
                        try
                        {
                            // The size key for face lines is upper-case "SIZE="; a missing or
                            // unparsable size falls back to 1648, which selects "10".
                            size = Convert.ToInt32(arrtemp[2].Replace("SIZE=", ""));
                        }
                        catch (Exception ex)
                        {
                            size = 1648;
                        }


                        if (size < 700)
                        {
                            Expires = "9";
                        }
                        else
                        {
                            Expires = "10";
                        }

                        string FaceTemplate = arrtemp[4].Replace("TMP=", "");
                        string FaceTemplate1 = FaceTemplate;
                        EmployeeFace = Encryption64.Encrypt(FaceTemplate1, "YOUR_ENCRYPTION_KEY");

                        objbio.Biotype = "Face";
                        objbio.Version = Expires;
                        objbio.BiodataIndex = Convert.ToInt32(FaceIndex);
                        objbio.BiodataTemplate = EmployeeFace;
                        objBiodata.Add(objbio);

                        int resultemployeeid = 0;
                        DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref DeviceExpiryRule, ref DeviceExpiryRule_I);//Check employee

                        RtnError = new ErrorObj();

                        ServiceManagement.SaveEmployeeFace(sSource, resultemployeeid, objBiodata, ref RtnError, Application["GlobalPageRequestURL"].ToString(), objSlavedatview, objemployee.DeviceCode);

                        if (ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserFaces", DirPath))
                        {
                            return false;
                        }
                    }
                    else if (lines1[0].Contains("BIOPHOTO PIN"))
                    {
                        List<BioDataBioTemplate> objBiodataPhoto = new List<BioDataBioTemplate>();
                        BioDataBioTemplate objbio = new BioDataBioTemplate();
                        Employee objemployee = new Employee();
                        RtnError = new ErrorObj();

                        lines[i] = lines[i].Replace("\t", "\t");
                        string[] arrtemp = lines[i].Split('\t');

                        objemployee.DeviceCode = arrtemp[0].Replace("BIOPHOTO PIN=", "");
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));

                        // Biophoto entries use a fixed index of 121. Their Size is the fourth
                        // field and falls back to 309520, which also selects "10".
                        FaceIndex = Convert.ToString(121);
                        try
                        {
                            size = Convert.ToInt32(arrtemp[3].Replace("Size=", ""));
                        }
                        catch (Exception ex)
                        {
                            size = 309520;
                        }


                        if (size < 700)
                        {
                            Expires = "9";
                        }
                        else
                        {
                            Expires = "10";
                        }

                        string FaceTemplate = arrtemp[4].Replace("Content=", "");
                        string FaceTemplate1 = FaceTemplate;
                        EmployeeFace = Encryption64.Encrypt(FaceTemplate1, "YOUR_ENCRYPTION_KEY");

                        objbio.Biotype = "Face";
                        objbio.Version = Expires;
                        objbio.BiodataIndex = Convert.ToInt32(FaceIndex);
                        objbio.BiodataTemplate = EmployeeFace;
                        objBiodataPhoto.Add(objbio);

                        int resultemployeeid = 0;
                        DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref DeviceExpiryRule, ref DeviceExpiryRule_I);//Check employee

                        RtnError = new ErrorObj();
                        ServiceManagement.SaveEmployeeAndroidFace(sSource, resultemployeeid, objBiodataPhoto, ref RtnError, Application["GlobalPageRequestURL"].ToString(), objSlavedatview, objemployee.DeviceCode);

                        if (ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserFaces", DirPath))
                        {
                            return false;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                RtnError = new ErrorObj();
                RtnError.Message = "AddUserFaces: " + ex.Message;
                ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserFaces", DirPath);
                return false;
            }
            objSlavedatview.Dispose();
            objSlavedatview = null;
            return true;
        }
        #endregion

        #region "Section to Add User Biodata"
        /// <summary>
        /// Parses "BIODATA Pin=" lines by position: device code from the first field, index from
        /// the third (for "Android" devices, from a "No=" second field), valid flag from the
        /// fourth, major version from the seventh and template from the tenth. "Type=1" anywhere in
        /// the line marks a fingerprint and "Type=8" a palm; otherwise both type fields stay empty.
        /// Returns false at the first save error or on any exception, reporting under the name
        /// "AddUserPalms".
        /// </summary>
        public bool AddUserBiodata(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId, string FaceDeviceType)
        {
            ErrorObj RtnError = new ErrorObj();

            int EmployeeOptionsId = 0;
            string Expires = "5.0";
            string DeviceExpiryRule = "";
            int DeviceExpiryRule_I = 0;
            string Index = "";

            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            DataView objSlavedatview = new DataView();
            if (Conversion.Val(MasterId) == 1)
            {
                ServiceManagement.GetSlaveDeviceListByMaster(ref objSlavedatview, DeviceId, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            }
            int i = 0;
            try
            {
                for (; i < lines.Length; i++)
                {
                    string[] lines1 = lines[i].Split('=');
                    if (lines1[0].Contains("BIODATA Pin"))
                    {
                        List<BioDataBioTemplate> objBiodata = new List<BioDataBioTemplate>();
                        BioDataBioTemplate objbio = new BioDataBioTemplate();
                        Employee objemployee = new Employee();
                        RtnError = new ErrorObj();

                        lines[i] = lines[i].Replace("\t", "\t");
                        string[] arrtemp = lines[i].Split('\t');
                        var line1 = arrtemp[0].Trim().ToString();
                        var adr = line1.Split('=');
                        // adr[1] is the text after the first '=', so "BIODATA Pin=12" gives "12".
                        objemployee.DeviceCode = adr[1].ToString();
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));

                        Index = arrtemp[2].Replace("Index=", "");
                        if (FaceDeviceType == "Android")
                        {
                            if (arrtemp[1].ToString().Contains("No"))
                            {
                                Index = arrtemp[1].Replace("No=", "");
                            }
                        }

                        // A version without a dot gets ".0" appended: "12" becomes "12.0", while
                        // "12.1" stays as it is.
                        Expires = arrtemp[6].Replace("MajorVer=", "");
                        if (Expires.Contains("."))
                        {

                        }
                        else
                        {
                            Expires = Expires + ".0";
                        }

                        string EmployeeVeinTemp = arrtemp[9].Replace("Tmp=", "");
                        objbio.Biotype = "";
                        objbio.BiodataType = "";
                        // The whole line is searched, so these tests can match text in any field.
                        if (strData.Contains("Type=1"))
                        {
                            objbio.Biotype = "Fingerprint";
                            objbio.BiodataType = "1";
                        }
                        else if (strData.Contains("Type=8"))
                        {
                            objbio.Biotype = "Palm";
                            objbio.BiodataType = "8";
                        }
                        objbio.Version = Expires;
                        objbio.Valid = Convert.ToInt32(arrtemp[3].Replace("Valid=", ""));
                        objbio.BiodataIndex = Convert.ToInt32(Index);
                        objbio.BiodataTemplate = EmployeeVeinTemp;
                        objBiodata.Add(objbio);

                        int resultemployeeid = 0;
                        // A line whose code still contains the tag is not saved.
                        if (!(objemployee.DeviceCode.Contains("BIODATA Pin")))
                        {
                            DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref DeviceExpiryRule, ref DeviceExpiryRule_I);//Check employee

                            RtnError = new ErrorObj();

                            ServiceManagement.SaveEmployeeBioData(sSource, resultemployeeid, objBiodata, ref  RtnError, Application["GlobalPageRequestURL"].ToString(), objSlavedatview, objemployee.DeviceCode);

                            if (ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserPalms", DirPath))
                            {
                                return false;
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                RtnError = new ErrorObj();
                RtnError.Message = "AddUserPalms: " + ex.Message;
                ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserPalms", DirPath);
                return false;
            }
            objSlavedatview.Dispose();
            objSlavedatview = null;
            return true;
        }
        #endregion

        #region "Section to Add User Pic"
        /// <summary>
        /// Parses "USERPIC PIN=" lines (code, Size in the third field, Content in the fourth) and
        /// saves the content as the employee's picture; lines with empty content are skipped.
        /// Returns false at the first save error or on any exception.
        /// </summary>
        public bool AddUserPic(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId)
        {
            ErrorObj RtnError = new ErrorObj();

            string EmployeePhoto = "";
            int size = 0;

            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            DataView objSlavedatview = new DataView();
            if (Conversion.Val(MasterId) == 1)
            {
                ServiceManagement.GetSlaveDeviceListByMaster(ref objSlavedatview, DeviceId, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            }
            int i = 0;
            try
            {
                for (; i < lines.Length; i++)
                {
                    string[] lines1 = lines[i].Split('\t');

                    if (lines1[0].Contains("USERPIC PIN"))
                    {
                        Employee objemployee = new Employee();

                        RtnError = new ErrorObj();

                        lines[i] = lines[i].Replace("\t", "\t");
                        string[] arrtemp = lines[i].Split('\t');

                        objemployee.DeviceCode = arrtemp[0].Replace("USERPIC PIN=", "");
                        objemployee.DeviceCode = Strings.Trim(objemployee.DeviceCode.Replace("\n", ""));

                        size = Convert.ToInt32(arrtemp[2].Replace("Size=", ""));
                        EmployeePhoto = arrtemp[3].Replace("Content=", "");

                        int resultemployeeid = 0;
                        int EmployeeOptionsId = 0;
                        string DeviceExpiryRule = "";
                        int DeviceExpiryRule_I = 0;
                        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb(sSource, objemployee.DeviceCode, 1, ref resultemployeeid, ref RtnError, ref EmployeeOptionsId, Application["GlobalPageRequestURL"].ToString(), DeviceId, MasterId, ref DeviceExpiryRule, ref DeviceExpiryRule_I);//Check employee
                        RtnError = new ErrorObj();

                        if (EmployeePhoto != "")
                        {
                            ServiceManagement.SaveEmployeeBioPic(sSource, resultemployeeid, EmployeePhoto, ref RtnError, Application["GlobalPageRequestURL"].ToString(), objSlavedatview, objemployee.DeviceCode);


                            if (ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserPic", DirPath))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                RtnError = new ErrorObj();
                RtnError.Message = "AddUserPic: " + ex.Message;
                ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "AddUserPic", DirPath);
                RtnError = null;
                return false;
            }
            objSlavedatview.Dispose();
            objSlavedatview = null;

            return true;

        }
        #endregion

        #region "Write ErrorText1 and Write ErrorText2"
        /// <summary>
        /// Appends a line to ErrorFiles\TestUserData.txt under the application folder, creating the
        /// file if needed; any failure, such as a missing ErrorFiles folder, is swallowed.
        /// </summary>
        private static void WriteErrorText1(string str)
        {
            string ErrorDirPath = AppDomain.CurrentDomain.BaseDirectory + @"\ErrorFiles\TestUserData.txt";
            try
            {
                System.IO.StreamWriter test = Microsoft.VisualBasic.FileIO.FileSystem.OpenTextFileWriter(ErrorDirPath, true);
                test.WriteLine(str);
                test.Close();
            }
            catch (Exception Exc)
            {
            }
        }

        /// <summary>
        /// Works like WriteErrorText1 but appends to ErrorFiles\UserDump.txt.
        /// </summary>
        private static void WriteErrorText2(string str)
        {

            string ErrorDirPath = AppDomain.CurrentDomain.BaseDirectory + @"\ErrorFiles\UserDump.txt";
            try
            {
                System.IO.StreamWriter test = Microsoft.VisualBasic.FileIO.FileSystem.OpenTextFileWriter(ErrorDirPath, true);
                test.WriteLine(str);
                test.Close();
            }
            catch (Exception Exc)
            {
            }

        }
        #endregion

        #region "Section for DeleteUser"
        public bool DeleteUsersByUserpin(string SerialNo, string strData, string sSource, string DirPath, string DeviceId, string MasterId)
        {
            int i = 0;
            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            for (; i < lines.Length; i++)
            {
                string[] tabline = lines[i].Split('\t');
                if (Convert.ToString(tabline[0]) != "")
                {
                    ErrorObj RtnError = new ErrorObj();
                    string iUserpin = Strings.Trim(tabline[3]);
                    RtnError = new ErrorObj();
                    if (ErrorOccured(RtnError, lines[i] + "/" + strData, SerialNo, sSource, "DeleteUsersByUserpin", DirPath))
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        #endregion

        #region "Section for Get Parallel Database Export Details"

        /// <summary>
        /// Loads the parallel-database settings into a new object and publishes it to the static
        /// field only when the service call does not throw.
        /// </summary>
        public void GetParallelDatabaseExportDetails(string sSource)
        {
            ParallelDatabaseDetails objgetexportsettingsevent = new ParallelDatabaseDetails();
            ErrorObj objerrorobj = new ErrorObj();

            try
            {
                ServiceManagement.GetParallelDatabaseDetailsForWeb(ref objgetexportsettingsevent, ref objerrorobj, sSource, Application["GlobalPageRequestURL"].ToString());
                oParallelDatabaseDetails = objgetexportsettingsevent;
                ErrorMessage = objerrorobj.Message;

            }

            catch (Exception ex)
            {

            }

            objgetexportsettingsevent = null;
            objerrorobj = null;
        }

        #endregion

        #region "Section for GetFTPFormatSettings"

        /// <summary>
        /// EnableFTPSettings starts as "0", so a load that leaves it untouched keeps the export
        /// off. The object is published only when the call does not throw.
        /// </summary>
        public void GetFTPFormatSettings(string sSource)
        {
            FormatSettings objsettingsevent = new FormatSettings();
            objsettingsevent.EnableFTPSettings = "0";
            ErrorObj objerrorobj = new ErrorObj();


            try
            {

                ServiceManagement.GetFTPRecordsFormatGlobalPage(ref objerrorobj, ref objsettingsevent, sSource, Application["GlobalPageRequestURL"].ToString());
                oFTPFormatSettings = objsettingsevent;
                ErrorMessage = objerrorobj.Message;

            }

            catch (Exception ex)
            {

            }

        }



        #endregion

        #region "Section for GetSMS Details"

        /// <summary>
        /// Publishes the loaded SMS settings to the static field only when the service call does
        /// not throw.
        /// </summary>
        public void GetSMSDetails(string sSource)
        {
            SMSDetails objsmsevent = new SMSDetails();
            ErrorObj objerrorobj = new ErrorObj();



            try
            {


                ServiceManagement.GetSMSDetails(ref objerrorobj, ref objsmsevent, sSource, Application["GlobalPageRequestURL"].ToString());
                oSMSAlertDetails = objsmsevent;
                ErrorMessage = objerrorobj.Message;

            }

            catch (Exception ex)
            {

            }

        }
        #endregion

        #region "Section for Adding Device Logs"
        /// <summary>
        /// Records each "OPLOG" line of a payload, such as "OPLOG 4\t0\t&lt;time&gt;\t...": the
        /// number after "OPLOG " is the operation code and the third field is the time, rewritten
        /// as yyyy-MM-dd HH:mm:ss. Returns false at the first error message or exception. The
        /// last-piece rule of ExecuteOperation applies here too, so the final line is read only
        /// when a newline follows it.
        /// </summary>
        public bool AddDeviceOperationLogs(string strdata, string SerialNo, string sSource, string DirPath)
        {
            ErrorObj objerrobj = new ErrorObj();

            int OPCode = 0;
            string OpTime = "";
            strdata = strdata.Replace("\n", "\r\n");
            string[] arrLines = strdata.Split('\r');
            for (int i = 0; i < (arrLines.Length - 1); i++)
            {
                string[] arrLine = arrLines[i].Split('\t');


                if (arrLine[0].Contains("OPLOG"))
                {
                    try
                    {


                        // Convert.ToInt32 tolerates the leading "\n" left by the split, since it
                        // is whitespace.
                        OPCode = Convert.ToInt32((arrLine[0]).Replace("OPLOG ", ""));

                        OpTime = Convert.ToDateTime(arrLine[2]).ToString("yyyy-MM-dd HH:mm:ss");

                        ServiceManagement.AddDeviceOperationLogs(OPCode, OpTime, SerialNo, ref objerrobj, sSource, Application["GlobalPageRequestURL"].ToString());


                        if ((ErrorOccured(objerrobj, arrLines[i] + "/" + strdata, SerialNo, sSource, "AddDeviceOperationLogs", DirPath)))
                        {
                            return false;
                        }
                    }
                    catch (Exception ex)
                    {


                        return false;
                    }
                }
            }
            return true;
        }
        #endregion

        #region "Section for Executing Device Commands_AddUser"
        /// <summary>
        /// Queues one add-user command per slave row that has a non-empty serial number. The text
        /// is "C:UniqueId:DATA USER
        /// PIN=...\tName=...\tPri=...\tPasswd=...\tCard=...\tGrp=...\tVerify=0", then the expiry
        /// fields and a newline. Returns true in every path.
        /// </summary>
        public bool ExecuteDeviceCommands_AddUser(string UserPin, string UserName, string Privilege, string Password, string Card, string UserGroup, DataView objdataview, string sSource, string DeviceExpiryRule, string DeviceExpiryStartDate, string DeviceExpiryEndDate)
        {
            string Source = sSource;
            string GlobalPageRequestURL = Application["GlobalPageRequestURL"].ToString();

            string cardinput = "";

            foreach (System.Data.DataRowView objrow in objdataview)
            {
                DeviceCommand objCommand = new DeviceCommand();
                cardinput = "";
                if (Card != "")
                {

                    // A card containing at least one ASCII letter or digit is sent as given.
                    if (System.Text.RegularExpressions.Regex.IsMatch(Card, "[a-zA-Z0-9]"))
                    {
                        cardinput = Card;
                    }
                    else
                    {
                        CommonFunctions.ConvertToHex(Convert.ToInt32(Card), ref cardinput);
                    }
                }

                objCommand.DeviceCommand = "C:UniqueId:DATA USER PIN=" + UserPin + "\tName=" + UserName + "\tPri=" + Privilege + "\tPasswd=" + Password + "\tCard=" + cardinput + "\tGrp=" + UserGroup + "\tVerify=0";
                try
                {
                    // Rule "0" adds only "\tExpires=0"; any other rule also adds the start and end
                    // dates as yyyy-MM-dd. If a date does not parse, the exception is swallowed
                    // and the command goes out without any Expires field.
                    if (DeviceExpiryRule != "0")
                    {

                        objCommand.DeviceCommand = objCommand.DeviceCommand + "\tExpires=" + DeviceExpiryRule + "\tStartDatetime=" + Convert.ToDateTime(DeviceExpiryStartDate).ToString("yyyy-MM-dd") + "\tEndDatetime=" + Convert.ToDateTime(DeviceExpiryEndDate).ToString("yyyy-MM-dd");
                    }
                    else
                    {
                        objCommand.DeviceCommand = objCommand.DeviceCommand + "\tExpires=" + DeviceExpiryRule;
                    }
                }
                catch (Exception ex)
                {

                }

                objCommand.DeviceCommand = objCommand.DeviceCommand + "\n";
                objCommand.Type = "Add User";

                string DownLoadDate = "1900-01-01";
                string Createdon = DateTime.Now.ToString("yyyy-MM-dd HH:mm");

                // The title reads "Add User" and the pin, e.g. "Add User 12".
                objCommand.Title = objCommand.Type + " " + UserPin;
                ErrorObj objCommonServerError = new ErrorObj();
                int DeviceCommandId = 0;
                if (Convert.ToString(objrow["SerialNumber"]) != "")
                {
                    ServiceManagement.AddDeviceCommand(Convert.ToString(objrow["SerialNumber"]), objCommand, Createdon, DownLoadDate, ref objCommonServerError, Source, GlobalPageRequestURL, ref DeviceCommandId);
                }

            }

            return true;
        }
        #endregion

        #region "Section for UpdateDeviceAttendancePhotoStamp"
        /// <summary>
        /// Same pattern as UpdateDeviceTransactionStamp, for the attendance-photo stamp.
        /// </summary>
        public bool UpdateDeviceAttendancePhotoStamp(string SerialNumber, string PhotoStamp, string sSource)
        {
            ErrorObj RtnError = new ErrorObj();
            ServiceManagement.UpdateDevicePhotoStampBySerialNumber(SerialNumber, ref PhotoStamp, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());
            if ((Convert.ToString(RtnError.Message) != ""))
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        #endregion

        #region "Section for AddAttendance Photo"
        public bool AddAttendancePhoto(string SerialNumber, string strData, string sSource, string DirPath, byte[] Buffer, int DeviceId)
        {
            strData = strData.Replace("\n", "\r\n");
            string[] lines = strData.Split('\r');
            ErrorObj RtnError = new ErrorObj();

            // A payload with fewer than four lines throws here, outside the try, and the exception
            // ends the caller's photo stage.
            if (lines[3].Contains("CMD=uploadphoto"))
            {
                try
                {
                    RtnError = new ErrorObj();
                    DeviceLogs objLogDetails = new DeviceLogs();
                    string[] lines1 = lines[0].Replace("PIN=", "").Split('-');
                    if (lines1.Length == 2)
                    {
                        // This piece still starts with the "\n" from the split; Convert.ToInt32
                        // ignores that whitespace.
                        int Length = Convert.ToInt32((lines[2]).Replace("size=", ""));
                        objLogDetails.DeviceEmpCode = (lines1[1]).ToString().Replace(".jpg", "");
                        // The stamp must be exactly yyyyMMddHHmmss; anything else throws and is
                        // handled by the catch below.
                        DateTime DateTime1 = DateTime.ParseExact(lines1[0].ToString(), "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture);
                        objLogDetails.LogDateInString = DateTime1.ToString("yyyy-MM-dd HH:mm:ss");
                        objLogDetails.FileName = lines[0].Replace("PIN=", "");
                        // B is the number of header bytes before the image: a 1,200-byte buffer
                        // with size=1000 gives B = 200, and bytes 200–1199 are copied. The new
                        // array's length works out to exactly size.
                        var B = (Buffer.Length - Length);
                        byte[] dis = new byte[(Buffer.Length - 1 - B + 1)];
                        System.Array.Copy(Buffer, B, dis, 0, dis.Length);
                        ServiceManagement.UpdateAttendancePhoto(objLogDetails, dis, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString(), oParallelDatabaseDetails, ref dictVerifyMode);
                        // The error result is not checked, so this branch ends at the final return
                        // true.
                        ErrorOccured(RtnError, lines[0] + "/" + strData, SerialNumber, sSource, "AddAttendancePhoto", DirPath);
                    }
                    else
                    {
                        try
                        {
                            int Length = Convert.ToInt32((lines[2]).Replace("size=", ""));
                            // Photos without an employee code are stored with "0"; any failure
                            // here is swallowed and the method reports success.
                            objLogDetails.DeviceEmpCode = "0";
                            objLogDetails.DeviceId = DeviceId;
                            objLogDetails.DownloadDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                            DateTime DateTime1 = DateTime.ParseExact(lines1[0].Replace(".jpg", "").ToString(), "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture);
                            objLogDetails.LogDateInString = DateTime1.ToString("yyyy-MM-dd HH:mm:ss");
                            objLogDetails.FileName = lines[0].Replace("PIN=", "");
                            var B = (Buffer.Length - Length);
                            byte[] dis = new byte[(Buffer.Length - 1 - B + 1)];
                            System.Array.Copy(Buffer, B, dis, 0, dis.Length);
                            ServiceManagement.AddBlacklistedLogs(objLogDetails, dis, ref RtnError, sSource, Application["GlobalPageRequestURL"].ToString());

                        }
                        catch (Exception ex)
                        {
                        }

                        return true;
                    }

                }
                catch (Exception ex)
                {
                    // Failures in the employee branch are reported with the "AddUser: " prefix and
                    // return false, which keeps the row queued.
                    RtnError = new ErrorObj();
                    RtnError.Message = "AddUser: " + ex.Message;
                    ErrorOccured(RtnError, lines[0] + "/" + strData, SerialNumber, sSource, "AddAttendancePhoto", DirPath);
                    RtnError = null;
                    return false;
                }
            }
            return true;
        }
        #endregion

        #region "UploadLogs to Parallel Database"

        /// <summary>
        /// Prepares a value for a single-quoted SQL literal. Null becomes "" and single quotes are
        /// doubled ("it's" becomes "it''s"); for "My Sql" targets, backslashes are doubled first
        /// ("a\b" becomes "a\\b").
        /// </summary>
        private static string EscapeSqlValue(string value)
        {
            if (value == null)
            {
                return "";
            }
            if (oParallelDatabaseDetails != null && oParallelDatabaseDetails.DatabaseType == "My Sql")
            {
                value = value.Replace("\\", "\\\\");
            }
            return value.Replace("'", "''");
        }

        /// <summary>
        /// Builds an INSERT for the configured parallel table plus a "Select 1" lookup, and hands
        /// both to DeviceManagement with a connection string. A column is included only when its
        /// configured name is neither "" nor " ", and VALUES follows the column order. Table "T",
        /// employee column "Emp" and date-time column "DT" give "Insert Into T(Emp,DT)
        /// Values('E1','&lt;date&gt; 08:00:00') " and "Select 1 from T where Emp='E1'  and
        /// DT='&lt;date&gt; 08:00:00'". Errors come back through the ref ErrorMessage.
        /// </summary>
        public void UploadLogsToParallelDatabase(DeviceLogs objDeviceLogs, ref string ErrorMessage)
        {
            try
            {

                ErrorObj objerrorobj = new ErrorObj();
                Device objDevice = new Device();
                objDevice.DeviceId = objDeviceLogs.DeviceId;
                DeviceManagement.GetDeviceDetailsById(ref objDevice, ref objerrorobj);


                string sQuery = "Insert Into " + oParallelDatabaseDetails.TableName + "(";
                string sQuery1 = "Select 1 from " + oParallelDatabaseDetails.TableName;
                ErrorObj objErrObj = new ErrorObj();
                bool isEmployeeCode = false;

                // The single & evaluates both comparisons; with bool operands, the result is the
                // same as with &&.
                if (oParallelDatabaseDetails.EmployeeCode != "" & oParallelDatabaseDetails.EmployeeCode != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.EmployeeCode + ",";
                    // The employee code is the first WHERE condition; the device code takes that
                    // place only when no employee-code column is configured.
                    sQuery1 = sQuery1 + " where " + oParallelDatabaseDetails.EmployeeCode + "='" + EscapeSqlValue(objDeviceLogs.EmployeeCode) + "' ";
                    isEmployeeCode = true;
                }
                if (oParallelDatabaseDetails.EmployeeCodeInDevice != "" & oParallelDatabaseDetails.EmployeeCodeInDevice != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.EmployeeCodeInDevice + ",";
                    if (!isEmployeeCode)
                        sQuery1 = sQuery1 + " where " + oParallelDatabaseDetails.EmployeeCodeInDevice + "='" + EscapeSqlValue(objDeviceLogs.DeviceEmpCode) + "' ";
                }
                if (oParallelDatabaseDetails.LogDateTime != "" & oParallelDatabaseDetails.LogDateTime != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogDateTime + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogDateTime + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTimeFormat) + "'";
                }
                if (oParallelDatabaseDetails.LogDate != "" & oParallelDatabaseDetails.LogDate != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogDate + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogDate + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateFormat) + "'";
                }
                if (oParallelDatabaseDetails.LogTime != "" & oParallelDatabaseDetails.LogTime != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogTime + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogTime + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTimeFormat) + "'";
                }
                if (oParallelDatabaseDetails.DownloadDate != "" & oParallelDatabaseDetails.DownloadDate != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.DownloadDate + ",";
                }
                if (oParallelDatabaseDetails.LogDateTime2 != "" & oParallelDatabaseDetails.LogDateTime2 != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogDateTime2 + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogDateTime2 + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTime2Format) + "'";
                }
                if (oParallelDatabaseDetails.LogDate2 != "" & oParallelDatabaseDetails.LogDate2 != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogDate2 + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogDate2 + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDate2Format) + "'";
                }
                if (oParallelDatabaseDetails.LogTime2 != "" & oParallelDatabaseDetails.LogTime2 != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.LogTime2 + ",";
                    sQuery1 = sQuery1 + " and " + oParallelDatabaseDetails.LogTime2 + "='" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTime2Format) + "'";
                }
                if (oParallelDatabaseDetails.Direction != "" & oParallelDatabaseDetails.Direction != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.Direction + ",";
                }
                if (oParallelDatabaseDetails.WorkCode != "" & oParallelDatabaseDetails.WorkCode != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.WorkCode + ",";
                }
                if (oParallelDatabaseDetails.SerialNumb != "" & oParallelDatabaseDetails.SerialNumb != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.SerialNumb + ",";
                }
                if (oParallelDatabaseDetails.DeviceShortName != "" & oParallelDatabaseDetails.DeviceShortName != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.DeviceShortName + ",";
                }
                if (oParallelDatabaseDetails.DeviceId != "" & oParallelDatabaseDetails.DeviceId != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.DeviceId + ",";
                }
                if (oParallelDatabaseDetails.VerifyMode != "" & oParallelDatabaseDetails.VerifyMode != " ")
                {
                    sQuery = sQuery + oParallelDatabaseDetails.VerifyMode + ",";
                }
                if ((oParallelDatabaseDetails.IsReservedField1 != 0) && (oParallelDatabaseDetails.ReservedField1 != "") & (oParallelDatabaseDetails.ReservedField1 != " "))
                {
                    sQuery = sQuery + oParallelDatabaseDetails.ReservedField1 + ",";
                }
                if ((oParallelDatabaseDetails.IsReservedField2 != 0) && (oParallelDatabaseDetails.ReservedField2 != "") & (oParallelDatabaseDetails.ReservedField2 != " "))
                {
                    sQuery = sQuery + oParallelDatabaseDetails.ReservedField2 + ",";
                }
                // Cutting off the last comma closes the column list.
                sQuery = sQuery.Remove(sQuery.LastIndexOf(","));
                sQuery = sQuery + ") ";
                sQuery = sQuery + "Values(";

                if (oParallelDatabaseDetails.EmployeeCode != "" & oParallelDatabaseDetails.EmployeeCode != " ")
                {
                    if (objDeviceLogs.EmployeeCode != "")
                    {
                        sQuery = sQuery + "'" + EscapeSqlValue(objDeviceLogs.EmployeeCode) + "',";
                    }
                }
                if (oParallelDatabaseDetails.EmployeeCodeInDevice != "" & oParallelDatabaseDetails.EmployeeCodeInDevice != " ")
                {
                    sQuery = sQuery + "'" + EscapeSqlValue(objDeviceLogs.DeviceEmpCode) + "',";
                }
                if (oParallelDatabaseDetails.LogDateTime != "" & oParallelDatabaseDetails.LogDateTime != " ")
                {
                    string DateTime = Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTimeFormat);
                    sQuery = sQuery + "'" + DateTime + "',";
                }
                if (oParallelDatabaseDetails.LogDate != "" & oParallelDatabaseDetails.LogDate != " ")
                {
                    sQuery = sQuery + "'" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateFormat) + "',";
                }
                if (oParallelDatabaseDetails.LogTime != "" & oParallelDatabaseDetails.LogTime != " ")
                {
                    sQuery = sQuery + "'" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTimeFormat) + "',";
                }
                if (oParallelDatabaseDetails.DownloadDate != "" & oParallelDatabaseDetails.DownloadDate != " ")
                {
                    sQuery = sQuery + "'" + Convert.ToDateTime(objDeviceLogs.DownloadDate).ToString(oParallelDatabaseDetails.DownloadDateFormat) + "',";
                }
                if (oParallelDatabaseDetails.LogDateTime2 != "" & oParallelDatabaseDetails.LogDateTime2 != " ")
                {
                    string datetime2 = Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDateTime2Format);
                    sQuery = sQuery + "'" + datetime2 + "',";
                }
                if (oParallelDatabaseDetails.LogDate2 != "" & oParallelDatabaseDetails.LogDate2 != " ")
                {
                    sQuery = sQuery + "'" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogDate2Format) + "',";
                }
                if (oParallelDatabaseDetails.LogTime2 != "" & oParallelDatabaseDetails.LogTime2 != " ")
                {
                    sQuery = sQuery + "'" + Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString(oParallelDatabaseDetails.LogTime2Format) + "',";
                }
                if (oParallelDatabaseDetails.Direction != "" & oParallelDatabaseDetails.Direction != " ")
                {
                    // "in" maps to InValue; anything else, including the empty direction set by
                    // the JSON log stage, maps to OutValue.
                    sQuery = sQuery + "'" + (objDeviceLogs.DeviceDirection == "in" ? oParallelDatabaseDetails.InValue : oParallelDatabaseDetails.OutValue) + "',";
                }
                if (oParallelDatabaseDetails.WorkCode != "" & oParallelDatabaseDetails.WorkCode != " ")
                {
                    // The work code is inserted without quotes.
                    sQuery = sQuery + objDeviceLogs.WorkCode + ",";
                }
                if (oParallelDatabaseDetails.SerialNumb != "" & oParallelDatabaseDetails.SerialNumb != " ")
                {
                    sQuery = sQuery + "'" + EscapeSqlValue(objDevice.SerialNumber) + "',";
                }
                if (oParallelDatabaseDetails.DeviceShortName != "" & oParallelDatabaseDetails.DeviceShortName != " ")
                {
                    sQuery = sQuery + "'" + EscapeSqlValue(objDevice.DeviceSName) + "',";
                }
                if (oParallelDatabaseDetails.DeviceId != "" & oParallelDatabaseDetails.DeviceId != " ")
                {
                    sQuery = sQuery + "'" + objDevice.DeviceId + "',";
                }
                if (oParallelDatabaseDetails.VerifyMode != "" & oParallelDatabaseDetails.VerifyMode != " ")
                {
                    sQuery = sQuery + "'" + EscapeSqlValue(objDeviceLogs.VerifyModeName) + "',";
                }
                if ((oParallelDatabaseDetails.IsReservedField1 != 0) && (oParallelDatabaseDetails.ReservedField1 != "") & (oParallelDatabaseDetails.ReservedField1 != " "))
                {
                    // Reserved values are inserted as configured, without quotes, so the setting
                    // must already be literal SQL text such as 'A' or 5.
                    sQuery = sQuery + "" + oParallelDatabaseDetails.ReservedField1Value + ",";
                }
                if ((oParallelDatabaseDetails.IsReservedField2 != 0) && (oParallelDatabaseDetails.ReservedField2 != "") & (oParallelDatabaseDetails.ReservedField2 != " "))
                {
                    sQuery = sQuery + "" + oParallelDatabaseDetails.ReservedField2Value + ",";
                }
                sQuery = sQuery.Remove(sQuery.LastIndexOf(","));
                sQuery = sQuery + ") ";

                string strConnectionString = "";
                string ProviderName = "";

                // The stored password is decrypted with Encryption64 before it goes into the
                // connection string.
                string dbPassword = Encryption64.Decrypt(oParallelDatabaseDetails.DatabasePassword, "YOUR_ENCRYPTION_KEY");

                if (oParallelDatabaseDetails.DatabaseType == "Oracle")
                {
                    ProviderName = "OraOLEDB.Oracle";
                    // Oracle uses an OLE DB provider and a full connect descriptor built from the
                    // server, port and service name.
                    string DataSourceString = "(DESCRIPTION=(ADDRESS_LIST=" + "(ADDRESS=(PROTOCOL=TCP)(HOST=" + oParallelDatabaseDetails.ServerName + ")(PORT=" + oParallelDatabaseDetails.Port + ")))" + "(CONNECT_DATA=(SERVICE_NAME=" + oParallelDatabaseDetails.Service + ")))";
                    strConnectionString = "Provider=" + ProviderName + ";" +
                "User ID= " + Strings.Trim(oParallelDatabaseDetails.DatabaseUserName) + ";" +
                "password= " + dbPassword + ";" +
                "Data Source= " + DataSourceString + "";
                }
                else if (oParallelDatabaseDetails.DatabaseType == "MS SQL Server")
                {
                    // An empty user name selects Windows integrated security; otherwise the user
                    // name and password are used.
                    string dbauthuntication = Convert.ToString(oParallelDatabaseDetails.DatabaseUserName == "" ? "Windows Authentication" : "SQL Server Authentication");
                    string providertype = "sqloledb";
                    // The provider name starts as "sqloledb" and may be replaced by
                    // GetSQLProviderType.
                    CommonFunctions.GetSQLProviderType(ref providertype);
                    string connectionString = providertype;
                    if (dbauthuntication != "Windows Authentication")
                    {
                        ProviderName = connectionString;
                        strConnectionString = "Provider=" + ProviderName + ";Server=" +
                        oParallelDatabaseDetails.ServerName + ";database=" + oParallelDatabaseDetails.DatabaseName + ";uid=" +
                        oParallelDatabaseDetails.DatabaseUserName + ";password=" + dbPassword;
                    }
                    else
                    {
                        ProviderName = connectionString;
                        strConnectionString = "Provider=" + ProviderName + ";Server=" +
                        oParallelDatabaseDetails.ServerName + ";database=" + oParallelDatabaseDetails.DatabaseName +
                        ";Integrated Security  = true;Integrated Security  = sspi";
                    }
                }
                else if (oParallelDatabaseDetails.DatabaseType == "My Sql")
                {
                    // MySQL uses an ODBC connection string; any other database type leaves the
                    // connection string empty.
                    strConnectionString = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" + oParallelDatabaseDetails.ServerName + ";Port=" + oParallelDatabaseDetails.Port + ";DATABASE=" + oParallelDatabaseDetails.DatabaseName + ";UID=" + oParallelDatabaseDetails.DatabaseUserName + ";PASSWORD=" + dbPassword + ";";

                }

                objErrObj.Message = "";


                if (oParallelDatabaseDetails.DatabaseType == "My Sql")
                {
                    // MySQL goes through its own DeviceManagement method, and all other types
                    // share the generic one.
                    DeviceManagement.AddDeviceLogsToParallelMySqlDatabase(sQuery, sQuery1, strConnectionString, ref objErrObj);
                }
                else
                {
                    DeviceManagement.AddDeviceLogsToParallelDatabase(sQuery, sQuery1, strConnectionString, ref objErrObj);
                }
                ErrorMessage = objErrObj.Message;
            }

            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
            }

        }

        /// <summary>
        /// Queues the same "ADDUSER" command for every slave row, on the "MUAI" channel. The text
        /// is the Base64Encode forms of pin and name, then the card and "0", each followed by ";".
        /// When a face is present and decrypts to non-empty text, that text and ";" are appended; a
        /// decryption failure is swallowed, and the command is sent without the face part.
        /// </summary>
        public void ExecuteDeviceCommands_AddUserToMAIDevice(string UserPin, string UserName, string Card, string Face, DataView objdataview)
        {
            ErrorObj objCommonServerError = new ErrorObj();
            DeviceCommand objCommand = new DeviceCommand();
            string cardinput = "";
            if (Card != "")
            {
                cardinput = Card;
            }

            objCommand.Title = "Add User";
            objCommand.Type = "ADDUSER";

            string DownLoadDate = "1900-01-01";
            string Createdon = DateTime.Now.ToString("yyyy-MM-dd HH:mm");

            objCommand.Title = objCommand.Title + " " + UserPin;
            objCommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) + ";";
            objCommand.DeviceCommand += eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserName) + ";";
            objCommand.DeviceCommand += Card + ";";
            objCommand.DeviceCommand += "0;";

            string plainTextBytes;
            try
            {
                if (Face != "")
                {
                    plainTextBytes = "";
                    plainTextBytes = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(Face, "YOUR_ENCRYPTION_KEY");

                    string finalString = null;
                    finalString = plainTextBytes;

                    if (finalString != "")
                    {
                        objCommand.DeviceCommand += finalString + ";";
                    }

                }
            }
            catch (Exception ex)
            {
            }
            // A single command object, built once above, is queued for every row.
            foreach (var objrow in objdataview)
            {
                string SerialNumber = Convert.ToString(((System.Data.DataRowView)(objrow))["SerialNumber"]);
                int DeviceCommandId = 0;

                DeviceManagement.AddDeviceCommand(SerialNumber, objCommand, Createdon, DownLoadDate, ref objCommonServerError, ref DeviceCommandId, "MUAI");
            }
        }
        #endregion

        #region "Section for SFTP Employee Import"
        /// <summary>
        /// Rebuilds the header row by joining the parsed fields with commas and compares it with
        /// the fixed 13-column header. The match is exact, so a different case or order, extra
        /// columns, or spaces around names set the error message. The parser has already removed
        /// quotes, so a quoted header still matches.
        /// </summary>
        public void CheckHeader(string[] Str, ref ErrorObj ObjError)
        {
            string strHeader = "EmployeeCode,EmployeeName,DOJ,Gender,Status,Company,Division,Department,SubDepartment,Designation,Location,LWD,DOC";
            int i = 0;
            string strFileHeader = "";
            for (; Str.Length > i; i++)
            {
                strFileHeader = strFileHeader + Str[i].ToString() + ",";
            }
            // TrimEnd drops every trailing comma, so a header ending in extra empty columns still
            // matches.
            strFileHeader = strFileHeader.TrimEnd(',');
            if (strHeader != strFileHeader)
            {
                ObjError.Message = "File Header does not Valid.";
            }
        }

        /// <summary>
        /// Maps one CSV row to an Employee by position: 0 code, 1 name, 2 joining date, 3 gender, 4
        /// status, 5 company, 6 division, 7 department, 8 sub-department, 9 designation, 10
        /// location, 11 leaving date, 12 confirmation date. The device code is set to the employee
        /// code. Validation problems are reported through ObjError.Message, and a row with fewer
        /// than eleven fields throws at column 5.
        /// </summary>
        public void GetEmployeevalueFromCSVFile(string[] Str, ref Employee objemployee, MasterSettings ObjMasterSettingsSFTP, ref ErrorObj ObjError)
        {
            objemployee.EmployeeCode = Strings.Trim(Convert.ToString(Str[0]));
            objemployee.EmployeeName = Strings.Trim(Convert.ToString(Str[1]));
            objemployee.DeviceCode = "";
            if (objemployee.DeviceCode == "")
            {
                objemployee.DeviceCode = objemployee.EmployeeCode;
            }

            string strDateFormat = "";
            // Dates are passed through the server culture's short date pattern and parsed back,
            // which drops any time of day.
            strDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
            try
            {
                DateTime dtJoining = DateTime.Parse(Strings.Trim(Convert.ToString(Str[2])));
                string strJoining = dtJoining.ToString(strDateFormat);
                // A missing or unparseable joining date falls back to the default set in the
                // catch.
                objemployee.DOJ = Convert.ToDateTime(AdjustValue(strJoining, "1900-01-01", "Date"));
            }
            catch (Exception ex)
            {
                objemployee.DOJ = Convert.ToDateTime("1900-01-01");
            }

            try
            {
                objemployee.Gender = Strings.Trim(Convert.ToString(Str[3]));
                // Only "F" becomes Female; every other value, including "f" or an empty cell,
                // becomes Male.
                if (objemployee.Gender == "F")
                {
                    objemployee.Gender = "Female";
                }
                else
                {
                    objemployee.Gender = "Male";
                }
            }
            catch (Exception ex)
            {
                objemployee.Gender = "Male";
            }

            try
            {
                objemployee.Status = Strings.Trim(Str[4].ToString());
                // Only "Terminated" becomes Resigned; every other status becomes Working.
                if (objemployee.Status == "Terminated")
                {
                    objemployee.Status = "Resigned";
                }
                else
                {
                    objemployee.Status = "Working";
                }
            }
            catch (Exception ex)
            {
                objemployee.Status = "Working";
            }

            objemployee.CompanySName = Strings.Trim(Convert.ToString(Str[5]));
            objemployee.Division = Strings.Trim(Convert.ToString(Str[6]));
            objemployee.DepartmentSName = Strings.Trim(Convert.ToString(Str[7]));
            objemployee.SubDepartment = Strings.Trim(Convert.ToString(Str[8]));
            objemployee.Designation = Strings.Trim(Convert.ToString(Str[9]));
            objemployee.Location = Strings.Trim(Convert.ToString(Str[10]));
            objemployee.DOR = Convert.ToDateTime("3000-01-01");
            try
            {
                // The leaving date is read only for resigned employees; everyone else keeps the
                // far-future default, as does a resigned row whose date does not parse.
                if (objemployee.Status == "Resigned")
                {
                    objemployee.DOR = Convert.ToDateTime(AdjustValue(Str[11], "3000-01-01", "Date"));
                }
            }
            catch (Exception ex)
            {
                objemployee.DOR = Convert.ToDateTime("3000-01-01");
            }

            if (objemployee.DOR.ToString() != "")
            {
                objemployee.DOR = Convert.ToDateTime(objemployee.DOR.ToString(strDateFormat));
            }

            try
            {
                DateTime dtConfirmation = DateTime.Parse(Strings.Trim(Convert.ToString(Str[12])));
                string strConfirmation = dtConfirmation.ToString(strDateFormat);
                objemployee.DOC = Convert.ToDateTime(AdjustValue(strConfirmation, "1900-01-01", "Date"));
            }
            catch (Exception ex)
            {
                objemployee.DOC = Convert.ToDateTime("1900-01-01");
            }

            objemployee.Grade = "";
            objemployee.Team = "";
            objemployee.CategorySName = "Default";
            objemployee.EmployementType = "";
            objemployee.HolidayGroup = -1;
            objemployee.ShiftRosterMasterName = "";
            objemployee.EmployeeRFIDNumber = "";

            if (objemployee.DOJ.ToString() != "")
            {
                objemployee.DOJ = Convert.ToDateTime(objemployee.DOJ.ToString(strDateFormat));
            }
            if (objemployee.DOC.ToString() != "")
            {
                objemployee.DOC = Convert.ToDateTime(objemployee.DOC.ToString(strDateFormat));
            }

            if (objemployee.CompanySName == "")
            {
                objemployee.CompanySName = "Default";
            }
            if (objemployee.DepartmentSName == "")
            {
                objemployee.DepartmentSName = "Default";
            }
            if (objemployee.CategorySName == "")
            {
                objemployee.CategorySName = "Default";
            }

            if (objemployee.EmployementType == "")
            {
                objemployee.EmployementType = "Permanent";
            }
            else if (objemployee.EmployementType == "permanent")
            {
                objemployee.EmployementType = "Permanent";
            }

            if (objemployee.Gender == "male")
            {
                objemployee.Gender = "Male";
            }
            else if (objemployee.Gender == "female")
            {
                objemployee.Gender = "Female";
            }
            else if (objemployee.Gender == "")
            {
                objemployee.Gender = "Male";
            }

            // An empty code is rejected; a non-empty code must be all digits unless the master
            // settings allow alphanumeric codes.
            if (objemployee.EmployeeCode != "")
            {
                if (!ObjMasterSettingsSFTP.IsAlphaNumericEmployeeCode && !CommonFunctions.ValidateNumeric(objemployee.EmployeeCode))
                {
                    ObjError.Message = "Employee Code Should be Numeric only.";
                }
            }
            else
            {
                ObjError.Message = "Employee code cannot be empty.";
            }

            objemployee.DeviceExpiryRule = 0;
            objemployee.DeviceExpirySartDate = "2000-01-01";
            objemployee.DeviceExpiryEndDate = "2025-01-01";
        }

        /// <summary>
        /// Returns InValue's text when DataType is "Date" and the text parses as a date, and
        /// DefaultValue otherwise. ("bad", "1900-01-01", "Date") gives the default, and any
        /// DataType other than "Date" also gives the default. The parsed value is discarded, so a
        /// valid input comes back in its original text form.
        /// </summary>
        public string AdjustValue(object InValue, string DefaultValue, string DataType)
        {
            string strValue = "";
            if (DataType == "Date")
            {
                try
                {
                    if (Information.IsDBNull(InValue))
                    {
                        strValue = DefaultValue;
                    }
                    else
                    {
                        Convert.ToDateTime(InValue);
                        strValue = Convert.ToString(InValue);
                    }
                }
                catch (Exception ex)
                {
                    strValue = DefaultValue;
                }
            }
            if (Strings.Trim(strValue) == "")
            {
                strValue = DefaultValue;
            }
            return strValue;
        }
        #endregion
    }

}
