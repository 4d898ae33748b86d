using System.Linq;
using System.Text;
using BelriBex.Edi.Edi271.DataTransformation;
using BelriBex.Shared.DataAccess;
using Xunit;

namespace BelriBex.Edi.Tests
{
	/// <summary>
	/// 271 eligibility replies: parsed by Edi271AsciiToParsedResponse and written as text by
	/// EligibilityDetailFormatter with the code descriptions of the practice database.
	/// </summary>
	public class Edi271Tests
	{
		private const string Isa = "ISA*00*          *00*          *ZZ*PAYER01        *ZZ*CLINIC01       *240105*1200*^*00501*000000101*0*P*:~\n";

		/// <summary>An interchange with one transaction set; the SE count is worked out here.</summary>
		private static string Interchange(string groupCode, string transactionSet, string version, params string[] segments)
		{
			StringBuilder x12 = new StringBuilder(Isa);
			x12.Append("GS*" + groupCode + "*PAYER01*CLINIC01*20240105*1200*1*X*" + version + "~\n");
			x12.Append("ST*" + transactionSet + "*0001*" + version + "~\n");
			foreach (string segment in segments)
			{
				x12.Append(segment + "~\n");
			}
			x12.Append("SE*" + (segments.Length + 2) + "*0001~\nGE*1*1~\nIEA*1*000000101~\n");
			return x12.ToString();
		}

		/// <summary>A 271 for the subscriber Jane Doe: payer, clinic, then the subscriber loop given.</summary>
		private static string Reply271(params string[] subscriberLoop)
		{
			string[] head =
			{
				"BHT*0022*11*10001234*20240105*1200",
				"HL*1**20*1", "NM1*PR*2*ACME HEALTH PLAN*****PI*12345",
				"HL*2*1*21*1", "NM1*1P*2*SPRINGFIELD CLINIC*****XX*1234567893",
				"HL*3*2*22*0", "TRN*2*93175-012547*9877281234",
				"NM1*IL*1*DOE*JANE*M***MI*W123456789", "N3*15 MAIN STREET", "N4*SPRINGFIELD*IL*627040000", "DMG*D8*19700101*F"
			};
			string[] segments = new string[head.Length + subscriberLoop.Length];
			head.CopyTo(segments, 0);
			subscriberLoop.CopyTo(segments, head.Length);
			return Interchange("HB", "271", "005010X279A1", segments);
		}

		/// <summary>Plan coverage, an office copay and coinsurance, a chiropractic visit limit with its PCP.</summary>
		private static string Benefits(string informationCode)
		{
			return Reply271("EB*" + informationCode + "**30**GOLD PLAN", "DTP*291*D8*20240101",
				"EB*B*IND*98***27*25", "EB*A*IND*98*****.2", "EB*F*IND*33***23***VS*20",
				"LS*2120", "NM1*P3*1*SMITH*JOHN****XX*1234567893", "N3*200 OAK AVENUE", "N4*SPRINGFIELD*IL*62704",
				"PER*IC**TE*2175551212", "LE*2120");
		}

		/// <summary>A formatter on the practice database, with the initializer EdiProcessorInitializerFactory fills.</summary>
		private static EligibilityDetailFormatter Formatter()
		{
			DataAccessInitializer initializer = new DataAccessInitializer();
			initializer.DatabaseProvider = DatabaseProvider.SqlServer;
			initializer.PracticeDBConnectionString = PracticeDb.ConnectionString;
			return new EligibilityDetailFormatter(initializer);
		}

		private static Edi271AsciiToParsedResponse Parse(string x12)
		{
			Edi271AsciiToParsedResponse reply = new Edi271AsciiToParsedResponse(x12);
			reply.ParseMessage();
			return reply;
		}

		[Theory]
		[InlineData("1", 1)]  // Active Coverage
		[InlineData("6", 0)]  // Inactive
		public void ParsesTheSubscribersBenefitsAndEligibility(string informationCode, int status)
		{
			Edi271AsciiToParsedResponse reply = Parse(Benefits(informationCode));

			Assert.Equal(status, reply.EligibilityStatus);
			Assert.Equal("JANE", reply.Subscriber.FirstName);
			Assert.Equal("627040000", reply.Subscriber.ZipCode);
			Assert.Equal(4, reply.Subscriber.EligibilityBenefitCount);
			Assert.Equal("20240101", reply.Subscriber.EligibilityBenefits[0].DatePeriod);
			Assert.Equal("VS", reply.Subscriber.EligibilityBenefits[3].QuantityQualifier);
			Assert.Equal("SMITH", reply.Subscriber.EligibilityBenefits[3][0].LastName);
			Assert.Null(reply.Dependent);
			Assert.Null(reply.InterchangeAcknowledgement);
			Assert.Null(reply.FunctionalAcknowledgement);
		}

