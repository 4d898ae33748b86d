using System.Collections.Generic;
using BelriBex.Common;
using BelriBex.Edi.Rules;
using Xunit;

namespace BelriBex.Edi.Tests
{
	// The EDI rules (RulesManager) with the 270 ID usage rule set of EDIRulesXML, over the ID sets
	// (rul_IDSet) of the practice database.
	public class RulesTests
	{
		private const string IdUsage = "EDIRules_270_ID_Usage";

		private static void AddIDSet(int id, RuleIDSet.eType type, string code, string provider, string insurance,
			string npi, string taxonomy, string taxId)
		{
			PracticeDb.Execute("INSERT INTO rul_IDSet (ID, [ID Type], Code, [Insurance Code], [Ins Category], [Facility Code], " +
				"[Provider Code], NPI, [Taxonomy Code], [Tax ID], SSN) VALUES (@p0, @p1, @p2, @p3, '', '', @p4, @p5, @p6, @p7, '')",
				id, (int)type, code, insurance, provider, npi, taxonomy, taxId);
		}

		[Fact]
		public void The270RulesSendThePayersIdSetAndTheEnrollmentUser()
		{
			IBelriBexInitializer init = PracticeDb.UseWelnenixPractice();
			try
			{
				PracticeDb.Execute("DELETE FROM rul_IDSet");
				AddIDSet(1, RuleIDSet.eType.Provider, "", "DOC1", "", "1111111112", "", "");
				AddIDSet(2, RuleIDSet.eType.Provider, "", "DOC1", "BCBS", "1234567893", "", "123456789");
				AddIDSet(3, RuleIDSet.eType.Provider, "", "DOC2", "BCBS", "9999999995", "", "987654321");

				RuleInputData input = new RuleInputData();
				input.Provider = "DOC1";
				input.Insurance = "BCBS";
				input.InsuranceCategory = "";
				input.TransactionType = "270";
				input.ApplicationID = init.ApplicationID;
				input.RulesToExecute = IdUsage;
				input.IsPayerEligibilityEnrollmentUserNameRequired = true;
				input.ProviderEligibilityEnrollmentUserName = "doc1user";
				input.IsPayerEligibilityEnrollmentPasswordRequired = false;
				input.ProviderEligibilityEnrollmentPassword = "secret";

				RulesManager rules = new RulesManager();
				rules.Initializer = input;
				rules.ProcessRules();

				Assert.Equal(0, rules.RuleErrorCode);
				Dictionary<string, string> results = rules.ProcessedRuleResultsDictionary;
				Assert.Equal("1234567893", results["2100B_NM1_09"]);
				Assert.Equal("DELETE_SEGMENT", results["2100B_REF"]);
				Assert.Equal("TJ", results["2100B_REF_1|TJ"]);
				Assert.Equal("123456789", results["2100B_REF_2|TJ"]);
				Assert.Equal("JD", results["2100B_REF_1|JD"]);
				Assert.Equal("doc1user", results["2100B_REF_2|JD"]);
				Assert.False(results.ContainsKey("2100B_REF_2|4A"));
				Assert.Contains("2100B_REF_2|TJ=123456789|\n", rules.ProcessedRuleResults);
			}
			finally
			{
				init.CleanUpYourJunk();
			}
		}

		[Fact]
		public void GetIDSetGivesTheProvidersIdsWithThePracticesForTheBlanks()
		{
			IBelriBexInitializer init = PracticeDb.UseWelnenixPractice();
			try
			{
				PracticeDb.Execute("DELETE FROM rul_IDSet");
				AddIDSet(10, RuleIDSet.eType.Provider, "EDI01", "DOC1", "", "1111111112", "", "");
				AddIDSet(11, RuleIDSet.eType.Provider, "EDI01", "DOC2", "", "2222222228", "207R00000X", "111111111");
				AddIDSet(20, RuleIDSet.eType.Practice, "EDI01", "", "", "9999999995", "207Q00000X", "987654321");

				RuleInputData input = new RuleInputData();
				input.Provider = "DOC1";
				input.ApplicationID = init.ApplicationID;
				input.RulesToExecute = IdUsage;
				input.LookupType = (int)RuleIDSet.eType.Provider;
				input.LookupCode = "EDI01";

				RulesManager rules = new RulesManager();
				rules.Initializer = input;

				Assert.Equal("NPI=1111111112|\nTaxonomy Code=207Q00000X|\nTax ID=987654321|\nSSN=|\n" +
					"practice_NPI=9999999995|\npractice_TaxID=987654321|\npractice_Taxonomy=207Q00000X|\n", rules.GetIDSet());
			}
			finally
			{
				init.CleanUpYourJunk();
			}
		}

		[Fact]
		public void AnUnknownRuleSetIsReportedAsNotFound()
		{
			IBelriBexInitializer init = PracticeDb.UseWelnenixPractice();
			try
			{
				RuleInputData input = new RuleInputData();
				input.Provider = "DOC1";
				input.TransactionType = "270";
				input.ApplicationID = init.ApplicationID;
				input.RulesToExecute = "EDIRules_270_No_Such_Set";

				RulesManager rules = new RulesManager();
				rules.Initializer = input;
				rules.ProcessRules();

				Assert.Equal(-3, rules.RuleErrorCode);
				Assert.Equal("RuleSet [EDIRules_270_No_Such_Set] not an Embedded Resource in EDIRulesXML.dll", rules.RuleErrorMessage);
				Assert.Null(rules.ProcessedRuleResultsDictionary);
			}
			finally
			{
				init.CleanUpYourJunk();
			}
		}
	}
}
