using System;
using System.Collections;
using System.Data;
using System.Linq;
using BelriBex.Common;
using BelriBex.Common.DataSets;
using BelriBex.Common.HL7;
using BelriBex.Common.HL7.SegmentParsers;
using BelriBex.Common.Utilities;
using Xunit;

namespace HL7.DataLayer.SqlServerDL.Tests
{
	// The HL7 service's work through its SQL Server data layer, on empty HL7 tables.
	public class CSqlServerTests
	{
		public CSqlServerTests()
		{
			ApplicationSettings.CurrentBelriBex = eBelriBexs.HL7Messenger;
			foreach (string table in new[] { "HL7Trigger", "HL7Messages", "HL7MessageData", "[Pending Transaction]", "[Scheduled Appointment]" })
				PracticeDb.Execute(PracticeDb.Practice, "DELETE FROM " + table);
			foreach (string table in new[] { "HL7Smack", "HL7SmackSettings" })
				PracticeDb.Execute(PracticeDb.Shared, "DELETE FROM " + table);
		}

		private static CMessage Inbound(string text, string triggerID)
		{
			return new CMessage { MessageData = text, TriggerID = triggerID, Connection = "EMR1", Direction = eMessageDirection.Inbound };
		}

		[Fact]
		public void ConnectsWithALoginInfo()
		{
			CSqlServer sql = new CSqlServer();
			CLoginInfo login = PracticeDb.Login(PracticeDb.Practice);
			Assert.True(sql.TestPracticeConnection(login));
			sql.SetPracticeConnectionString(login);
			Assert.True(sql.RunScalar(login, "INSERT INTO HL7MessageData (ID) VALUES ('M1')", false));
			Assert.Equal(1, sql.GetTableCount("HL7MessageData"));
		}

		// A mistake the code checks: a statement that fails comes back as the data layer's exception.
		[Fact]
		public void AFailingStatementIsReportedAsADatabaseError()
		{
			CSqlServer sql = PracticeDb.Connect();
			Assert.Throws<HL7DBException>(() => sql.RunScalar(PracticeDb.Login(PracticeDb.Practice), "DELETE FROM NoSuchTable", false));
		}

		[Fact]
		public void AnInboundMessageIsStoredWithItsTrigger()
		{
			CSqlServer sql = PracticeDb.Connect();
			CTrigger trigger = new CTrigger { CharID = "C100", IntID = -1, TableType = eTriggerTableType.Patient, EventType = eHL7EventType.P03 };
			sql.CreateTrigger(trigger);
			int id = sql.CreateMessage(Inbound("MSH|^~\\&|EMR|Clinic|PM|Clinic|200901021530||DFT^P03|MSG1|P|2.3", trigger.ID));

			CTrigger stored = null;
			sql.GetTrigger(trigger.ID, ref stored);
			Assert.Equal("C100", stored.CharID);
			Assert.Equal(eHL7EventType.P03, stored.EventType);
			Assert.True(sql.FindAnyExistingMessages(trigger.ID));
			ArrayList messages = new ArrayList();
			sql.GetMessages(eMessageStatus.Ready, eMessageDirection.Inbound, false, messages, 1, "EMR1");
			CMessage message = Assert.IsType<CMessage>(Assert.Single(messages));
			Assert.Equal(id, message.ID);
			Assert.StartsWith("MSH|^~\\&|EMR|", message.MessageData);
		}

		// Of a chart's processed triggers, the older ones without messages go; the newest stays.
		[Fact]
		public void ProcessedTriggersWithoutMessagesAreDeleted()
		{
			CSqlServer sql = PracticeDb.Connect();
			CTrigger[] triggers = Enumerable.Range(0, 3).Select(day => new CTrigger
			{
				CharID = "C100", IntID = -1, Status = eTriggerStatus.ProcessedSucessfully, CreateDt = new DateTime(2024, 1, 1 + day)
			}).ToArray();
			foreach (CTrigger trigger in triggers)
				sql.CreateTrigger(trigger);
			sql.CreateMessage(Inbound("MSH|^~\\&|EMR", triggers[1].ID));

			sql.GetAndDeleteNonMessagesTriggers("C100", 1);

			ArrayList left = new ArrayList();
			sql.GetTriggers(eTriggerStatus.ProcessedSucessfully, left, false);
			Assert.Equal(new[] { triggers[1].ID, triggers[2].ID }, left.Cast<CTrigger>().Select(t => t.ID));
		}

		[Fact]
		public void TransferredInboundMessagesAreDeleted()
		{
			CSqlServer sql = PracticeDb.Connect();
			CMessage transferred = Inbound("MSH|^~\\&|EMR|1", "");
			transferred.Status = eMessageStatus.ProcessedSucessfully;
			transferred.xferDate = DateTime.Now;
			sql.CreateMessage(transferred);
			sql.CreateMessage(Inbound("MSH|^~\\&|EMR|2", ""));

			Assert.False(sql.DeleteInboundMessages("", "EMR1"));
			Assert.Equal(1, sql.GetTableCount("HL7Messages"));
			Assert.Equal(1, sql.GetTableCount("HL7MessageData"));
		}

		[Fact]
		public void CleaningEmptiesTheThreeTables()
		{
			CSqlServer sql = PracticeDb.Connect();
			CTrigger trigger = new CTrigger { CharID = "C100" };
			sql.CreateTrigger(trigger);
			sql.CreateMessage(Inbound("MSH|^~\\&|EMR", trigger.ID));

			Assert.True(sql.CleanHL7Tables());
			Assert.Equal(0, sql.GetTableCount("HL7Trigger") + sql.GetTableCount("HL7Messages") + sql.GetTableCount("HL7MessageData"));
		}

