using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DrameTec.Scheduler
{
    /// <summary>
    /// The scheduler control, as far as this folder's files use it: UserSettings.Save writes a
    /// user's settings through UserSettingsDataSource (the page sets its ConnectionString,
    /// ProviderName, UpdateCommand and the 11 named UpdateParameters, and a SelectCommand to read
    /// them); GetUserSettings hands out the settings bound to it. The calendar views, event
    /// storage and client scripts of the control are not part of this folder.
    /// </summary>
    public class Scheduler : Control
    {
        private readonly SqlDataSource userSettingsDataSource = new SqlDataSource();

        public SqlDataSource UserSettingsDataSource
        {
            get { return userSettingsDataSource; }
        }

        /// <summary>
        /// One user's settings, bound to this scheduler so that their Save writes them back through
        /// UserSettingsDataSource. When the data source has a SelectCommand (with a "UserID"
        /// parameter), the stored row is read first; the bound dates are read back from the text
        /// that Save writes.
        /// </summary>
        public UserSettings GetUserSettings(int userID)
        {
            UserSettings settings = new UserSettings();
            settings.Commit(this, userID);
            if (string.IsNullOrEmpty(userSettingsDataSource.SelectCommand))
                return settings;
            userSettingsDataSource.SelectParameters["UserID"].DefaultValue = userID.ToString();
            DataView rows = (DataView)userSettingsDataSource.Select(DataSourceSelectArguments.Empty);
            if (rows == null || rows.Count == 0)
                return settings;
            DataRowView row = rows[0];
            settings.Language = row["Language"].ToString();
            settings.Timezone = Convert.ToInt32(row["Timezone"]);
            settings.DateFormat = row["DateFormat"].ToString();
            if (row["TimeFormat"].ToString() != "")
                settings.TimeFormat = row["TimeFormat"].ToString() == "12h" ? TimeFormats.TwelveHours : TimeFormats.TwentyFourHours;
            settings.ShowWeekend = Convert.ToInt32(row["ShowWeekend"]) != 0;
            settings.setWeekStart(Convert.ToInt32(row["WeekStart"]));
            settings.setDefaultView(Convert.ToInt32(row["DefaultView"]));
            settings.CustomViewDayNumber = Convert.ToInt32(row["CustomViewDayNumber"]);
            DateTime date;
            if (DateTime.TryParse(row["BoundStartDate"].ToString(), out date))
                settings.setBoundStartDate(date);
            if (DateTime.TryParse(row["BoundEndDate"].ToString(), out date))
                settings.setBoundEndDate(date);
            return settings;
        }

        /// <summary>
        /// Whether the settings data source is set up to reach a database: it has a connection
        /// string and an update command.
        /// </summary>
        internal bool succeedInitDatabase
        {
            get
            {
                return !string.IsNullOrEmpty(userSettingsDataSource.ConnectionString)
                    && !string.IsNullOrEmpty(userSettingsDataSource.UpdateCommand);
            }
        }
    }

    /// <summary>A scheduled event, as carried by the Scheduler*EventArg classes.</summary>
    public class Event
    {
    }

    /// <summary>An event category, as carried by the Scheduler*CategoryArg classes.</summary>
    public class Category
    {
    }

    /// <summary>The view a user's scheduler opens on (UserSettings stores 0 to 5 in this order).</summary>
    public enum DefaultViews { Day, Week, Month, CustomView, Agenda, Settings }

    /// <summary>12-hour ("12h") or 24-hour ("24h") clock.</summary>
    public enum TimeFormats { TwelveHours, TwentyFourHours }
}
