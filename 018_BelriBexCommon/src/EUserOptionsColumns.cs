using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the user options table columns.
    /// </summary>
    public struct EUserOptionsColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "ID";

        /// <summary>
        /// The refresh rate column name.
        /// </summary>
        public const String REFRESH_RATE = "RefreshRate";

        /// <summary>
        /// The grouping column name.
        /// </summary>
        public const String GROUP_BY = "GroupBy";

        /// <summary>
        /// The calendar setting column name.
        /// </summary>
        public const String CALENDAR_SETTING = "CalendarSettings";

        /// <summary>
        /// The fiscal year start column name.
        /// </summary>
        public const String FISCAL_START = "FiscalStart";

        /// <summary>
        /// The date filter column name.
        /// </summary>
        public const String DATE_FILTER = "DateFilter";

        /// <summary>
        /// The creation date column name.
        /// </summary>
        public const String DATE_CREATED = "DateCreated";

        /// <summary>
        /// The modification date column name.
        /// </summary>
        public const String DATE_MODIFIED = "DateModified";
    }
}
