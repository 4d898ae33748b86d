using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the total trend result immediate child columns.
    /// </summary>
    public struct ETotalTrendResultColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "Id";

        /// <summary>
        /// The total trend identifier column name.
        /// </summary>
        public const String TOTAL_TREND_ID = "TotalTrendId";

        /// <summary>
        /// The start date column name.
        /// </summary>
        public const String DATE_START = "DateStart";

        /// <summary>
        /// The end date column name.
        /// </summary>
        public const String DATE_END = "DateEND";

        /// <summary>
        /// The total column name.
        /// </summary>
        public const String TOTAL = "Total";

        /// <summary>
        /// The total trend category name column name.
        /// </summary>
        public const String CATEGORY_NAME = "TrendCategoryName";
    }
}
