using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the captions of the navigation tree nodes.
    /// </summary>
    public struct ETreeNodes
    {
        /// <summary>
        /// The node for creating a new total.
        /// </summary>
        public const String NEW_TOTAL = "Create New Total";

        /// <summary>
        /// The node listing the saved totals.
        /// </summary>
        public const String TOTALS_LIST = "View Saved Totals";

        /// <summary>
        /// The node for creating a new trend.
        /// </summary>
        public const String NEW_TREND = "Create New Trend";

        /// <summary>
        /// The node listing the saved trends.
        /// </summary>
        public const String TRENDS_LIST = "View Saved Trends";

        /// <summary>
        /// The node for creating a new warning.
        /// </summary>
        public const String NEW_WARNING = "New Warning";

        /// <summary>
        /// The node listing the saved warnings.
        /// </summary>
        public const String WARNINGS_LIST = "Saved Warnings";
    }
}
