namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// One ID set of the practice database (rul_IDSet): which identifiers to send for a provider or
	/// the practice, for a given payer, payer category and facility (a blank one fits any).
	/// </summary>
	public class RuleIDSet
	{
		/// <summary>
		/// The ID set types, the LookupType values (RuleConstants PERSON and NON_PERSON).
		/// </summary>
		public enum eType
		{
			Provider = RuleConstants.PERSON,
			Practice = RuleConstants.NON_PERSON
		}

		public int ID { get; set; }
		public int Type { get; set; }
		public string Code { get; set; } = string.Empty;
		public string Insurance { get; set; } = string.Empty;
		public string InsuranceCategory { get; set; } = string.Empty;
		public string Facility { get; set; } = string.Empty;
		public string ProviderCode { get; set; } = string.Empty;
		public string ProviderClass { get; set; } = string.Empty;
		public string NPI { get; set; } = string.Empty;
		public string Taxonomy { get; set; } = string.Empty;
		public string TaxID { get; set; } = string.Empty;
	}
}
