namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// One address of rul_GetAddressCollection_ForEDI (provider, facility, referring physician or
	/// payer), keyed by its Type.
	/// </summary>
	public class RuleAddress
	{
		/// <summary>
		/// The XMT entity types of RuleConstants, as LoopRule_Entity_Type takes them.
		/// </summary>
		public enum eEntityType
		{
			RP = RuleConstants.REF_PHYSICIAN
		}

		public string Type { get; set; }
		public string Practice_Name { get; set; }
		public string Provider_Last_Name { get; set; }
		public string Provider_First_Name { get; set; }
		public string Provider_Middle_Name { get; set; }
		public string Address_1 { get; set; }
		public string Address_2 { get; set; }
		public string City { get; set; }
		public string State { get; set; }
		public string Zip { get; set; }
		public int Entity_Type { get; set; }
	}
}
