/*
 * Holds one user's scheduler preferences in private fields and exposes them as typed properties.
 * The properties translate between the stored codes (ints, and the strings "12h"/"24h") and the
 * DefaultViews, TimeFormats and DayOfWeek enums. Internal raw-code getters and setters let code in
 * the assembly load and read the stored values directly. Commit binds the object to a Scheduler
 * and a user ID. Only after that can Save push every field into the scheduler's user-settings data
 * source as update parameters and run the update.
 */
using System;


namespace DrameTec.Scheduler

{
    public class UserSettings

    {

        private int DataUserID = 0;

        private string DataLanguage = "";

        private int DataTimezone = 0;

        private string DataDateFormat = "";

        private string DataTimeFormat = "";

        private int DataDefaultView = 1;

        private int DataCustomViewDayNumber = 4;

        /// <summary>
        /// Stored as an int flag. The only assignments are this 0 and the ShowWeekend setter, so it
        /// is always 0 or 1.
        /// </summary>
        private int DataShowWeekend = 0;

        /// <summary>
        /// Code 0 maps to Sunday. Codes 0 to 6 follow the same order as DayOfWeek's own numeric
        /// values.
        /// </summary>
        private int DataWeekStart = 0;



        /// <summary>
        /// Both bounds take the time at which the object is constructed, until setBoundStartDate or
        /// setBoundEndDate replaces them.
        /// </summary>
        private DateTime DataBoundStartDate = DateTime.Now;

        private DateTime DataBoundEndDate = DateTime.Now;



        /// <summary>
        /// Null until Commit runs. Save returns false while it is null.
        /// </summary>
        private Scheduler scheduler;



        public int UserID

        {

            get { return this.DataUserID; }

        }



        public DefaultViews DefaultView

        {

            get

            {

                // Codes outside 0 to 5, such as a raw value stored through setDefaultView, fall
                // back to Week rather than failing.
                switch (DataDefaultView)

                {

                    case 0:

                        return DefaultViews.Day;

                    case 1:

                        return DefaultViews.Week;

                    case 2:

                        return DefaultViews.Month;

                    case 3:

                        return DefaultViews.CustomView;

                    case 4:

                        return DefaultViews.Agenda;

                    case 5:

                        return DefaultViews.Settings;

                    default:

                        return DefaultViews.Week;

                }

            }

            set

            {

                // An enum value without a case leaves the stored code unchanged.
                switch (value)

                {

                    case DefaultViews.Day:

                        DataDefaultView = 0;

                        break;

                    case DefaultViews.Week:

                        DataDefaultView = 1;

                        break;

                    case DefaultViews.Month:

                        DataDefaultView = 2;

                        break;

                    case DefaultViews.CustomView:

                        DataDefaultView = 3;

                        break;

                    case DefaultViews.Agenda:

                        DataDefaultView = 4;

                        break;

                    case DefaultViews.Settings:

                        DataDefaultView = 5;

                        break;

                    default:

                        break;

                }

            }

        }



        public int CustomViewDayNumber

        {

            get { return this.DataCustomViewDayNumber; }

            set { this.DataCustomViewDayNumber = value; }

        }



        public string Language

        {

            get { return this.DataLanguage; }

            set { this.DataLanguage = value; }

        }



        public int Timezone

        {

            get { return this.DataTimezone; }

            set { this.DataTimezone = value; }

        }



        public string DateFormat

        {

            get { return this.DataDateFormat; }

            set { this.DataDateFormat = value; }

        }



        public TimeFormats TimeFormat

        {

            get

            {

                // The field starts as an empty string, so before any value is set the getter
                // reports TwentyFourHours. Only the exact strings "12h" and "24h" are recognised.
                switch (this.DataTimeFormat)

                {

                    case "12h":

                        return TimeFormats.TwelveHours;

                    case "24h":

                        return TimeFormats.TwentyFourHours;

                    default:

                        return TimeFormats.TwentyFourHours;

                }

            }

            set

            {

                // Only the two named formats are stored. Any other TimeFormats value leaves
                // DataTimeFormat as it was.
                switch (value)

                {

                    case TimeFormats.TwelveHours:

                        DataTimeFormat = "12h";

                        break;

                    case TimeFormats.TwentyFourHours:

                        DataTimeFormat = "24h";

                        break;

                }

            }

        }



        public DayOfWeek WeekStart

