using System;
using System.Runtime.InteropServices;
using BelriBex.Common;

namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// The input of one rule run: the claim's entities, the transaction, the rule set to execute and
	/// the claim XMT, plus the payer's eligibility enrollment settings the 270 rules read. It is an
	/// initializer itself (IRulesInitializer extends IBelriBexInitializer): the first initializer
	/// created in a process becomes the shared one that RulesManager takes its connection from.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	public class RuleInputData : BelriBexInitializer, IRulesInitializer
	{
		public RuleInputData()
		{
			ModuleName = "RuleInputData";
			MethodName = string.Empty;
			LookupType = RuleConstants.NOT_SET;
		}

		public string Provider { get; set; }
		public string Practice { get; set; }
		public string Facility { get; set; }
		public string ReferringPhysician { get; set; }
		public string Insurance { get; set; }
		public string InsuranceCategory { get; set; }
		public string ProviderClass { get; set; }

		public string TransactionType { get; set; }
		public string Receiver { get; set; }
		public bool IsPrimaryCareProvider { get; set; }

		/// <summary>
		/// The name of the rule set (an embedded resource of EDIRulesXML) to run.
		/// </summary>
		public string RulesToExecute { get; set; }

		public string AnsiFileContents { get; set; }

		/// <summary>
		/// One of RuleConstants NOT_SET, PERSON or NON_PERSON (RuleIDSet.eType Provider or Practice).
		/// </summary>
		public int LookupType { get; set; }
		public string LookupCode { get; set; }

		public string XMT_Claim_Header { get; set; }
		public string XMT_Claim_Body { get; set; }
		public string XMT_Claim_Footer { get; set; }
		public string XMT { get; set; }

		public string LoopRule_Name { get; set; }
		/// <summary>
		/// One of the RuleConstants XMT entity types.
		/// </summary>
		public int LoopRule_Entity_Type { get; set; }
		public string LoopRule_XMT { get; set; }

		// The payer's eligibility enrollment settings, set by the 270 token replacement.
		public bool IsPayerEligibilityEnrollmentPasswordRequired { get; set; }
		public bool IsPayerEligibilityEnrollmentUserNameRequired { get; set; }
		public string ProviderEligibilityEnrollmentUserName { get; set; }
		public string ProviderEligibilityEnrollmentPassword { get; set; }

		/// <summary>
		/// Provider, TransactionType, RulesToExecute and ApplicationID are required.
		/// </summary>
		public override bool IsValid()
		{
			return !string.IsNullOrEmpty(Provider) && !string.IsNullOrEmpty(TransactionType)
				&& !string.IsNullOrEmpty(RulesToExecute) && !string.IsNullOrEmpty(ApplicationID);
		}

		/// <summary>
		/// Copies the rule input to another one; a null target is replaced by a new instance.
		/// </summary>
		[ComVisible(false)]
		public void CopyTo(ref RuleInputData init)
		{
			if (init == null)
				init = new RuleInputData();

			init.ApplicationID = ApplicationID;
			init.Provider = Provider;
			init.Practice = Practice;
			init.Facility = Facility;
			init.ReferringPhysician = ReferringPhysician;
			init.Insurance = Insurance;
			init.InsuranceCategory = InsuranceCategory;
			init.ProviderClass = ProviderClass;
			init.TransactionType = TransactionType;
			init.Receiver = Receiver;
			init.IsPrimaryCareProvider = IsPrimaryCareProvider;
			init.RulesToExecute = RulesToExecute;
			init.AnsiFileContents = AnsiFileContents;
			init.LookupType = LookupType;
			init.LookupCode = LookupCode;
			init.XMT_Claim_Header = XMT_Claim_Header;
			init.XMT_Claim_Body = XMT_Claim_Body;
			init.XMT_Claim_Footer = XMT_Claim_Footer;
			init.XMT = XMT;
			init.LoopRule_Name = LoopRule_Name;
			init.LoopRule_Entity_Type = LoopRule_Entity_Type;
			init.LoopRule_XMT = LoopRule_XMT;
			init.IsPayerEligibilityEnrollmentPasswordRequired = IsPayerEligibilityEnrollmentPasswordRequired;
			init.IsPayerEligibilityEnrollmentUserNameRequired = IsPayerEligibilityEnrollmentUserNameRequired;
			init.ProviderEligibilityEnrollmentUserName = ProviderEligibilityEnrollmentUserName;
			init.ProviderEligibilityEnrollmentPassword = ProviderEligibilityEnrollmentPassword;
		}
	}
}
