using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using BelriBex.Common;
using BelriBex.Common.DataSets;
using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;

namespace HL7.DataLayer.SqlServerDL
{
    /// <summary>
    /// The members of the HL7 data-layer contract over the two SQL Server databases: the practice
    /// database (HL7Trigger, HL7Messages, HL7MessageData, [Pending Transaction] and the practice's
    /// patients, appointments and libraries) and the shared database (the connections in HL7Cons and
    /// the mapping tables HL7Smack and HL7SmackSettings).
    /// </summary>
    public partial class CSqlServer
    {
        private Utils.SetUpdateMessageEvent t;
        private SharedDb.HL7SmackSettingsDataTable SmackSettings;
        private SharedDb.HL7SmackDataTable smackedValues;
        private Dictionary<string, DataSet> patientCache;

        private const string TriggerColumns = "ID, CharID, IntID, Status, TableType, CreateDt, LastProcessedDt, CaseID, ErrorMsg, HL7MsgType, " +
            "EventType, MergeSequence, MergeReference, UserCode, ProviderCode, DiagnosisCode, ProcedureCode, FacilityCode, CreatedBy";

        /// <summary>A message's row with its data.</summary>
        private const string SelectMessages = "SELECT m.*, d.CompressedMessageData FROM HL7Messages m " +
            "LEFT JOIN HL7MessageData d ON d.ID = m.MessageDataID WHERE ";

        private static readonly XmlSerializer ConnectionSerializer = new XmlSerializer(typeof(CConnectionInfo));

        public CSqlServer()
        {
            InitializeComponent();
        }

        public CSqlServer(IContainer container)
        {
            container.Add(this);
            InitializeComponent();
        }

        #region IHL7Data Members

        public eTargetSystem ConnectionType { get; set; }

        public int ConnectionsInPractice { get; set; }

        public int CurrentConnectionCount { get; set; }

        public DateTime CurrentTriggerProcessDate { get; set; }

        public bool? EnableMapping { get; set; }

        public event Utils.SetUpdateMessageEvent UpdateMessageEvent
        {
            add { t += value; }
            remove { t -= value; }
        }

        public bool TestPracticeConnection(CLoginInfo li)
        {
            return TestConnection(li);
        }

        public void SetPracticeConnectionString(CLoginInfo Info)
        {
            sqlPracticeConnection = new SqlConnection(ConnectionString(Info));
        }

        public bool TestSharedConnection(CLoginInfo Info)
        {
            return TestConnection(Info);
        }

        /// <summary>
        /// The shared data (the mapping tables) is read and written through this connection.
        /// </summary>
        public void SetSharedDataConnectionString(CLoginInfo Info)
        {
            sqlSharedConnection = new SqlConnection(ConnectionString(Info));
            CSharedData.GetSharedData().Parent = this;
        }

        /// <summary>
        /// Maps every code of the practice's libraries to the EMR's field size through the mapping
        /// table, storing each new pair, and reports each library done.
        /// </summary>
        public void StartSynchronization()
        {
            SynchronizeLibrary(eLibraries.Provider, GetAllProviders().Select(p => p.Code));
            SynchronizeLibrary(eLibraries.Facility, GetAllFacilities().Select(f => f.FacilityCode));
            SynchronizeLibrary(eLibraries.Procedure, GetAllProcedureCodes().Select(p => p.Code));
            SynchronizeLibrary(eLibraries.Diagnosis, GetAllDiagnosisCodes().Select(d => d.Code));
        }

        private void SynchronizeLibrary(eLibraries library, IEnumerable<string> codes)
        {
            CSharedData.GetSharedData().Parent = this;
            SharedDb.HL7SmackSettingsDataTable settings = CSharedData.GetSharedData().GetSmackSettings(library);
            SharedDb.HL7SmackDataTable values = CSharedData.GetSharedData().GetSmackValue(library, EProducts.WELNENIX);
            int count = 0;
            foreach (string code in codes)
            {
                string value = code;
                if (Smacker.SmackLibrary(ref value, ref values, settings, EProducts.WELNENIX, forceSmack: true, fromEMRtoPM: false))
                {
                    CSharedData.GetSharedData().SetSmackValue(code, value, library);
                    values.Rows.Add(library.ToString(), code, value);
                    count++;
                }
            }
            if (t != null)
                t(library + " library synchronized, " + count + " new values mapped.");
        }

        #endregion IHL7Data Members

        #region IPatientDemographics Members

        /// <summary>
        /// Fills the tables Patient (by chart number) and Case; with caching on, a patient is read
        /// once.
        /// </summary>
        public void GetPatient(string PatientID, int CaseID, Patient Patientds)
        {
            DataSet found;
            string key = PatientID + "/" + CaseID;
            if (patientCache == null || !patientCache.TryGetValue(key, out found))
            {
                found = new DataSet();
                found.Merge(Named(Table(sqlPracticeConnection, "SELECT * FROM Patient WHERE ChartNumber = @PatientID", "@PatientID", PatientID), "Patient"));
                found.Merge(Named(Table(sqlPracticeConnection, "SELECT * FROM [Case] WHERE CaseId = @CaseID", "@CaseID", CaseID), "Case"));
                if (patientCache != null)
                    patientCache[key] = found;
            }
            Patientds.Merge(found);
        }

