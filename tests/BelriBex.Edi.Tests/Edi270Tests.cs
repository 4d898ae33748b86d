using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using BelriBex.Common;
using BelriBex.Common.Cryptography;
using BelriBex.Edi.Edi270;
using BelriBex.Edi.Initializers;
using BelriBex.Edi.Requests;
using Xunit;

namespace BelriBex.Edi.Tests
{
	// The 270 eligibility request: built from the practice data for an appointment with the
	// payer's template (Edi270Template.xml), and sent to the clearing-house stand-in through the COM
	// class EdiRequest, which keeps it in a batch. The payer's ID usage rules put the NPI of the
	// provider's ID set for the payer in the provider's NM1 (the REF segments they add are written
	// with Suppress="-1", which the output handler always drops).
	public class Edi270Tests : IDisposable
	{
		private readonly IBelriBexInitializer _initializer = BelriBexInitializer.GetInitializer();

		public Edi270Tests()
		{
			_initializer.ApplicationID = "Welnenix";
			_initializer.ApplicationVersion = "16.0";
			_initializer.PracticeID = "1";
			_initializer.UserName = "tester";
			_initializer.PracticeDBConnectionString = PracticeDb.ConnectionString;
			_initializer.SharedDBConnectionString = PracticeDb.ConnectionString;
		}

		public void Dispose()
		{
			_initializer.CleanUpYourJunk();
		}

		[Fact]
		public void A270IsBuiltForAnAppointmentFromThePracticeData()
		{
			LoadPractice(receiverPort: 1);
			PracticeDb.Execute("DELETE FROM rul_IDSet");
			PracticeDb.Execute("INSERT INTO rul_IDSet (ID, [ID Type], Code, [Insurance Code], [Ins Category], [Facility Code], [Provider Code], NPI, " +
				"[Taxonomy Code], [Tax ID], SSN) VALUES (1, 1, '', 'ACME', '', '', 'DR1', '1111111112', '', '998877665', '')");
			Edi270EligibilityRequestInitializer request = new Edi270EligibilityRequestInitializer { AppointmentID = 101, AppointmentDate = "2024-01-05" };
			EdiProcessorInitializerFactory factory = new EdiProcessorInitializerFactory();

			Edi270Message message = Edi270Message.BuildMessage((Edi270DataInitializer)factory.CreateEdiMessageInitializer(request),
				factory.CreateDataAccessInitializer(_initializer));

			string[] segments = message.ToString().Split('~');
			Assert.Equal(105, segments[0].Length); // ISA, fixed length
			Assert.StartsWith("ISA*00*          *00*          *ZZ*SUBMIT01       *ZZ*ACMEGATE       *", segments[0]);
			Assert.Contains("NM1*PR*2*ACME HEALTH*****PI*PAYER01", segments);
			Assert.Contains("NM1*1P*1*SMITH*ANNA****XX*1111111112", segments);
			Assert.Contains("HL*3*2*22*0", segments);
			Assert.Contains("NM1*IL*1*DOE*JOHN****MI*MEM123456", segments);
			Assert.Contains("DMG*D8*19800203*M", segments);
			Assert.Contains("DTP*291*D8*20240105", segments);
			Assert.Contains("EQ*30", segments);
			int st = Array.FindIndex(segments, s => s.StartsWith("ST*270*")), se = Array.FindIndex(segments, s => s.StartsWith("SE*"));
			Assert.Equal("SE*" + (se - st + 1) + "*0001", segments[se]);
			Assert.Equal("secret", message.ReceiverLoginPassword); // stored encrypted
		}

		[Fact]
		public void A270SentThroughEdiRequestGetsThe271OfItsSubscriberInANewBatch()
		{
			int port = FreePort();
			using (new EdiReceiver.Receiver(port))
			{
				LoadPractice(port);
				EdiRequest request = new EdiRequest();
				request.Edi270Initializer = new Edi270EligibilityRequestInitializer { AppointmentID = 101, AppointmentDate = "2024-01-05" };

				request.Send();

				Assert.False(request.HasError, request.Error.ErrorMessage);
				Assert.True(request.HasBeenSent);
				string trace = request.GetRequest("X12").Split('~').First(s => s.StartsWith("TRN*1*")).Split('*')[2];
				string[] reply = request.GetResponse("X12").Split('~');
				Assert.Contains("ST*271*0001*005010X279A1", reply);
				Assert.Contains("TRN*2*" + trace + "*9123456789", reply);
				Assert.Contains("NM1*IL*1*DOE*JOHN****MI*MEM123456", reply);
				Assert.Contains("EB*1**30", reply);
				Assert.Equal(1, request.BatchID);
				Assert.Equal(1, Convert.ToInt32(PracticeDb.Scalar("SELECT COUNT(*) FROM EdiTransaction WHERE BatchID = @p0 AND PatientID = @p1", 1, "P1")));
			}
		}

		[Fact]
		public void APayerWithNoTemplateIsError607()
		{
			LoadPractice(receiverPort: 1);
			EdiRequest request = new EdiRequest();
			request.Edi270Initializer = new Edi270EligibilityRequestInitializer { AppointmentID = 102 };

			request.Send();

			Assert.True(request.HasError);
			Assert.False(request.HasBeenSent);
			Assert.Contains("Error [-607]: Payer (NOTPL01) has no template", request.Error.ErrorMessage);
		}