		// A charge from the EMR is posted with the practice's provider code its shortened one maps to.
		[Fact]
		public void APostedChargeIsOnePendingTransactionWithItsChecksum()
		{
			PracticeDb.Execute(PracticeDb.Shared, "INSERT INTO HL7SmackSettings VALUES ('Provider', 5, 10, 10)");
			PracticeDb.Execute(PracticeDb.Shared, "INSERT INTO HL7Smack VALUES ('Provider', 'ROBERTS', 'ROBE0')");
			ApplicationSettings.appSettings().SyncLibraries = true;
			CSqlServer sql = PracticeDb.Connect();
			sql.ConnectionType = eTargetSystem.PracticePartner;
			sql.EnableMapping = true;
			CParsedMessage dft = new CParsedMessage("MSH|^~\\&|EMR|Clinic|PM|Clinic|200901021530||DFT^P03|MSG7|P|2.3\r" +
				"PID|1||C100||Doe^John||19700105|M\r" +
				"FT1|1|||20090102||CG||||2|||||||||J45.909^Asthma|ROBE0^Roberts^Ann|||||99213^Office visit|25\r" +
				"DG1|1||E11.9^Diabetes|||F");
			CPatientIDSegment pid = dft.Segments.OfType<CPatientIDSegment>().Single();
			CFinancialTransactionSegment ft1 = dft.Segments.OfType<CFinancialTransactionSegment>().Single();
			CHL7PostData post = new CHL7PostData
			{
				szChartNumber = pid.PatientID, szLastName = pid.LastName, szFirstName = pid.FirstName, BirthDate = pid.BirthDate,
				szHL7ID = dft.Segments.OfType<CMessageSegment>().Single().ControlID, szProvider = ft1.PerformedByID, szTranCode = ft1.ProcedureID,
				szMod1 = ft1.TransactionModifier1, DateFrom = ft1.TransactionDate, Units = ft1.TransactionQuantity, Order = ft1.ProcessingOrder,
				szDiagnosis1 = ft1.DiagnosisID, szDiagnosis2 = dft.Segments.OfType<CDiagnosisSegment>().Single().DiagnosisID, szDiagnosis3 = "",
				szDiagnosis4 = "", szDiagnosis5 = "", szDiagnosis6 = "", szDiagnosis7 = "", szDiagnosis8 = "", szDiagnosis9 = "",
				szDiagnosis10 = "", szDiagnosis11 = "", szDiagnosis12 = ""
			};

			Assert.True(sql.PostTransaction(post));

			DataRow row = Assert.Single(PracticeDb.Table(PracticeDb.Practice, "SELECT * FROM [Pending Transaction]").Rows.Cast<DataRow>());
			Assert.Equal(new object[] { "C100", "ROBERTS", "99213", "25", 2.0, "J45.909", "E11.9", "MSG7", ft1.TransactionDate },
				new[] { "Chart Number", "Provider", "Transaction Code", "Modifier 1", "Units", "Diagnosis 1", "Diagnosis 2", "HL7 Message ID", "Date From" }.Select(c => row[c]));
			// MD5 of chart number, last name and message ID, in Base64, first 20 characters.
			string checksum = Convert.ToBase64String(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.ASCII.GetBytes("C100DoeMSG7")));
			Assert.Equal(checksum.Substring(0, 20), row["Checksum"]);
		}

		[Fact]
		public void AnSiuMessageSetsTheAppointmentsStatus()
		{
			PracticeDb.Execute(PracticeDb.Practice, "INSERT INTO [Scheduled Appointment] ([Appointment ID], [Chart Number], Status) VALUES (101, 'C100', @p0)",
				(int)eStatus.Confirmed);
			CSqlServer sql = PracticeDb.Connect();
			string[] sch = Enumerable.Repeat("", 26).ToArray();
			sch[0] = "SCH";
			sch[8] = "101^1";
			sch[25] = "Checked In";
			CParsedMessage siu = new CParsedMessage("MSH|^~\\&|EMR|Clinic|PM|Clinic|200901021530||SIU^S14|MSG8|P|2.3\r" + string.Join("|", sch));

			sql.UpdateAppointment(siu);

			Assert.Equal((long)eStatus.CheckedIn, Convert.ToInt64(PracticeDb.Scalar(PracticeDb.Practice,
				"SELECT Status FROM [Scheduled Appointment] WHERE [Appointment ID] = 101")));
		}

		[Fact]
		public void SmackSettingsAndValuesAreReadAndWritten()
		{
			PracticeDb.Execute(PracticeDb.Shared, "INSERT INTO HL7SmackSettings VALUES ('Provider', 5, 10, 8)");
			CSqlServer sql = PracticeDb.Connect();
			sql.EnableMapping = true;

			sql.SetSmackValue("ROBERTSON", "ROBER", eLibraries.Provider);
			sql.SetSmackValue("ROBERTS", "ROBE9", eLibraries.Provider);
			sql.SetSmackValue("ROBERTS", "ROBE0", eLibraries.Provider);

			SharedDb.HL7SmackSettingsDataTable settings = sql.GetSmackSettings(eLibraries.Provider);
			Assert.Equal(new[] { 5, 10, 8 }, new[] { settings[0].PracticePartnerSize, settings[0].WelnenixSize, settings[0].MedisoftSize });
			SharedDb.HL7SmackDataTable values = sql.GetSmackValue(eLibraries.Provider, EProducts.WELNENIX);
			Assert.Equal(new[] { "ROBERTSON=ROBER", "ROBERTS=ROBE0" }, values.Rows.Cast<SharedDb.HL7SmackRow>().Select(r => r.CoreValue + "=" + r.EMRValue));
			Assert.Empty(sql.GetSmackSettings(eLibraries.Facility).Rows);
		}
	}
}
