using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the name strings of the tables contained in the cps_dashboard database.
    /// </summary>
    public struct ETableNames
    {
        /// <summary>
        /// The user settings table name.
        /// </summary>
        public const String USER_OPTIONS = "DashboardUserOptions";

        /// <summary>
        /// The dashboard version table name.
        /// </summary>
        public const String VERSIONS = "DashboardVersions";

        /// <summary>
        /// The dashboard profiles table name.
        /// </summary>
        public const String PROFILES = "DashboardProfiles";

        /// <summary>
        /// The practice mapping table name.
        /// </summary>
        public const String PRACTICE_WINDOW_MAPPING = "DashboardPracticeWindowMapping";

        /// <summary>
        /// The chosen warning setting table name.
        /// </summary>
        public const String SELECTED_WARNINGS = "DashboardSelectedWarnings";

        /// <summary>
        /// The chosen totals table name.
        /// </summary>
        public const String SELECTED_TOTALS = "DashboardSelectedTotals";

        /// <summary>
        /// The date category table name.
        /// </summary>
        public const String DATE_OPTIONS = "DashboardDateOptions";

        /// <summary>
        /// The trend category options table name.
        /// </summary>
        public const String SELECTED_TRENDS = "DashboardSelectedTrends";

        /// <summary>
        /// The saved trend category options table name.
        /// </summary>
        public const String SAVED_TRENDS = "DashboardSavedTrends";

        /// <summary>
        /// The combination of available tredns and total options table name.
        /// </summary>
        public const String AVAILABLE_TRENDS_AND_TOTALS = "DashboardAvailableTrendsAndTotals";

        /// <summary>
        /// The total options table name.
        /// </summary>
        public const String TOTALS_TO_AVAILABLE_TRENDS_AND_TOTALS = "DashboardTotalsToAvailableTrendsAndTotals";

        /// <summary>
        /// The available trend options table name.
        /// </summary>
        public const String TRENDS_TO_AVAILABLE_TRENDS_AND_TOTALS = "DashboardTrendsToAvailableTrendsAndTotals";

        /// <summary>
        /// The profile list table name.
        /// </summary>
        public const String PROFILE_LIST = "DashboardProfileList";

        /// <summary>
        /// The practice password table name.
        /// </summary>
        public const String MWPWD = "mwpwd";

        /// <summary>
        /// The logged in users option table name.
        /// </summary>
        public const String LOGGED_IN_USERS = "LoggedInUsers";

        /// <summary>
        /// The mwlio.adt table name.
        /// </summary>
        public const String MWLIO = "mwlio.adt";

        /// <summary>
        /// The mwddf.add table name
        /// </summary>
        public const String MWDDF_ADD = "mwddf.add";

        /// <summary>
        /// The total trend results table.  Holds the necessary informatio to graph trends.
        /// </summary>
        public const String TOTAL_TREND_RESULT = "TotalTrendResult";

        /// <summary>
        /// The storage place for all calculated totals table name.
        /// </summary>
        public const String TOTAL_DISPLAY = "TotalDisplay";

        /// <summary>
        /// The record of logins to CPS:Dashboard.
        /// </summary>
        public const String LOGIN_HISTORY = "Login History";
    }
}
