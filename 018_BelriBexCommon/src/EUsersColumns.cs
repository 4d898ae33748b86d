using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Identifies the users table columns.
    /// </summary>
    public struct EUsersColumns
    {
        /// <summary>
        /// The identifier column name.
        /// </summary>
        public const String ID = "Id";

        /// <summary>
        /// The user code column name.
        /// </summary>
        public const String CODE = "Code";

        /// <summary>
        /// The user name column name.
        /// </summary>
        public const String NAME = "Name";
    }
}
