using System;
using System.Collections.Generic;
using System.Text;

namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// The object a rule set runs against ("this" in the rules). The rules choose the ID set that
	/// fits the input (CurrentRuleIDSet, ID_Match) and write their results into RuleResultsData,
	/// keyed as the transaction's consumer reads them: for the 270, Loop_Segment_Element (a VALUE),
	/// Loop_REF_n|group (REF element n of an added REF segment) or a value DELETE_SEGMENT; for the
	/// 837, scope_field as RulesXMT.Update takes them.
	/// </summary>
	public class RuleResults
	{
		private readonly RuleInputData _input;
		private readonly RulesManager _rules_manager;
		private readonly List<RuleIDSet> _id_sets;
		private readonly Dictionary<string, string> _results = new Dictionary<string, string>();

		public RuleResults(RuleInputData input, RulesManager rulesManager)
			: this(input, rulesManager, null)
		{
		}

		/// <summary>
		/// idSets are the candidates the rules choose from; without them the ID sets that fit the
		/// input are read through the RulesManager.
		/// </summary>
		public RuleResults(RuleInputData input, RulesManager rulesManager, List<RuleIDSet> idSets)
		{
			_input = input;
			_rules_manager = rulesManager;
			_id_sets = idSets;
			ID_Match = -1;
		}

		public RuleInputData InputData
		{
			get { return _input; }
		}

		public RuleIDSet CurrentRuleIDSet { get; set; }

		public int ID_Match { get; set; }

		public Dictionary<string, string> RuleResultsData
		{
			get { return _results; }
		}

		public RulesXMT RulesXMT { get; set; }

		/// <summary>
		/// The ID set that fits the input best, or null. A set fits when each of its provider,
		/// provider class, payer, payer category and facility is blank or equal to the input's; of
		/// those, the most specific wins, weighing the columns in that order (the Medisoft sort order
		/// of a provider lookup), and the first listed among equals.
		/// </summary>
		public RuleIDSet FindIDSet()
		{
			IEnumerable<RuleIDSet> candidates = _id_sets;
			if (candidates == null)
				candidates = _rules_manager.GetData(_input);

			RuleIDSet best = null;
			int bestWeight = -1;
			foreach (RuleIDSet ris in candidates)
			{
				int weight = 0;
				if (!Fits(ris.ProviderCode, _input.Provider, 16, ref weight)
					|| !Fits(ris.ProviderClass, _input.ProviderClass, 8, ref weight)
					|| !Fits(ris.Insurance, _input.Insurance, 4, ref weight)
					|| !Fits(ris.InsuranceCategory, _input.InsuranceCategory, 2, ref weight)
					|| !Fits(ris.Facility, _input.Facility, 1, ref weight))
					continue;
				if (weight > bestWeight)
				{
					best = ris;
					bestWeight = weight;
				}
			}
			return best;
		}

		private static bool Fits(string setValue, string inputValue, int columnWeight, ref int weight)
		{
			if (string.IsNullOrEmpty(setValue))
				return true;
			if (setValue != inputValue)
				return false;
			weight += columnWeight;
			return true;
		}

		/// <summary>
		/// Sets one result; a later rule's value for the same key replaces an earlier one.
		/// </summary>
		public void SetResult(string key, string value)
		{
			_results[key] = value;
		}

		/// <summary>
		/// Writes the results into the claim's XMT.
		/// </summary>
		public void UpdateXMT()
		{
			RulesXMT.Update(_results);
		}

		/// <summary>
		/// The results as "key=value|" lines.
		/// </summary>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			foreach (KeyValuePair<string, string> result in _results)
				sb.Append(String.Format("{0}={1}|\n", result.Key, result.Value));
			return sb.ToString();
		}
	}
}