		/// <summary>
		/// Patient P1 (DOE, JOHN), his own subscriber with ACME HEALTH (payer PAYER01, which has the
		/// template), seen by Dr SMITH on appointment 101; patient P2 insured with a payer that has no
		/// template, appointment 102. The receiver (clearing house) is on the given port.
		/// </summary>
		private static void LoadPractice(int receiverPort)
		{
			foreach (string table in new[] { "EdiPatient", "EdiCase", "EdiCaseInsurance", "EdiAppointment", "EdiInsurance", "EdiProvider",
				"EdiProviderEnrollment", "EdiReceiver", "EdiMessageTemplate", "EdiTemplateFieldMapping", "EdiTransaction" })
				PracticeDb.Execute("DELETE FROM " + table);

			Insert("EdiPatient", "PatientID", "P1", "LastName", "DOE", "FirstName", "JOHN", "MiddleName", "", "BirthDate", new DateTime(1980, 2, 3), "Sex", "M");
			Insert("EdiPatient", "PatientID", "P2", "LastName", "ROE", "FirstName", "JANE", "MiddleName", "", "BirthDate", new DateTime(1975, 6, 7), "Sex", "F");
			Insert("EdiCase", "PatientID", "P1", "CaseID", 1, "ProviderCode", "DR1", "FacilityCode", "CLINIC");
			Insert("EdiCase", "PatientID", "P2", "CaseID", 1, "ProviderCode", "DR1", "FacilityCode", "CLINIC");
			Insert("EdiCaseInsurance", "PatientID", "P1", "CaseID", 1, "Priority", 1, "InsuranceCode", "ACME", "InsuredID", "P1", "PolicyNumber", "MEM123456", "GroupNumber", "G100");
			Insert("EdiCaseInsurance", "PatientID", "P2", "CaseID", 1, "Priority", 1, "InsuranceCode", "OTHER", "InsuredID", "P2", "PolicyNumber", "X999", "GroupNumber", "");
			Insert("EdiAppointment", "AppointmentID", 101, "PatientID", "P1", "CaseID", 1);
			Insert("EdiAppointment", "AppointmentID", 102, "PatientID", "P2", "CaseID", 1);
			Insert("EdiInsurance", "InsuranceCode", "ACME", "Name", "ACME HEALTH", "InsuranceCategory", "COMM", "PayerID", "PAYER01", "ReceiverID", 1,
				"EligibilityPasswordRequired", "N", "EligibilityUserNameRequired", "N");
			Insert("EdiInsurance", "InsuranceCode", "OTHER", "Name", "OTHER PLAN", "InsuranceCategory", "COMM", "PayerID", "NOTPL01", "ReceiverID", 1,
				"EligibilityPasswordRequired", "N", "EligibilityUserNameRequired", "N");
			Insert("EdiProvider", "ProviderCode", "DR1", "LastName", "SMITH", "FirstName", "ANNA", "NPI", "1234567893", "TaxID", "123456789");
			Insert("EdiReceiver", "ReceiverID", 1, "ReceiverCode", "ACMEGATE", "Name", "ACME GATEWAY", "ServerUrl", "http://127.0.0.1:" + receiverPort + "/",
				"HostName", "127.0.0.1", "LoginID", "practice1", "LoginPassword", new ObreNixCryptography().EncryptText("secret"), "CertificateFile", "",
				"SubmitterID", "SUBMIT01");

			Insert("EdiMessageTemplate", "PayerID", "PAYER01", "MessageType", "EDI270", "TemplateType", "DATA",
				"Template", File.ReadAllText(Path.Combine(Path.GetDirectoryName(typeof(Edi270Tests).Assembly.Location), "Edi270Template.xml")));
			foreach (string field in new[] { "AppointmentDate", "ControlNumber", "CurrentDate", "PatientBirthDate", "PatientFirstName", "PatientIsSubscriber",
				"PatientLastName", "PatientMiddleName", "PatientSex", "PayerID", "PayerName", "ProviderFirstName", "ProviderLastName", "ProviderNPI",
				"ProviderTaxID", "ReceiverCode", "ReceiverSubmitterID", "SubscriberBirthDate", "SubscriberFirstName", "SubscriberLastName",
				"SubscriberMemberID", "SubscriberMiddleName", "SubscriberSex", "IsPayerEligibilityEnrollmentPasswordRequired",
				"IsPayerEligibilityEnrollmentUserNameRequired", "ProviderEligibilityEnrollmentUserID", "ProviderEligibilityEnrollmentPassword" })
				Insert("EdiTemplateFieldMapping", "PayerID", "PAYER01", "MessageType", "EDI270", "TemplateField", field, "DataField", field);
		}

		/// <summary>Inserts a row given as column, value pairs.</summary>
		private static void Insert(string table, params object[] columnValues)
		{
			string[] columns = Enumerable.Range(0, columnValues.Length / 2).Select(i => (string)columnValues[2 * i]).ToArray();
			PracticeDb.Execute("INSERT INTO " + table + " (" + string.Join(", ", columns) + ") VALUES (" + string.Join(", ", columns.Select((c, i) => "@p" + i)) + ")",
				Enumerable.Range(0, columns.Length).Select(i => columnValues[2 * i + 1]).ToArray());
		}

		private static int FreePort()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			return port;
		}
	}
}
