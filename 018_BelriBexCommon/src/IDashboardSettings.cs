/*
 * Reads the dashboard user options table and writes the settings back as separate values.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads and stores the dashboard user settings.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardSettings
    {
        DashboardTables.DashboardUserOptionsDataTable GetSettings();

        /// <summary>
        /// Pairs such as calendarYear and fiscalYear come as separate flags, so the signature
        /// itself does not stop both or neither of a pair from being set.
        /// </summary>
        void SetSettings(int refreshRate, bool calendarYear, bool fiscalYear, DateTime fiscalDate, bool groupByPractice, bool groupByWindow, bool dateFrom, bool dateTo);
    }
}
