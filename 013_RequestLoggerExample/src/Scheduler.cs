/*
 * Starts two repeating timers that call static job methods, one daily and one every minute, and
 * both first run as soon as Scheduler_Start is called. The minute job appends the current time to
 * a log file.
 */
using System;
using System.IO;
using System.Threading;
using System.Web;


namespace RequestLoggerExample
{
    public sealed class Jobs
    {
        //Run Jobs.DailyJob() each 24 hour
        public static void DailyJob(object state)
        {
        }

        //Run Jobs.HourlyJob() each 60 second
        public static void HourlyJob(object state)
        {
            // Appends rather than overwrites, so each run adds one timestamp line.
            using (StreamWriter sw = new StreamWriter(@"C:\log.txt", true))
            {
                sw.WriteLine(DateTime.Now.ToString());
            }
        }
    }

    /// <summary>
    /// Static fields hold the timers, so they stay reachable once Scheduler_Start
    /// returns.
    /// </summary>
    public sealed class Scheduler
    {
        private static Timer timerItemDailyJob;
        private static Timer timerItemHourlyJob;

        public void Scheduler_Start()
        {
            TimerCallback timerDelegateDailyJob = new TimerCallback(Jobs.DailyJob);
            // A TimeSpan.Zero due time runs the daily job immediately and then every 24 hours.
            timerItemDailyJob = new Timer(timerDelegateDailyJob, null, TimeSpan.Zero, TimeSpan.FromHours(24));

            TimerCallback timerDelegateHourlyJob = new TimerCallback(Jobs.HourlyJob);
            timerItemHourlyJob = new Timer(timerDelegateHourlyJob, null, TimeSpan.Zero, TimeSpan.FromMinutes(1));
        }
    }
}
