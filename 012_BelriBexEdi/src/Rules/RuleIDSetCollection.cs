using System.Collections.Generic;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// The ID sets rul_GetIDCollection_ForEDI returns for one provider, facility and payer, with the
	/// input they were read for (RulesManager.GetData compares it to reuse the collection).
	/// </summary>
	public class RuleIDSetCollection : List<RuleIDSet>
	{
		public RuleIDSetCollection(NullableDataReader dr)
		{
			while (dr.Read())
			{
				RuleIDSet ris = new RuleIDSet();
				ris.ID = dr.GetInt32("ID");
				ris.Type = dr.GetInt32("ID Type");
				ris.Code = dr.GetString("Code");
				ris.Insurance = dr.GetString("Insurance Code");
				ris.InsuranceCategory = dr.GetString("Ins Category");
				ris.Facility = dr.GetString("Facility Code");
				ris.ProviderCode = dr.GetString("Provider Code");
				ris.NPI = dr.GetString("NPI");
				ris.Taxonomy = dr.GetString("Taxonomy Code");
				ris.TaxID = dr.GetString("Tax ID");
				Add(ris);
			}
			dr.Close();
		}

		public RuleInputData InputData { get; set; }
	}
}
