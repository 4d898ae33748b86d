/*
 * Maintains the HL7 tables: creating them, connections and port checks, triggers, messages,
 * cleaning and indexing, table counts, raw SQL runs, and the library mapping settings and values.
 * Many calls fill a caller-supplied ArrayList or a ref argument rather than returning data.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Maintains the HL7 connection, trigger, message and mapping tables.
    /// </summary>
    [ComVisible(false)]
    public interface IHL7Tables
    {
        void CreateHL7Tables(CLoginInfo Info);

        void CreateSharedHL7Tables(CLoginInfo Info);

        void GetActivity(CActivityInfo Info);

        void SetActivity(CActivityInfo Info);

        /// <summary>
        /// Takes the list to fill from the caller rather than returning a new one.
        /// </summary>
        void GetConnections(String DatabaseName, String Server, ArrayList Connections);

        /// <summary>
        /// Returns a bool and also passes a server name back through the ref argument.
        /// </summary>
        bool CheckPortConflicts(CConnectionInfo ci, ref String OtherServer);

        /// <summary>
        /// The connection comes back through the ref argument, looked up by its int id.
        /// </summary>
        void GetConnection(int ID, ref CConnectionInfo ci);

        void CreateConnection(CConnectionInfo ci);

        void UpdateConnection(CConnectionInfo ci);

        void DeleteConnection(int id);

        bool CheckConnectionUpdated(int ID, DateTime Time);

        bool PracticeIDExists(String ID);

        /// <summary>
        /// The flag asks for delete-message triggers to be handled first.
        /// </summary>
        void GetTriggers(eTriggerStatus Status, ArrayList Triggers, bool bProcessDeleteMsgFirst);

        void UpdateTrigger(CTrigger Trigger);

        void SetTriggerStatus(String triggerID, eTriggerStatus status);

        void CreateTrigger(CTrigger Trigger);

        void GetTrigger(String TriggerID, ref CTrigger trig);

        void GetS12Trigger(int IntID, ref CTrigger trig);

        void SetS12RepeatTriggerToProcessed(int AptID);

        void GetMessages(eMessageStatus Status, eMessageDirection Direction, bool Ignore, ArrayList Messages, int ConCount, String Name);

        void GetFailedMessagesForConnection(String ConnectionName, eMessageDirection d, ArrayList Messages, int ConCount, String Name);

        bool HasFailedMessages(String ConnectionName);

        /// <summary>
        /// Returns an int, while the batch version below takes an ArrayList of messages.
        /// </summary>
        int CreateMessage(CMessage Message);

        int CreateBigAssMessage(ArrayList messages);

        void UpdateMessage(CMessage Message, bool UpdateStatusOnly);

        bool HasDeleteApptTrigger();

        /// <summary>
        /// Its flag has the shape of the result from HasDeleteApptTrigger above.
        /// </summary>
        bool CleanHL7TriggersWithInSameCycle(bool bHasDeleteApptTrigger);

        /// <summary>
        /// Each clean and index call below reports success as a bool, one table per call.
        /// </summary>
        bool CleanHL7Tables();

        bool CleanHL7TriggerTable();

        bool CleanHL7MessagesTable();

        bool CleanHL7MessageDataTable();

        bool IndexHL7TriggerTable();

        bool IndexHL7MessagesTable();

        bool IndexHL7MessageDataTable();

        int GetTableCount(String tableName);

        /// <summary>
        /// The bool picks between the shared and the practice side for the statement.
        /// </summary>
        bool RunScalar(CLoginInfo conn, String strSQL, bool sharedOrPractice);

        SharedDb.HL7SmackSettingsDataTable GetSmackSettings(eLibraries library);

        /// <summary>
        /// Values are read per library and per core product, and set below as a core value paired
        /// with an EMR value.
        /// </summary>
        SharedDb.HL7SmackDataTable GetSmackValue(eLibraries library, EProducts coreProduct);

        void SetSmackValue(String coreValue, String eMRValue, eLibraries library);
    }
}
