/*
 * Backs the profile setup wizard: it saves or updates a profile together with all its linked
 * selections in one call, lists available practices, trends, totals and date options, and checks a
 * practice log-on.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Supports the profile setup wizard.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardWizard
    {
        /// <summary>
        /// Takes the profile, its practice mappings, selected totals, selected trends, both link
        /// tables to the available trends and totals, and selected warnings, as seven typed tables.
        /// </summary>
        void SaveWizard(DashboardTables.DashboardProfilesDataTable profile, DashboardTables.DashboardPracticeWindowMappingDataTable practiceMapping, DashboardTables.DashboardSelectedTotalsDataTable selectedTotals, DashboardTables.DashboardSelectedTrendsDataTable selectedTrends, DashboardTables.DashboardTotalsToAvailableTrendsAndTotalsDataTable totalsToAvailableTrendsAndTotals, DashboardTables.DashboardTrendsToAvailableTrendsAndTotalsDataTable trendsToAvailableTrendsAndTotals, DashboardTables.DashboardSelectedWarningsDataTable selectedWarnings);

        /// <summary>
        /// Takes the same seven tables, in the same order, as SaveWizard.
        /// </summary>
        void UpdateWizard(DashboardTables.DashboardProfilesDataTable profile, DashboardTables.DashboardPracticeWindowMappingDataTable practiceMapping, DashboardTables.DashboardSelectedTotalsDataTable selectedTotals, DashboardTables.DashboardSelectedTrendsDataTable selectedTrends, DashboardTables.DashboardTotalsToAvailableTrendsAndTotalsDataTable totalsToAvailableTrendsAndTotals, DashboardTables.DashboardTrendsToAvailableTrendsAndTotalsDataTable trendsToAvailableTrendsAndTotals, DashboardTables.DashboardSelectedWarningsDataTable selectedWarnings);

        DashboardTables.DashboardAvailablePracticesDataTable GetAvailablePractices();

        /// <summary>
        /// Needs the shared LogOnInfo plus the practice name and that practice's own user name and
        /// password.
        /// </summary>
        bool LogOntoPractice(LogOnInfo info, String practice, String practiceUserName, String practicePassword);

        DashboardTables.DashboardAvailableTrendsAndTotalsDataTable GetAvailableTrendsAndTotals();

        /// <summary>
        /// Overload of the parameterless version with a numeric flag.
        /// </summary>
        DashboardTables.DashboardAvailableTrendsAndTotalsDataTable GetAvailableTrendsAndTotals(bool numeric);

        DashboardTables.DashboardDateOptionsDataTable GetDateOptions();

        /// <summary>
        /// Returns one available trend or total row for the given id.
        /// </summary>
        DashboardTables.DashboardAvailableTrendsAndTotalsRow GetAvailableTrendForId(Guid availableTrendsAndTotalsId);
    }
}