        {

            get

            {

                switch (DataWeekStart)

                {

                    case 0:

                        return DayOfWeek.Sunday;

                    case 1:

                        return DayOfWeek.Monday;

                    case 2:

                        return DayOfWeek.Tuesday;

                    case 3:

                        return DayOfWeek.Wednesday;

                    case 4:

                        return DayOfWeek.Thursday;

                    case 5:

                        return DayOfWeek.Friday;

                    case 6:

                        return DayOfWeek.Saturday;

                    default:

                        return DayOfWeek.Sunday;

                }

            }

            set

            {

                switch (value)

                {

                    case DayOfWeek.Sunday:

                        DataWeekStart = 0;

                        break;

                    case DayOfWeek.Monday:

                        DataWeekStart = 1;

                        break;

                    case DayOfWeek.Tuesday:

                        DataWeekStart = 2;

                        break;

                    case DayOfWeek.Wednesday:

                        DataWeekStart = 3;

                        break;

                    case DayOfWeek.Thursday:

                        DataWeekStart = 4;

                        break;

                    case DayOfWeek.Friday:

                        DataWeekStart = 5;

                        break;

                    case DayOfWeek.Saturday:

                        DataWeekStart = 6;

                        break;

                }

            }

        }



        public bool ShowWeekend

        {

            // Convert.ToBoolean on an int yields true for any nonzero value. Convert.ToInt32 maps
            // true to 1 and false to 0.
            get { return Convert.ToBoolean(this.DataShowWeekend); }

            set { this.DataShowWeekend = Convert.ToInt32(value); }

        }



        public DateTime BoundStartDate

        {

            get { return this.DataBoundStartDate; }

        }



        public DateTime BoundEndDate

        {

            get { return this.DataBoundEndDate; }

        }



        /// <summary>
        /// Must run before Save can succeed. It supplies the Scheduler whose data source Save
        /// writes through, and the user ID that Save passes as the UserID parameter.
        /// </summary>
        internal void Commit(Scheduler s, int userid)

        {

            this.scheduler = s;

            DataUserID = userid;

        }



        /// <summary>
        /// Stores the raw code without checking it. The DefaultView getter treats codes outside 0
        /// to 5 as Week.
        /// </summary>
        internal void setDefaultView(int code)

        {

            DataDefaultView = code;

        }



        internal int getDefaultView()

        {

            return DataDefaultView;

        }



        /// <summary>
        /// Also unchecked. A code such as 9 is stored as given and reads back through WeekStart as
        /// Sunday.
        /// </summary>
        internal void setWeekStart(int code)

        {

            DataWeekStart = code;

        }



        internal int getWeekStart()

        {

            return DataWeekStart;

        }



        /// <summary>
        /// Returns the stored int, not the bool, so callers get 0 or 1.
        /// </summary>
        internal int getShowWeekend()

        {

            return DataShowWeekend;

        }



        internal void setBoundStartDate(DateTime startDate)

        {

            DataBoundStartDate = startDate;

        }



        internal void setBoundEndDate(DateTime endDate)

        {

            DataBoundEndDate = endDate;

        }





        /// <summary>
        /// Returns false without touching the data source when Commit has not bound a scheduler or
        /// the scheduler's succeedInitDatabase flag is false. Otherwise it copies every field,
        /// converted to text, into the update parameter of the same name and runs Update. It
        /// returns true only when Update reports at least one affected row.
        /// </summary>
        public bool Save()

        {

            if (scheduler != null)

            {

                if (scheduler.succeedInitDatabase)

                {

                    // Values go in as parameter DefaultValue strings. Every name used here must be
                    // defined in the data source's UpdateParameters.
                    scheduler.UserSettingsDataSource.UpdateParameters["UserID"].DefaultValue = DataUserID.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["Language"].DefaultValue = DataLanguage;

                    scheduler.UserSettingsDataSource.UpdateParameters["Timezone"].DefaultValue = DataTimezone.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["DateFormat"].DefaultValue = DataDateFormat;

                    scheduler.UserSettingsDataSource.UpdateParameters["TimeFormat"].DefaultValue = DataTimeFormat;

                    scheduler.UserSettingsDataSource.UpdateParameters["ShowWeekend"].DefaultValue = DataShowWeekend.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["WeekStart"].DefaultValue = DataWeekStart.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["DefaultView"].DefaultValue = DataDefaultView.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["CustomViewDayNumber"].DefaultValue = DataCustomViewDayNumber.ToString();

                    // DateTime.ToString() formats with the current culture, so the text written
                    // for both bounds depends on the server's culture settings.
                    scheduler.UserSettingsDataSource.UpdateParameters["BoundStartDate"].DefaultValue = DataBoundStartDate.ToString();

                    scheduler.UserSettingsDataSource.UpdateParameters["BoundEndDate"].DefaultValue = DataBoundEndDate.ToString();

                    int i = scheduler.UserSettingsDataSource.Update();

                    // Update returns an affected-row count. For example, a count of 0 makes Save
                    // return false, and 1 or more returns true.
                    if (i > 0) return true;

                    else return false;

                }

                else return false;

            }

            else return false;

        }

    }

}
