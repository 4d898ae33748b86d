using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Creates and updates the shared dashboard tables.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardTables
    {
        void CreateSharedDashboardTables();

        /// <summary>
        /// Returns false when the shared tables lag the installed version; call UpdateDatabase
        /// then.
        /// </summary>
        bool DatabaseUpToDate();

        void UpdateDatabase();

        /// <summary>
        /// Tests for a table by name in the shared database.
        /// </summary>
        bool TableExists(String tableName);
    }
}
