namespace DrameTec.EasyMenu_Pro
{
    /// <summary>
    /// Version and licence values read by EasyMenu. This is the full (non-trial) build, like
    /// DrameTec.Show's Constants: a full build carries no evaluation dates, so neither evaluation
    /// limit has been passed and EasyMenu's two trial checks draw nothing.
    /// </summary>
    internal class Constants
    {
        /// <summary>
        /// Year and month give the events script name (easy_menu_events_200905.js) and, with the
        /// number, ComponentVersion ("3.2009.5.1"). The values follow the example in EasyMenu.cs.
        /// </summary>
        public static int version_year = 2009;
        public static int version_month = 5;
        public static int version_number = 1;

        public static bool isTrial = false;
        /// <summary>True once the first evaluation limit has passed (trial builds only).</summary>
        public static bool FirstExpirationDate = false;
        /// <summary>True once the second evaluation limit has passed (trial builds only).</summary>
        public static bool SecondExpirationDate = false;
    }
}
