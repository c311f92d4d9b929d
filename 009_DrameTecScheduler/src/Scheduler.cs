using System.Web.UI;
using System.Web.UI.WebControls;

namespace DrameTec.Scheduler
{
    /// <summary>
    /// The scheduler control, as far as this folder's files use it: UserSettings.Save writes a
    /// user's settings through UserSettingsDataSource (the page sets its ConnectionString,
    /// ProviderName, UpdateCommand and the 11 named UpdateParameters). The calendar views, event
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
