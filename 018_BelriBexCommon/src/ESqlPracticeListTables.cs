using System;
using System.Collections.Generic;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the name strings of the tables contained in the cps_dashboard database.
    /// </summary>
    public struct ESqlPracticeListTables
    {
        /// <summary>
        /// The Practice List table name.
        /// </summary>
        public const String PRACTICE_LIST = "Practice List";

        /// <summary>
        /// The Practice Lst Setting table name.
        /// </summary>
        public const String PRACTICE_SETTINGS = "Practice Lst Setting";

        /// <summary>
        /// The Logged in User table name.
        /// </summary>
        public const String LOGGED_IN_USERS = "Logged In User";
    }
}
