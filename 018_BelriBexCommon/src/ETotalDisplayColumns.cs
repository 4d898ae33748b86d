using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the total display's immediate child columns.
    /// </summary>
    public struct ETotalDisplayColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "Id";

        /// <summary>
        /// The calculated name column name.
        /// </summary>
        public const String NAME = "Name";

        /// <summary>
        /// The alculated value column name.
        /// </summary>
        public const String VALUE = "Value";
    }
}
