using System;
using System.Linq;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the total and trend database identifiers for totals or tredns that only pull data from WELNENIX patient information.
    /// </summary>
    public struct ETotalsOnlyNames
    {
        /// <summary>
        /// The identifier for total number of active patients, which only pull data from WELNENIX patient information.
        /// </summary>
        public const String WELNENIX_TOTALS_ONLY = "'Number of Active Patients'";
    }
}
