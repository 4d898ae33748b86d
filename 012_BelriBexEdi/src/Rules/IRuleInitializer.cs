/*
 * Declares the COM dispatch contract that gathers inputs for rule processing, and a static class
 * of integer constants. The interface carries connection strings, identifiers, claim parties,
 * transaction data and pieces of XMT text, plus validation, error state and disposal. The
 * constants cover three groups: name lookup, lookup type and XMT entity type.
 */
using System;
using BelriBex.Common;
using System.Runtime.InteropServices;

namespace BelriBex.Edi.Rules
{
	[Guid("BDD6C37F-2F5A-444e-A761-47E5E3C6F493")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	
	public interface IRulesInitializer : IBelriBexInitializer, IBelriBexErrorable
	{
		[DispId(1)]
		string ApplicationID { get; set; }
		[DispId(2)]
		string PracticeID { get; set; }
		[DispId(3)]
		string UserName { get; set; }

		[DispId(4)]
		string SharedDBConnectionString { get; set; }
		[DispId(5)]
		string PracticeDBConnectionString { get; set; }
		[DispId(6)]
		string SerialNumber { get; set; }
		[DispId(7)]
		string BuildPhase { get; set; }

		[DispId(8)]
		bool IsValid();
		[DispId(9)]
		BelriBexError Error { get; }
		[DispId(10)]
		void ClearError();
		[DispId(11)]
		bool HasError { get; }
		/// <summary>
		/// Hidden from COM; it takes the concrete RuleInputData by reference, the same type that
		/// IRuleManager.Initializer uses.
		/// </summary>
		[ComVisible(false)]
		void CopyTo(ref RuleInputData init);
		[DispId(12)]
		void Dispose();

		[DispId(13)]
		string Provider { get; set; }
		[DispId(14)]
		string Practice { get; set; }
		[DispId(15)]
		string Facility { get; set; }
		[DispId(16)]
		string ReferringPhysician { get; set; }

		[DispId(17)]
		string Insurance { get; set; }
		[DispId(18)]
		string InsuranceCategory { get; set; }

		[DispId(19)]
		string TransactionType { get; set; }
		[DispId(20)]
		string Receiver { get; set; }
		[DispId(21)]
		bool IsPrimaryCareProvider { get; set; }

		[DispId(22)]
		string RulesToExecute { get; set; }

		[DispId(23)]
		string AnsiFileContents { get; set; }
		/// <summary>
		/// RuleConstants groups NOT_SET, PERSON and NON_PERSON, valued 0 to 2, under LookupType.
		/// </summary>
		[DispId(24)]
		int LookupType { get; set; }
		[DispId(25)]
		string LookupCode { get; set; }
		[DispId(26)]
		string XMT_Claim_Header { get; set; }
		[DispId(27)]
		string XMT_Claim_Body { get; set; }
		[DispId(28)]
		string XMT_Claim_Footer { get; set; }
		[DispId(29)]
		string XMT { get; set; }
		[DispId(30)]
		string LoopRule_Name { get; set; }
		/// <summary>
		/// RuleConstants lists the XMT entity types DEFAULT through REF_PHYSICIAN as the values 0
		/// to 4.
		/// </summary>
		[DispId(31)]
		int LoopRule_Entity_Type { get; set; }
		[DispId(32)]
		string LoopRule_XMT { get; set; }

		[DispId(33)]
		string ProviderClass { get; set; }
	}

	/// <summary>
	/// The constant groups reuse values: 0 and 1 appear in all three groups, so a value has meaning
	/// only together with the property it is set on.
	/// </summary>
	public static class RuleConstants
	{
		// lookup for names in shared db 'NameFile'
		public const int FILE_AS_INDIVIDUAL = 0;		// from 'SHARED..NameFile'
		public const int FILE_AS_GROUP = 1;

		// LookupType
		public const int NOT_SET = 0;
		public const int PERSON = 1;
		public const int NON_PERSON = 2;

		// XMT Entity type
		public const int DEFAULT = 0;
		public const int PRACTICE = 1;
		public const int PROVIDER = 2;
		public const int FACILITY = 3;
		public const int REF_PHYSICIAN = 4;

	}
}
