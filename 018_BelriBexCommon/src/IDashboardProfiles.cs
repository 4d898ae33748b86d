/*
 * Reads dashboard profiles and the totals, trends, warnings and practice mappings selected for
 * each, checks a profile log-on, and deletes a profile. Lookups are keyed by Guid and return typed
 * tables or rows.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads and removes dashboard profiles and their selections.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardProfiles
    {
        DashboardTables.DashboardProfilesDataTable GetProfiles();

        DashboardTables.DashboardProfileListDataTable GetProfileList();

        /// <summary>
        /// Takes a profile name and password and gives only a true or false answer.
        /// </summary>
        bool LogOntoProfile(String profile, String password);

        /// <summary>
        /// Returns a single row; GetProfileTableByProfileId below takes the same id but returns the
        /// table form.
        /// </summary>
        DashboardTables.DashboardProfilesRow GetProfileByProfileId(Guid profileId);

        DashboardTables.DashboardProfilesDataTable GetProfileTableByProfileId(Guid profileId);

        DashboardTables.DashboardPracticeWindowMappingDataTable GetPracticeWindowMappingForProfileId(Guid profileId);

        /// <summary>
        /// Keyed by mapping id, while the method above it is keyed by profile id.
        /// </summary>
        DashboardTables.DashboardPracticeWindowMappingRow GetPracticeMappingForMappingId(Guid mappingId);

        DashboardTables.DashboardSelectedTotalsDataTable GetSelectedTotalsForProfileId(Guid profileId);

        DashboardTables.DashboardSelectedTrendsDataTable GetSelectedTrendsForProfileId(Guid profileId);

        DashboardTables.DashboardSelectedWarningsDataTable GetSelectedWarningsForProfileId(Guid profileId);

        /// <summary>
        /// These two return link-table rows that join a profile's selections to the available
        /// trends and totals.
        /// </summary>
        DashboardTables.DashboardTotalsToAvailableTrendsAndTotalsDataTable GetSelectedTotalsFromAvailable(Guid profileId);

        DashboardTables.DashboardTrendsToAvailableTrendsAndTotalsDataTable GetSelectedTrendsFromAvailable(Guid profileId);

        /// <summary>
        /// Same return type as GetSelectedTotalsFromAvailable, but filtered by a total id instead
        /// of a profile id.
        /// </summary>
        DashboardTables.DashboardTotalsToAvailableTrendsAndTotalsDataTable GetSelectedTotalsFromAvailableForTotalId(Guid totalId);

        void DeleteProfile(Guid profileId);
    }
}