        public void CachePatientData(bool bOn)
        {
            patientCache = bOn ? new Dictionary<string, DataSet>() : null;
        }

        public void GetPatientList(StringCollection PatientList)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT ChartNumber FROM Patient ORDER BY ChartNumber").Rows)
                PatientList.Add(Text(row, "ChartNumber"));
        }

        public void GetPatientList(StringCollection PatientList, DateTime dtStartFromDate)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT ChartNumber FROM Patient WHERE [Date Modified] >= @From ORDER BY ChartNumber",
                "@From", dtStartFromDate).Rows)
                PatientList.Add(Text(row, "ChartNumber"));
        }

        #endregion IPatientDemographics Members

        #region IScheduling Members

        /// <summary>
        /// Reads a repeating appointment (by its repeat ID) into the table RepeatingAppointment
        /// and its pattern into ri.
        /// </summary>
        public bool GetRepeatingAppointment(int AppointmentID, CRepeatInfo ri, Appointment Appointmentds)
        {
            DataTable table = Named(Table(sqlPracticeConnection, "SELECT * FROM [Repeating Appointment] WHERE [Repeat ID] = @ID", "@ID", AppointmentID),
                "RepeatingAppointment");
            Appointmentds.Merge(table);
            if (table.Rows.Count == 0)
                return false;
            DataRow row = table.Rows[0];
            ri.RepeatID = Number(row, "Repeat ID");
            ri.StartDate = Date(row, "Start Date");
            ri.EndDate = row["End Date"] == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(row["End Date"]);
            ri.Frequency = Text(row, "Frequency");
            ri.Interval = Number(row, "Interval");
            return true;
        }

        public bool GetSingleAppointment(int AppointmentID, Appointment Appointmentds)
        {
            DataTable table = Named(Table(sqlPracticeConnection, "SELECT * FROM [Scheduled Appointment] WHERE [Appointment ID] = @ID", "@ID", AppointmentID),
                "Appointment");
            Appointmentds.Merge(table);
            return table.Rows.Count > 0;
        }

        /// <summary>The new-appointment (S12) messages of a trigger for one connection.</summary>
        public void GetS12MessageData(CTrigger trigger, string ConnectionName, ArrayList Messages)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, SelectMessages + "m.TriggerID = @TriggerID AND m.[Connection] = @Connection AND m.EvtCode = @EvtCode ORDER BY m.ID",
                "@TriggerID", trigger.ID, "@Connection", ConnectionName, "@EvtCode", eHL7EventType.S12).Rows)
                Messages.Add(ToMessage(row));
        }

        /// <summary>
        /// The last message sent to a connection for the trigger's appointment (whatever trigger
        /// made it), whose data holds the chart the appointment had then; null when there is none.
        /// </summary>
        public CMessage GetRecentChartIDFromMessageData(CTrigger trigger, string ConnectionName)
        {
            DataTable table = Table(sqlPracticeConnection, "SELECT TOP 1 m.*, d.CompressedMessageData FROM HL7Messages m " +
                "JOIN HL7Trigger g ON g.ID = m.TriggerID LEFT JOIN HL7MessageData d ON d.ID = m.MessageDataID " +
                "WHERE g.IntID = @IntID AND g.TableType = @TableType AND m.[Connection] = @Connection ORDER BY m.ID DESC",
                "@IntID", trigger.IntID, "@TableType", trigger.TableType, "@Connection", ConnectionName);
            return table.Rows.Count == 0 ? null : ToMessage(table.Rows[0]);
        }

        /// <summary>Single (not repeating) appointments from StartTime through the window.</summary>
        public void GetSingleAppointmentList(DateTime StartTime, int WindowWidthDays, ArrayList AppointmentIDs)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT [Appointment ID] FROM [Scheduled Appointment] " +
                "WHERE [Start Time] >= @From AND [Start Time] < @To AND ISNULL([Repeat ID], 0) = 0 ORDER BY [Start Time]",
                "@From", StartTime, "@To", StartTime.AddDays(WindowWidthDays)).Rows)
                AppointmentIDs.Add(Number(row, "Appointment ID"));
        }

        /// <summary>The appointments that a repeating appointment made.</summary>
        public void GetSingleRepeatAppointmentList(int RepeatID, ArrayList AppointmentIDs)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT [Appointment ID] FROM [Scheduled Appointment] WHERE [Repeat ID] = @RepeatID ORDER BY [Start Time]",
                "@RepeatID", RepeatID).Rows)
                AppointmentIDs.Add(Number(row, "Appointment ID"));
        }

        /// <summary>The repeating appointments changed since luDate.</summary>
        public void GetRepeatingAppointmentList(DateTime luDate, ArrayList RptAppointmentIDs)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT [Repeat ID] FROM [Repeating Appointment] WHERE [Date Modified] >= @Since ORDER BY [Repeat ID]",
                "@Since", luDate).Rows)
                RptAppointmentIDs.Add(Number(row, "Repeat ID"));
        }

        public bool HasRptAppointmentExpired(int ApptID)
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM [Repeating Appointment] WHERE [Repeat ID] = @ID AND [End Date] < @Today",
                "@ID", ApptID, "@Today", DateTime.Today)) > 0;
        }

        /// <summary>The dates of a repeating appointment's appointments between the two dates.</summary>
        public void GetRepeatingAppointmentInstances(int RptApptID, DateTime StartDate, DateTime EndDate, StringCollection InstanceDates)
        {
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT [Start Time] FROM [Scheduled Appointment] " +
                "WHERE [Repeat ID] = @RepeatID AND [Start Time] >= @From AND [Start Time] <= @To ORDER BY [Start Time]",
                "@RepeatID", RptApptID, "@From", StartDate, "@To", EndDate).Rows)
                InstanceDates.Add(Date(row, "Start Time").ToShortDateString());
        }

        #endregion IScheduling Members

        #region IHL7Tables Members

        /// <summary>Creates the practice database's HL7 tables that it does not have yet.</summary>
        public void CreateHL7Tables(CLoginInfo Info)
        {
            CreateTables(Info,
                "CREATE TABLE HL7Trigger (ID varchar(36) NOT NULL PRIMARY KEY, CharID varchar(50), IntID int, Status int, TableType int, CreateDt datetime, " +
                    "LastProcessedDt datetime, CaseID int, ErrorMsg varchar(255), HL7MsgType int, EventType int, MergeSequence int, MergeReference varchar(50), " +
                    "UserCode varchar(20), ProviderCode varchar(20), DiagnosisCode varchar(20), ProcedureCode varchar(20), FacilityCode varchar(20), CreatedBy int)",
                "CREATE TABLE HL7Messages (ID int IDENTITY(1,1) PRIMARY KEY, MessageDataID varchar(36), TriggerID varchar(36), Direction int, Status int, " +
                    "[Connection] varchar(50), xFerDate datetime, xFerCount int, AptRepeatDate datetime, [Ignore] tinyint, ErrorMsg varchar(255), EvtCode int, EvtDate datetime)",
                "CREATE TABLE HL7MessageData (ID varchar(36) NOT NULL PRIMARY KEY, CompressedMessageData text)");
        }

        /// <summary>Creates the shared database's HL7 tables that it does not have yet.</summary>
        public void CreateSharedHL7Tables(CLoginInfo Info)
        {
            CreateTables(Info,
                "CREATE TABLE HL7Cons (ConnectionID int IDENTITY(1,1) PRIMARY KEY, ConnectionName varchar(50), [Database] varchar(128), Server varchar(128), " +
                    "PracticeID varchar(50), TargetOutputPort int, UpdateDt datetime, LastActivity datetime, MessageCount int, ConnectionData text)",
                "CREATE TABLE HL7Smack (Library varchar(20), CoreValue varchar(50), EMRValue varchar(50))",
                "CREATE TABLE HL7SmackSettings (Library varchar(20), PracticePartnerSize int, WelnenixSize int, MedisoftSize int)");
        }

        private static void CreateTables(CLoginInfo Info, params string[] statements)
        {
            using (SqlConnection conn = new SqlConnection(ConnectionString(Info)))
            {
                conn.Open();
                foreach (string sql in statements)
                {
                    try
                    {
                        new SqlCommand(sql, conn).ExecuteNonQuery();
                    }
                    catch (SqlException e) when (e.Number == 2714)
                    {
                        // There is already an object with that name: the table is there.
                    }
                }
            }
        }

        public void GetActivity(CActivityInfo Info)
        {
            DataTable table = Table(sqlSharedConnection, "SELECT LastActivity, MessageCount FROM HL7Cons WHERE ConnectionName = @Name", "@Name", Info.ConnectionName);
            if (table.Rows.Count > 0)
            {
                Info.LastActivity = Date(table.Rows[0], "LastActivity");
                Info.MessageCount = Number(table.Rows[0], "MessageCount");
            }
        }

        public void SetActivity(CActivityInfo Info)
        {
            NonQuery(sqlSharedConnection, "UPDATE HL7Cons SET LastActivity = @LastActivity, MessageCount = @MessageCount WHERE ConnectionName = @Name",
                "@LastActivity", Info.LastActivity, "@MessageCount", Info.MessageCount, "@Name", Info.ConnectionName);
        }

        public void GetConnections(string DatabaseName, string Server, ArrayList Connections)
        {
            foreach (DataRow row in Table(sqlSharedConnection, "SELECT ConnectionID, ConnectionData FROM HL7Cons WHERE [Database] = @Database AND Server = @Server ORDER BY ConnectionID",
                "@Database", DatabaseName, "@Server", Server).Rows)
                Connections.Add(ToConnection(row));
        }

        /// <summary>Another connection that sends on the same port.</summary>
        public bool CheckPortConflicts(CConnectionInfo ci, ref string OtherServer)
        {
            DataTable table = Table(sqlSharedConnection, "SELECT TOP 1 Server FROM HL7Cons WHERE TargetOutputPort = @Port AND ConnectionID <> @ID",
                "@Port", ci.TargetOutputPort, "@ID", ci.ConnectionID);
            if (table.Rows.Count == 0)
                return false;
            OtherServer = Text(table.Rows[0], "Server");
            return true;
        }

        public void GetConnection(int ID, ref CConnectionInfo ci)
        {
            DataTable table = Table(sqlSharedConnection, "SELECT ConnectionID, ConnectionData FROM HL7Cons WHERE ConnectionID = @ID", "@ID", ID);
            if (table.Rows.Count > 0)
                ci = ToConnection(table.Rows[0]);
        }

        /// <summary>Stores a new connection and gives it its ID.</summary>
        public void CreateConnection(CConnectionInfo ci)
        {
            ci.CreateDt = ci.UpdateDt = DateTime.Now;
            ci.ConnectionID = Convert.ToInt32(Scalar(sqlSharedConnection, "INSERT INTO HL7Cons (ConnectionName, [Database], Server, PracticeID, TargetOutputPort, UpdateDt, MessageCount, ConnectionData) " +
                "VALUES (@ConnectionName, @Database, @Server, @PracticeID, @Port, @UpdateDt, 0, @Data); SELECT SCOPE_IDENTITY()", ConnectionValues(ci)));
        }

        public void UpdateConnection(CConnectionInfo ci)
        {
            ci.UpdateDt = DateTime.Now;
            NonQuery(sqlSharedConnection, "UPDATE HL7Cons SET ConnectionName = @ConnectionName, [Database] = @Database, Server = @Server, PracticeID = @PracticeID, " +
                "TargetOutputPort = @Port, UpdateDt = @UpdateDt, ConnectionData = @Data WHERE ConnectionID = @ID", ConnectionValues(ci).Concat(new object[] { "@ID", ci.ConnectionID }).ToArray());
        }

        public void DeleteConnection(int id)
        {
            NonQuery(sqlSharedConnection, "DELETE FROM HL7Cons WHERE ConnectionID = @ID", "@ID", id);
        }

        public bool CheckConnectionUpdated(int ID, DateTime Time)
        {
            return Convert.ToInt32(Scalar(sqlSharedConnection, "SELECT COUNT(*) FROM HL7Cons WHERE ConnectionID = @ID AND UpdateDt > @Time", "@ID", ID, "@Time", Time)) > 0;
        }

        public bool PracticeIDExists(string ID)
        {
            return Convert.ToInt32(Scalar(sqlSharedConnection, "SELECT COUNT(*) FROM HL7Cons WHERE PracticeID = @ID", "@ID", ID)) > 0;
        }

        private static object[] ConnectionValues(CConnectionInfo ci)
        {
            StringWriter xml = new StringWriter();
            ConnectionSerializer.Serialize(xml, ci);
            return new object[] { "@ConnectionName", ci.ConnectionName, "@Database", ci.Database, "@Server", ci.Server, "@PracticeID", ci.PracticeID,
                "@Port", ci.TargetOutputPort, "@UpdateDt", ci.UpdateDt, "@Data", xml.ToString() };
        }

        private static CConnectionInfo ToConnection(DataRow row)
        {
            CConnectionInfo ci = (CConnectionInfo)ConnectionSerializer.Deserialize(new StringReader(Text(row, "ConnectionData")));
            // The serializer adds the stored message types to the list the constructor starts with ADT.
            ci.MessageTypesToSend.RemoveAt(0);
            ci.ConnectionID = Number(row, "ConnectionID");
            return ci;
        }

        /// <summary>The triggers of one status, oldest first (appointment deletions first when asked).</summary>
        public void GetTriggers(eTriggerStatus Status, ArrayList Triggers, bool bProcessDeleteMsgFirst)
        {
            string order = bProcessDeleteMsgFirst ? "CASE WHEN EventType = @Delete THEN 0 ELSE 1 END, CreateDt" : "CreateDt";
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT * FROM HL7Trigger WHERE Status = @Status ORDER BY " + order,
                "@Status", Status, "@Delete", eHL7EventType.S17).Rows)
                Triggers.Add(ToTrigger(row));
        }

        public void UpdateTrigger(CTrigger Trigger)
        {
            string set = string.Join(", ", TriggerColumns.Split(new[] { ", " }, StringSplitOptions.None).Skip(1).Select(c => c + " = @" + c));
            NonQuery(sqlPracticeConnection, "UPDATE HL7Trigger SET " + set + " WHERE ID = @ID", TriggerValues(Trigger));
        }

        public void SetTriggerStatus(string triggerID, eTriggerStatus status)
        {
            NonQuery(sqlPracticeConnection, "UPDATE HL7Trigger SET Status = @Status, LastProcessedDt = @Now WHERE ID = @ID",
                "@Status", status, "@Now", DateTime.Now, "@ID", triggerID.Trim());
        }

        /// <summary>Stores a new trigger; one without an ID gets a new one.</summary>
        public void CreateTrigger(CTrigger Trigger)
        {
            if (string.IsNullOrEmpty(Trigger.ID))
                Trigger.ID = Guid.NewGuid().ToString();
            NonQuery(sqlPracticeConnection, "INSERT INTO HL7Trigger (" + TriggerColumns + ") VALUES (@" + TriggerColumns.Replace(", ", ", @") + ")",
                TriggerValues(Trigger));
        }

        public void GetTrigger(string TriggerID, ref CTrigger trig)
        {
            DataTable table = new DataTable();
            daTriggerByID.SelectCommand.Parameters["@ID"].Value = TriggerID.Trim();
            daTriggerByID.Fill(table);
            if (table.Rows.Count > 0)
                trig = ToTrigger(table.Rows[0]);
        }

        /// <summary>The newest new-appointment (S12) trigger of an appointment.</summary>
        public void GetS12Trigger(int IntID, ref CTrigger trig)
        {
            DataTable table = Table(sqlPracticeConnection, "SELECT TOP 1 * FROM HL7Trigger WHERE IntID = @IntID AND EventType = @S12 ORDER BY CreateDt DESC",
                "@IntID", IntID, "@S12", eHL7EventType.S12);
            if (table.Rows.Count > 0)
                trig = ToTrigger(table.Rows[0]);
        }

        public void SetS12RepeatTriggerToProcessed(int AptID)
        {
            NonQuery(sqlPracticeConnection, "UPDATE HL7Trigger SET Status = @Processed, LastProcessedDt = @Now " +
                "WHERE IntID = @IntID AND EventType = @S12 AND TableType = @Repeating",
                "@Processed", eTriggerStatus.ProcessedSucessfully, "@Now", DateTime.Now, "@IntID", AptID,
                "@S12", eHL7EventType.S12, "@Repeating", eTriggerTableType.RepeatingAppointment);
        }

        private static object[] TriggerValues(CTrigger t)
        {
            return new object[] { "@ID", t.ID, "@CharID", t.CharID, "@IntID", t.IntID, "@Status", t.Status, "@TableType", t.TableType,
                "@CreateDt", t.CreateDt, "@LastProcessedDt", t.LastProcessedDt, "@CaseID", t.CaseID, "@ErrorMsg", t.ErrorMsg,
                "@HL7MsgType", t.HL7MsgType, "@EventType", t.EventType, "@MergeSequence", t.MergeSequence, "@MergeReference", t.MergeReference,
                "@UserCode", t.UserCode, "@ProviderCode", t.ProviderCode, "@DiagnosisCode", t.DiagnosisCode, "@ProcedureCode", t.ProcedureCode,
                "@FacilityCode", t.FacilityCode, "@CreatedBy", t.CreatedBy };
        }

        private static CTrigger ToTrigger(DataRow row)
        {
            CTrigger t = new CTrigger();
            t.ID = Text(row, "ID").Trim();
            t.CharID = Text(row, "CharID");
            t.IntID = Number(row, "IntID");
            t.Status = (eTriggerStatus)Number(row, "Status");
            t.TableType = (eTriggerTableType)Number(row, "TableType");
            t.CreateDt = row["CreateDt"] == DBNull.Value ? (DateTime?)null : Convert.ToDateTime(row["CreateDt"]);
            t.LastProcessedDt = Date(row, "LastProcessedDt");
            t.CaseID = Number(row, "CaseID");
            t.ErrorMsg = Text(row, "ErrorMsg");
            t.HL7MsgType = (eHL7MessageType)Number(row, "HL7MsgType");
            t.EventType = (eHL7EventType)Number(row, "EventType");
            t.MergeSequence = (eMergeSequence)Number(row, "MergeSequence");
            t.MergeReference = Text(row, "MergeReference");
            t.UserCode = Text(row, "UserCode");
            t.ProviderCode = Text(row, "ProviderCode");
            t.DiagnosisCode = Text(row, "DiagnosisCode");
            t.ProcedureCode = Text(row, "ProcedureCode");
            t.FacilityCode = Text(row, "FacilityCode");
            t.CreatedBy = (eTargetSystem)Number(row, "CreatedBy");
            return t;
        }

        /// <summary>
        /// Messages of one status and direction; when the practice has more than one connection
        /// (ConCount), only those of the connection Name.
        /// </summary>
        public void GetMessages(eMessageStatus Status, eMessageDirection Direction, bool Ignore, ArrayList Messages, int ConCount, string Name)
        {
            ReadMessages("m.Status = @Status AND m.Direction = @Direction AND ISNULL(m.[Ignore], 0) = @Ignore", Messages, ConCount, Name,
                "@Status", Status, "@Direction", Direction, "@Ignore", Ignore ? 1 : 0);
        }

        public void GetFailedMessagesForConnection(string ConnectionName, eMessageDirection d, ArrayList Messages, int ConCount, string Name)
        {
            ReadMessages("m.[Connection] = @ConnectionName AND m.Direction = @Direction AND m.Status > @Processed", Messages, ConCount, Name,
                "@ConnectionName", ConnectionName, "@Direction", d, "@Processed", eMessageStatus.ProcessedSucessfully);
        }

        private void ReadMessages(string where, ArrayList Messages, int ConCount, string Name, params object[] parameters)
        {
            if (ConCount > 1)
            {
                where += " AND m.[Connection] = @Name";
                parameters = parameters.Concat(new object[] { "@Name", Name }).ToArray();
            }
            foreach (DataRow row in Table(sqlPracticeConnection, SelectMessages + where + " ORDER BY m.ID", parameters).Rows)
                Messages.Add(ToMessage(row));
        }

        public bool HasFailedMessages(string ConnectionName)
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM HL7Messages WHERE [Connection] = @ConnectionName AND Status > @Processed",
                "@ConnectionName", ConnectionName, "@Processed", eMessageStatus.ProcessedSucessfully)) > 0;
        }

        /// <summary>
        /// Stores a message and its data (under a new data ID when it has none) and returns the
        /// message's new ID.
        /// </summary>
        public int CreateMessage(CMessage Message)
        {
            if (string.IsNullOrEmpty(Message.MessageDataID))
                Message.MessageDataID = Guid.NewGuid().ToString();
            NonQuery(sqlPracticeConnection, "INSERT INTO HL7MessageData (ID, CompressedMessageData) SELECT @ID, @Data " +
                "WHERE NOT EXISTS (SELECT * FROM HL7MessageData WHERE ID = @ID)", "@ID", Message.MessageDataID, "@Data", Message.CompressedMessageData);
            Message.ID = Convert.ToInt32(Scalar(sqlPracticeConnection, "INSERT INTO HL7Messages (TriggerID, MessageDataID, [Connection], AptRepeatDate, " +
                "xFerDate, xFerCount, Direction, [Ignore], Status, ErrorMsg, EvtCode, EvtDate) VALUES (@TriggerID, @MessageDataID, @Connection, " +
                "@AptRepeatDate, @xFerDate, @xFerCount, @Direction, @Ignore, @Status, @ErrorMsg, @EvtCode, @EvtDate); SELECT SCOPE_IDENTITY()",
                MessageValues(Message)));
            return Message.ID;
        }

        /// <summary>Stores each message of the list; returns how many were stored.</summary>
        public int CreateBigAssMessage(ArrayList messages)
        {
            foreach (CMessage message in messages)
                CreateMessage(message);
            return messages.Count;
        }

        public void UpdateMessage(CMessage Message, bool UpdateStatusOnly)
        {
            if (UpdateStatusOnly)
            {
                NonQuery(sqlPracticeConnection, "UPDATE HL7Messages SET Status = @Status WHERE ID = @ID", "@Status", Message.Status, "@ID", Message.ID);
                return;
            }
            NonQuery(sqlPracticeConnection, "UPDATE HL7Messages SET TriggerID = @TriggerID, MessageDataID = @MessageDataID, [Connection] = @Connection, " +
                "AptRepeatDate = @AptRepeatDate, xFerDate = @xFerDate, xFerCount = @xFerCount, Direction = @Direction, [Ignore] = @Ignore, " +
                "Status = @Status, ErrorMsg = @ErrorMsg, EvtCode = @EvtCode, EvtDate = @EvtDate WHERE ID = @ID",
                MessageValues(Message).Concat(new object[] { "@ID", Message.ID }).ToArray());
            NonQuery(sqlPracticeConnection, "UPDATE HL7MessageData SET CompressedMessageData = @Data WHERE ID = @ID",
                "@Data", Message.CompressedMessageData, "@ID", Message.MessageDataID);
        }

        private static object[] MessageValues(CMessage m)
        {
            return new object[] { "@TriggerID", m.TriggerID, "@MessageDataID", m.MessageDataID, "@Connection", m.Connection,
                "@AptRepeatDate", m.AptRepeatDate, "@xFerDate", m.xferDate, "@xFerCount", m.xferCount, "@Direction", m.Direction,
                "@Ignore", m.Ignore, "@Status", m.Status, "@ErrorMsg", m.ErrorMsg, "@EvtCode", m.EvtCode, "@EvtDate", m.EvtDate };
        }

        private static CMessage ToMessage(DataRow row)
        {
            CMessage m = new CMessage();
            m.ID = Number(row, "ID");
            m.TriggerID = Text(row, "TriggerID");
            m.MessageDataID = Text(row, "MessageDataID");
            m.Connection = Text(row, "Connection");
            m.AptRepeatDate = Date(row, "AptRepeatDate");
            m.xferDate = Date(row, "xFerDate");
            m.xferCount = Number(row, "xFerCount");
            m.Direction = (eMessageDirection)Number(row, "Direction");
            m.Ignore = (byte)Number(row, "Ignore");
            m.Status = (eMessageStatus)Number(row, "Status");
            m.ErrorMsg = row["ErrorMsg"] == DBNull.Value ? null : row["ErrorMsg"].ToString();
            m.CompressedMessageData = Text(row, "CompressedMessageData");
            m.EvtCode = Number(row, "EvtCode");
            m.EvtDate = Date(row, "EvtDate");
            return m;
        }

        /// <summary>Whether an appointment deletion (S17) is waiting.</summary>
        public bool HasDeleteApptTrigger()
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM HL7Trigger WHERE Status = @Ready AND EventType = @Delete",
                "@Ready", eTriggerStatus.Ready, "@Delete", eHL7EventType.S17)) > 0;
        }

        /// <summary>
        /// Of the waiting triggers, drops those a newer waiting trigger for the same record and
        /// event repeats; with an appointment deletion waiting, also the other waiting triggers of
        /// the appointments being deleted.
        /// </summary>
        public bool CleanHL7TriggersWithInSameCycle(bool bHasDeleteApptTrigger)
        {
            NonQuery(sqlPracticeConnection, "DELETE FROM HL7Trigger WHERE Status = @Ready AND EXISTS (SELECT * FROM HL7Trigger T2 WHERE T2.Status = @Ready " +
                "AND T2.TableType = HL7Trigger.TableType AND ISNULL(T2.CharID, '') = ISNULL(HL7Trigger.CharID, '') AND T2.IntID = HL7Trigger.IntID " +
                "AND T2.EventType = HL7Trigger.EventType AND T2.CreateDt > HL7Trigger.CreateDt)", "@Ready", eTriggerStatus.Ready);
            if (bHasDeleteApptTrigger)
                NonQuery(sqlPracticeConnection, "DELETE FROM HL7Trigger WHERE Status = @Ready AND EventType <> @Delete AND TableType <> @Patient " +
                    "AND IntID IN (SELECT T2.IntID FROM HL7Trigger T2 WHERE T2.Status = @Ready AND T2.EventType = @Delete)",
                    "@Ready", eTriggerStatus.Ready, "@Delete", eHL7EventType.S17, "@Patient", eTriggerTableType.Patient);
            return true;
        }

        public bool CleanHL7Tables()
        {
            return CleanHL7TriggerTable() && CleanHL7MessagesTable() && CleanHL7MessageDataTable();
        }

        public int GetTableCount(string tableName)
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM [" + tableName.Replace("]", "]]") + "]"));
        }

        #endregion IHL7Tables Members

        #region IHL7Reporting Members

        /// <summary>
        /// Messages converted (by their event date) between the dates; successful ones were
        /// processed, failed ones have a failure status.
        /// </summary>
        public int GetMessageConversionCount(DateTime Sd, DateTime Ed, string ConName, int Direction, eHL7EventType eType, bool SuccessfulFlag)
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM HL7Messages WHERE [Connection] = @Connection AND Direction = @Direction " +
                "AND EvtCode = @EvtCode AND EvtDate >= @From AND EvtDate <= @To AND " + (SuccessfulFlag ? "Status = @Processed" : "Status > @Processed"),
                "@Connection", ConName, "@Direction", Direction, "@EvtCode", eType, "@From", Sd, "@To", Ed, "@Processed", eMessageStatus.ProcessedSucessfully));
        }

        /// <summary>Messages transferred (by their transfer date) between the dates.</summary>
        public int GetMessageTransferCount(DateTime Sd, DateTime Ed, string ConName, bool SuccessfulFlag)
        {
            return Convert.ToInt32(Scalar(sqlPracticeConnection, "SELECT COUNT(*) FROM HL7Messages WHERE [Connection] = @Connection " +
                "AND xFerDate >= @From AND xFerDate <= @To AND " + (SuccessfulFlag ? "Status = @Processed" : "Status > @Processed"),
                "@Connection", ConName, "@From", Sd, "@To", Ed, "@Processed", eMessageStatus.ProcessedSucessfully));
        }

        #endregion IHL7Reporting Members

        #region IHL7SyncLibraries Members

        public List<ProviderInfo> GetAllProviders()
        {
            List<ProviderInfo> providers = new List<ProviderInfo>();
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT * FROM Provider ORDER BY Code").Rows)
                providers.Add(new ProviderInfo { Code = Text(row, "Code"), FirstName = Text(row, "First Name"), MiddleName = Text(row, "Middle Name"), LastName = Text(row, "Last Name") });
            return providers;
        }

        public List<ProcedureCode> GetAllProcedureCodes()
        {
            List<ProcedureCode> codes = new List<ProcedureCode>();
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT Code, Description FROM [Procedure Code] ORDER BY Code").Rows)
                codes.Add(new ProcedureCode { Code = Text(row, "Code"), Description = Text(row, "Description") });
            return codes;
        }

        public List<DiagnosisCode> GetAllDiagnosisCodes()
        {
            List<DiagnosisCode> codes = new List<DiagnosisCode>();
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT Code, Description FROM [Diagnosis Code] ORDER BY Code").Rows)
                codes.Add(new DiagnosisCode { Code = Text(row, "Code"), Description = Text(row, "Description") });
            return codes;
        }

        public List<Facility> GetAllFacilities()
        {
            List<Facility> facilities = new List<Facility>();
            foreach (DataRow row in Table(sqlPracticeConnection, "SELECT * FROM Facility ORDER BY Code").Rows)
                facilities.Add(new Facility
                {
                    FacilityCode = Text(row, "Code"), Name = Text(row, "Name"), Status = Text(row, "Status"),
                    Address1 = Text(row, "Address 1"), Address2 = Text(row, "Address 2"), City = Text(row, "City"), State = Text(row, "State"),
                    Zip = Text(row, "Zip"), Phone = Text(row, "Phone"), AltPhone = Text(row, "Alt Phone"), Fax = Text(row, "Fax"), Email = Text(row, "Email"),
                    ContactFirstName = Text(row, "Contact First Name"), ContactLastName = Text(row, "Contact Last Name"),
                    ContactMiddleInitial = Text(row, "Contact Middle Initial"), NPI = Text(row, "NPI"), Type = Number(row, "Type")
                });
            return facilities;
        }

        #endregion IHL7SyncLibraries Members

        #region Database helpers

        private static string ConnectionString(CLoginInfo Info)
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.DataSource = Info.Server;
            builder.InitialCatalog = Info.Database;
            builder.UserID = Info.LoginName;
            builder.Password = Info.Password;
            return builder.ConnectionString;
        }

        private static bool TestConnection(CLoginInfo Info)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(ConnectionString(Info)))
                    conn.Open();
                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error connecting to " + Info.Database + " on " + Info.Server + ". " + myException.Message);
                return false;
            }
        }

        /// <summary>Runs a statement on a connection that is opened for it and closed again.</summary>
        private void RunNonQuery(string strSQL, SqlConnection conn)
        {
            NonQuery(conn, strSQL);
        }

        internal int NonQuery(SqlConnection conn, string sql, params object[] parameters)
        {
            using (SqlCommand cmd = Command(conn, sql, parameters))
            {
                conn.Open();
                try
                {
                    return cmd.ExecuteNonQuery();
                }
                finally
                {
                    conn.Close();
                }
            }
        }

        internal object Scalar(SqlConnection conn, string sql, params object[] parameters)
        {
            using (SqlCommand cmd = Command(conn, sql, parameters))
            {
                conn.Open();
                try
                {
                    return cmd.ExecuteScalar();
                }
                finally
                {
                    conn.Close();
                }
            }
        }

        internal DataTable Table(SqlConnection conn, string sql, params object[] parameters)
        {
            DataTable table = new DataTable();
            Fill(table, conn, sql, parameters);
            return table;
        }

        internal void Fill(DataTable table, SqlConnection conn, string sql, params object[] parameters)
        {
            using (SqlDataAdapter adapter = new SqlDataAdapter(Command(conn, sql, parameters)))
                adapter.Fill(table);
        }

        /// <summary>parameters: name, value, name, value, ...</summary>
        private static SqlCommand Command(SqlConnection conn, string sql, object[] parameters)
        {
            SqlCommand cmd = new SqlCommand(sql, conn);
            for (int i = 0; i < parameters.Length; i += 2)
                cmd.Parameters.AddWithValue((string)parameters[i], DbValue(parameters[i + 1]));
            return cmd;
        }

        /// <summary>
        /// A value as the tables keep it: an enum as its number; null, and a date before SQL
        /// Server's first one (DateTime.MinValue, not set), as NULL.
        /// </summary>
        private static object DbValue(object value)
        {
            if (value == null)
                return DBNull.Value;
            if (value is Enum)
                return Convert.ToInt32(value);
            if (value is DateTime && (DateTime)value < SqlDateTime.MinValue.Value)
                return DBNull.Value;
            return value;
        }

        private static DataTable Named(DataTable table, string name)
        {
            table.TableName = name;
            return table;
        }

        private static string Text(DataRow row, string column)
        {
            return row[column] == DBNull.Value ? "" : row[column].ToString();
        }

        private static int Number(DataRow row, string column)
        {
            return row[column] == DBNull.Value ? 0 : Convert.ToInt32(row[column]);
        }

        /// <summary>NULL reads as DateTime.MinValue (not set).</summary>
        private static DateTime Date(DataRow row, string column)
        {
            return row[column] == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(row[column]);
        }

        #endregion Database helpers
    }
}
