/*
 * Keeps a table that a timer replaces every ten seconds and logs each refresh time to a text file.
 * Init must run before Dispose, because Init creates both the table and the timer that Dispose
 * uses. Timer ticks run on thread-pool threads and take turns on a static lock.
 */
using System;
using System.Data;
using System.IO;
using System.Threading;
using System.Web;

namespace RequestLoggerExample
{
    public class CacheModule : IHttpModule
    {
        /// <summary>
        /// Static, so refreshes from every CacheModule instance run one at a time.
        /// </summary>
        private static object synclock = new object();
        private long interval = 10 * 1000; //Interval in miliseconds.        
        private Timer timer;
        private DataTable dtSubCategoriesCache;

        void IHttpModule.Init(HttpApplication context)
        {
            dtSubCategoriesCache = new DataTable();

            // A due time of 0 starts the first refresh at once, and later ones follow every 10000
            // ms.
            timer = new Timer(new TimerCallback(RefreshCache), null, 0, interval);
        }

        private void RefreshCache(object sender)
        {
            lock (synclock)
            {
                dtSubCategoriesCache = RetrieveSubCategories();
                WriteToLog("Refreshed at " + DateTime.Now.ToString("dd MMMM yyyy HH:mm:ss"));
            }
        }

        private DataTable RetrieveSubCategories()
        {
            DataTable _dt = new DataTable();

            return _dt;

        }

        private void WriteToLog(string content)
        {
            try
            {
                // The second argument true appends to the file and creates it if it does not
                // exist.
                using (StreamWriter sw = new StreamWriter(@"C:\refreshlog.txt", true))
                {
                    sw.WriteLine(content);
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
        }

        public void Dispose()
        {
            // Stops this instance's timer and clears only this instance's table.
            timer.Dispose();
            dtSubCategoriesCache.Clear();
            dtSubCategoriesCache = null;
        }
    }
}
