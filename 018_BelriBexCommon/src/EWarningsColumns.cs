using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the warnings table columns.
    /// </summary>
    public struct EWarningsColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "Id";

        /// <summary>
        /// The warning column name.
        /// </summary>
        public const String WARNING = "Warning";
    }
}
