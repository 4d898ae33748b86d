/*
 * Reads practice data for the dashboard: logged-in users, single and bulk totals, trend results,
 * provider, user and chart lookups, and warnings, mostly keyed by a practice mapping id.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads totals, trends, warnings and lookups from a practice database.
    /// </summary>
    [ComVisible(false)]
    public interface IPractice
    {
        DashboardTables.LoggedInUsersDataTable GetLoggedInUsersForPractice(Guid mappingId, LogOnInfo info);

        int GetNumberOfLoggedInUsers(Guid mappingId, LogOnInfo info);

        bool RunPracticeScripts(Guid mappingId);

        /// <summary>
        /// Gives one total as a double, shaped by the date filter, calendar choice and fiscal
        /// start.
        /// </summary>
        double GetTotalForPractice(Guid mappingId, Guid profileId, Guid selectedTotalId, Guid totalCategoryId, EDateFilter filter, ECalendar calendarFilter, DateTime fiscalStart);

        /// <summary>
        /// The bulk totals and the trend results both take their inputs as one QueryParameters
        /// object.
        /// </summary>
        DashboardTables.TotalDisplayDataTable GetAllTotalsForPractice(QueryParameters parameters);

        DashboardTables.TotalTrendResultDataTable GetTotalTrendResultsForPractice(QueryParameters parameters);

        DashboardTables.ProvidersDataTable GetProviders(Guid mappingId);

        DashboardTables.UsersDataTable GetUsers(Guid mappingId);

        DashboardTables.ChartNumbersDataTable GetChartNumbers(Guid mappingId);

        /// <summary>
        /// Needs both a profile id and a mapping id, along with the same date inputs as
        /// GetTotalForPractice.
        /// </summary>
        DashboardTables.WarningsDataTable GetWarnings(Guid profileId, Guid mappingId, EDateFilter filter, ECalendar calendarFilter, DateTime fiscalStart);
    }
}