		[Fact]
		public void ReadsARejectedInterchange()
		{
			Edi271AsciiToParsedResponse reply = Parse(Isa + "TA1*000000101*240105*1200*R*006~\nIEA*0*000000102~\n");

			Assert.Equal("000000101", reply.InterchangeAcknowledgement.ControlNumber);
			Assert.Equal("R", reply.InterchangeAcknowledgement.Code);
			Assert.Equal("006", reply.InterchangeAcknowledgement.NoteCode);
			Assert.Null(reply.Subscriber);
			Assert.Equal(-1, reply.EligibilityStatus);
		}

		[Fact]
		public void ReadsA999WithAnElementError()
		{
			Edi271AsciiToParsedResponse reply = Parse(Interchange("FA", "999", "005010X231A1",
				"AK1*HS*1*005010X279A1", "AK2*270*0001*005010X279A1", "IK3*NM1*8*2100C*8", "IK4*9*67*7*XX", "IK5*R*5", "AK9*R*1*1*0"));

			FunctionalAcknowledgement ack = reply.FunctionalAcknowledgement;
			Assert.Equal("HS", ack.GroupHeader.IdCode);
			FunctionalAcknowledgementTransaction transaction = Assert.Single(ack.Transactions);
			Assert.Equal("270", transaction.Header.IdCode);
			FunctionalAcknowledgementTransactionNotes notes = Assert.Single(transaction.Notes);
			Assert.Equal("NM1", notes.SegmentNote.IdCode);
			Assert.Equal("2100C", notes.SegmentNote.LoopIdCode);
			Assert.Equal("7", Assert.Single(notes.ElementNotes).ErrorCode);
			Assert.Equal("XX", notes.ElementNotes[0].BadDataElement);
			Assert.Equal("R", transaction.Trailer.AcknowledgementCode);
			Assert.Equal("5", transaction.Trailer.SyntaxErrorCode1);
			Assert.Equal("0", ack.GroupTrailer.NumberAcceptedTransactionSets);
			Assert.Null(reply.Subscriber);
		}

		// Each AK3 group stays with its transaction; an accepted transaction after it has none.
		[Fact]
		public void A997KeepsEverySegmentErrorWithItsOwnTransaction()
		{
			FunctionalAcknowledgement ack = Parse(Interchange("FA", "997", "005010", "AK1*HS*1", "AK2*270*0001",
				"AK3*NM1*8*2100C*8", "AK4*9*67*7", "AK3*DMG*10*2100C*8", "AK5*R*5", "AK2*270*0002", "AK5*A", "AK9*P*2*2*1")).FunctionalAcknowledgement;

			Assert.Equal(new[] { "NM1", "DMG" }, ack.Transactions[0].Notes.Select(n => n.SegmentNote.IdCode));
			Assert.Equal("", Assert.Single(ack.Transactions[1].Notes).SegmentNote.IdCode);
		}

		[Fact]
		public void FormatsTheBenefitsWithTheirCodeDescriptions()
		{
			string text = Formatter().FormatOutput(Parse(Benefits("1")));

			Assert.StartsWith("\nPatient - Subscriber\n" + new string('\u00af', 20) + "\nJANE DOE\n15 MAIN STREET\nSPRINGFIELD, IL 62704-0000\n", text);
			Assert.Contains("\n" + "Eligibility Status".PadRight(60) + "Plan Coverage Description\n", text);
			Assert.Contains("\n" + "Active Coverage (as of 01/01/2024)".PadRight(60) + "GOLD PLAN\n", text);
			Assert.Contains("\n" + "Professional (Physician) Visit - Office".PadRight(60) + "80%\n", text);
			Assert.Contains("\n" + "Chiropractic".PadRight(60) + "20Visits per Calendar Year\n", text);
			Assert.Contains("\nPrimary Care Provider\n" + new string('\u00af', 21) + "\nJOHN SMITH\n200 OAK AVENUE\nSPRINGFIELD, IL 62704\nTelephone: (217) 555-1212\n", text);
		}

		// An eligibility end given as a date range (RD8) is written, not checked for expiry.
		[Fact]
		public void AnEligibilityEndGivenAsARangeIsFormatted()
		{
			string text = Formatter().FormatOutput(Parse(Reply271("EB*1**30**GOLD PLAN", "DTP*357*RD8*20240101-20241231")));

			Assert.Contains("\nActive Coverage", text);
		}

		// A subscriber ID the payer does not know: the AAA is kept on the subscriber, nothing is
		// eligible, and the text names the reason and what to do.
		[Fact]
		public void ReportsAnUnknownSubscriberID()
		{
			Edi271AsciiToParsedResponse reply = Parse(Reply271("AAA*N**72*C"));
			string text = Formatter().FormatOutput(reply);

			Assert.Equal(-1, reply.EligibilityStatus);
			Assert.Equal("72", reply.Subscriber.RequestValidation.RejectionCode);
			Assert.Contains("\nPatient - Subscriber [Validation Error]\n" + new string('\u00af', 39) +
				"\nInvalid/Missing Subscriber/Insured ID Please Correct and Resubmit\n", text);
		}
	}
}
