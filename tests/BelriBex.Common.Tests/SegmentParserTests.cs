using System;
using System.Linq;
using BelriBex.Common.HL7;
using BelriBex.Common.HL7.SegmentParsers;
using BelriBex.Common.Utilities;
using Xunit;

namespace BelriBex.Common.Tests
{
	// HL7 v2 segments as the HL7 interface receives them from an EMR.
	public class SegmentParserTests
	{
		// The HL7 interface sets up its product before it parses or maps anything.
		public SegmentParserTests()
		{
			ApplicationSettings.CurrentBelriBex = eBelriBexs.HL7Messenger;
		}

		private static CHL7Segment Parse(string segment)
		{
			return CSegmentParser.Parse(segment, new CSegmentDelimiters());
		}

		// An FT1 segment with the fields the charge posting reads (27 fields with the modifiers).
		private static string ChargeSegment()
		{
			var f = new string[27];
			f[0] = "FT1"; f[1] = "1"; f[4] = "200901021530"; f[6] = "CG"; f[10] = "2";
			f[16] = "ER^12^B^MAIN"; f[19] = "250.00^Diabetes^I9"; f[20] = "dr1^Smith^Ann";
			f[25] = "99213^Office visit^CPT"; f[26] = "25~59";
			return string.Join("|", f.Select(x => x ?? ""));
		}

		[Fact]
		public void AChargeMessageIsParsedSegmentBySegment()
		{
			var message = new CParsedMessage(string.Join("\r",
				@"MSH|^~\&|EMR|Clinic|PM|Clinic|200901021530||DFT^P03|MSG0001|P|2.3",
				"EVN|P03|200901021530|200901021545",
				"PID|1||C100^^^MRN||Doe^John^Q||19700105|M||||||||||ACCT1|123-45-6789",
				"PV1|1|O|ICU^^^^^^^^East Wing||||D1^Smith^Ann",
				ChargeSegment(),
				"DG1|1|I9|401.9^Hypertension^I9|||F"));

			Assert.Equal(6, message.Segments.Count);
			Assert.All(message.Segments, s => Assert.True(s.ParsedSuccessfully, s.SegmentType + ": " + s.ParseError));

			var msh = (CMessageSegment)message.Segments[0];
			Assert.Equal(eHL7MessageType.DFT, msh.MessageType);
			Assert.Equal(eHL7EventType.P03, msh.EventType);
			Assert.Equal("MSG0001", msh.ControlID);
			Assert.Equal("EMR", msh.SendingApplication);

			Assert.Equal(new DateTime(2009, 1, 2, 15, 45, 0), ((CEventSegment)message.Segments[1]).EventTime);

			var pid = (CPatientIDSegment)message.Segments[2];
			Assert.Equal("C100", pid.PatientID);
			Assert.Equal("Doe", pid.LastName);
			Assert.Equal("John", pid.FirstName);
			Assert.Equal(new DateTime(1970, 1, 5, 1, 1, 0), pid.BirthDate);
			Assert.Equal("123-45-6789", pid.SocialSecurity);

			Assert.Equal(eSegmentType.PV1, message.Segments[3].SegmentType);

			var ft1 = (CFinancialTransactionSegment)message.Segments[4];
			Assert.Equal(2, ft1.TransactionQuantity);
			Assert.Equal("MAIN", ft1.Facility);
			Assert.Equal("250.00", ft1.DiagnosisID);
			Assert.Equal("DR1", ft1.PerformedByID);
			Assert.Equal("99213", ft1.ProcedureID);
			Assert.Equal("25", ft1.TransactionModifier1);
			Assert.Equal("59", ft1.TransactionModifier2);

			var dg1 = (CDiagnosisSegment)message.Segments[5];
			Assert.Equal("401.9", dg1.DiagnosisID);
			Assert.Equal("Hypertension", dg1.DiagnosisDescription);
			Assert.Equal("F", dg1.DiagnosisType);
		}

		[Fact]
		public void AcknowledgementOrderAndScheduleSegments()
		{
			var msa = (CMessageAcknowledgeSegment)Parse("MSA|AE|MSG0001|Unknown provider");
			Assert.Equal(eAckResult.Error, msa.AckResult);
			Assert.Equal("MSG0001", msa.ControlID);
			Assert.Equal("Unknown provider", msa.ErrorMsg);
			Assert.Equal(eAckResult.Reject, ((CMessageAcknowledgeSegment)Parse("MSA|CR|MSG0002")).AckResult);

			var orc = (CCommonOrderSegment)Parse("ORC|NW|42");
			Assert.Equal("NW", orc.OrderControl);
			Assert.Equal(42, orc.PlacerOrderNumber);

			var f = Enumerable.Repeat("", 26).ToArray();
			f[0] = "SCH"; f[8] = "A100^Office"; f[25] = "Checked In";
			var sch = (ScheduleSegment)Parse(string.Join("|", f));
			Assert.True(sch.ParsedSuccessfully);
			Assert.Equal("A100", sch.AppointmentID);
			Assert.Equal("IN", sch.Status);

			f[8] = "R200^Repeat";
			sch = (ScheduleSegment)Parse(string.Join("|", f));
			Assert.False(sch.ParsedSuccessfully);
			Assert.Equal(Resource.RepeatApptError, sch.ParseError);
		}

		[Fact]
		public void ShortUnknownAndEndOfBlockSegments()
		{
			var evn = Parse("EVN|P03");
			Assert.False(evn.ParsedSuccessfully);
			Assert.Equal("Insufficient fields in EVN segment", evn.ParseError);

			var pid = Parse("PID|1||C100");
			Assert.IsType<CPatientIDSegment>(pid);
			Assert.False(pid.ParsedSuccessfully);

			var adt = Parse(@"MSH|^~\&|EMR|Clinic|PM|Clinic|200901021530||ADT^A04|1|P|2.3");
			Assert.Equal("Invalid Message type in MSG segment", adt.ParseError);
			Assert.Equal("Insufficient fields in MSH segment", Parse(@"MSH|^~\&|EMR|Clinic|PM|Clinic|200901021530||DFT^P03").ParseError);
			Assert.Equal("Insufficient fields in SIU segment", Parse("SCH|1|2").ParseError);
			Assert.True(Parse("PV1|1|O").ParsedSuccessfully);

			var unknown = Parse("ZXY|1|2");
			Assert.IsType<CUnknownSegment>(unknown);
			Assert.False(unknown.ParsedSuccessfully);

			Assert.IsType<CUnknownSegment>(Parse("EVN"));
			Assert.True(Parse("\u001c").ParsedSuccessfully);
		}
	}
}
