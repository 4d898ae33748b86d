using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the name strings of the stored procedure parameters used with the cps_practice database.
    /// </summary>
    public struct EStoredProcParameters
    {
        /// <summary>
        /// Used for identifying a particular provider.
        /// </summary>
        public const String PROVIDER_CODE = "Provider Code";

        /// <summary>
        /// Used for identifying a patient's chart.
        /// </summary>
        public const String CHART_NUMBER = "Chart Number";

        /// <summary>
        /// Used for identifying a particular user.
        /// </summary>
        public const String USER_CODE = "User Code";

        /// <summary>
        /// The start date of the calculation period.
        /// </summary>
        public const String DATE_FROM = "Date From";

        /// <summary>
        /// The end date of the calculation period.
        /// </summary>
        public const String DATE_TO = "Date To";

        /// <summary>
        /// Used when calculating totals or trends.
        /// </summary>
        public const String INTERVAL = "Interval";

        /// <summary>
        /// Used to calculate totals or trends at specific dates or within a range of dates.
        /// </summary>
        public const String INTERVAL_SPECIFIC = "IntervalSpecific";

        /// <summary>
        /// Used in totals and trend calculations to specify between date ranges or specific dates.
        /// </summary>
        public const String INTERVAL_TYPE = "IntervalType";

        /// <summary>
        /// Used to identify a particular resource (ie: examination room).
        /// </summary>
        public const String RESOURCE = "Resouce";
    }
}
