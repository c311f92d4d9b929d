using System;
using System.IO;
using System.Threading;
using System.Web;

namespace RequestLoggerExample
{
    /// <summary>
    /// Every HttpApplication instance calls Init, but the static timer means only the first one
    /// starts ticking; later instances share it.
    /// </summary>
    public class RequestLoggerModule : IHttpModule
    {
        protected static Timer timer;
        protected static object someAction = new object();

        void IHttpModule.Init(HttpApplication application)
        {
            // Create the Timer in one of the Init events.
            if (timer == null)
            {
                // Set the timer so that it ticks every 5 seconds.
                TimerCallback callback = new TimerCallback(ProcessSomething);
                int dueTime = 0;
                int interval = 5000;
                // A due time of zero fires the first write immediately, then every 5000 ms on a
                // thread-pool thread.
                timer = new Timer(callback, null, dueTime, interval);
            }
        }

        protected void ProcessSomething(object state)
        {
            // Ticks can overlap if a write is slow, so the shared lock serialises appends to the
            // file.
            lock (someAction)
            {
                try
                {
                    using (StreamWriter sw = new StreamWriter(@"C:\log.txt", true))
                    {
                        sw.WriteLine(DateTime.Now.ToString());
                    }
                }
                catch (IOException)
                {
                    // The file is in use elsewhere; skip this tick and try again on the next one.
                }
                catch (UnauthorizedAccessException)
                {
                    // The file cannot be accessed; skip this tick and try again on the next one.
                }
            }
        }

        public void Dispose()
        {
        }
    }
}
