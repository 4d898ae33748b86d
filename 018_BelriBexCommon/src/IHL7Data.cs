/*
 * Joins the HL7 demographic, scheduling, table, reporting, post-back and library contracts into
 * one type, and adds connection state, shared and practice connection setup, synchronization start
 * and an update-message callback.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.Utilities;

namespace BelriBex.Common
{
    /// <summary>
    /// Combines all HL7 data operations.
    /// </summary>
    [ComVisible(false)]
    public interface IHL7Data : IPatientDemographics, IScheduling, IHL7Tables, IHL7Reporting, IHL7PostBack, IHL7SyncLibraries
    {
        eTargetSystem ConnectionType { get; set; }

        int ConnectionsInPractice { get; set; }

        int CurrentConnectionCount { get; set; }

        DateTime CurrentTriggerProcessDate { get; set; }

        /// <summary>
        /// Nullable, so mapping can be on, off or not yet known.
        /// </summary>
        bool? EnableMapping { get; set; }

        /// <summary>
        /// The same delegate type can be attached through this event or through
        /// SetUpdateMessageCallBack.
        /// </summary>
        event Utils.SetUpdateMessageEvent UpdateMessageEvent;

        /// <summary>
        /// These take CLoginInfo, not the LogOnInfo used by the dashboard contract.
        /// </summary>
        bool TestPracticeConnection(CLoginInfo li);

        void SetPracticeConnectionString(CLoginInfo Info);

        bool TestSharedConnection(CLoginInfo Info);

        void SetSharedDataConnectionString(CLoginInfo Info);

        void StartSynchronization();

        void SetUpdateMessageCallBack(Utils.SetUpdateMessageEvent e);
    }
}
