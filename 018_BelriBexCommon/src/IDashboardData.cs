/*
 * Joins the dashboard table, profile, settings, wizard, date option and practice contracts into
 * one type, and adds connection-string setup for the shared and practice databases plus dropping
 * tables.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Combines all dashboard data operations.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardData : IDashboardTables, IDashboardProfiles, IDashboardSettings, IDashboardWizard, IDashboardDateOptions, IPractice
    {
        /// <summary>
        /// Each Set call has a matching Test call that takes the same arguments and returns a bool.
        /// </summary>
        void SetSharedDataConnectionString(LogOnInfo info);

        bool TestSharedConnection(LogOnInfo info);

        /// <summary>
        /// The practice connection is chosen by the mapping id together with the selected
        /// available-practice row.
        /// </summary>
        void SetPracticeConnectionString(Guid mappingId, LogOnInfo info, DashboardTables.DashboardAvailablePracticesRow selectedPractice);

        bool TestPracticeConnection(Guid mappingId, LogOnInfo info, DashboardTables.DashboardAvailablePracticesRow selectedPractice);

        void DropTables();
    }
}
