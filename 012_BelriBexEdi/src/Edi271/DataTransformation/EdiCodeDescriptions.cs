using System.Collections.Generic;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The descriptions of X12 codes by code list (EdiCodeDescriptions table of the practice
	/// database). The lists the 271 formatters read: 2 TA1 note codes, 3 AAA reject reasons,
	/// 4 AAA follow-up actions, 5 coverage levels, 6 service types, 7 eligibility or benefit
	/// information codes, 9 time periods, 10 quantity qualifiers, 12 segment syntax errors (AK3),
	/// 13 element syntax errors (AK4), 14 transaction set syntax errors (AK5), 15 functional group
	/// syntax errors (AK9), 16 in-network indicators, 17 entity identifier codes.
	/// </summary>
	public class EdiCodeDescriptions
	{
		private Dictionary<int, Dictionary<string, string>> _codeLists = new Dictionary<int, Dictionary<string, string>>();

		/// <summary>
		/// A code added again replaces its earlier description.
		/// </summary>
		public void AddCodeDescription(int codeListID, string code, string description)
		{
			Dictionary<string, string> codeList;
			if (!_codeLists.TryGetValue(codeListID, out codeList))
			{
				codeList = new Dictionary<string, string>();
				_codeLists.Add(codeListID, codeList);
			}
			codeList[code ?? string.Empty] = description ?? string.Empty;
		}

		/// <summary>
		/// The description, or an empty string for a code the list does not hold.
		/// </summary>
		public string GetCodeDescription(int codeListID, string code)
		{
			Dictionary<string, string> codeList;
			string description;
			if (_codeLists.TryGetValue(codeListID, out codeList) && codeList.TryGetValue(code ?? string.Empty, out description))
			{
				return description;
			}
			return string.Empty;
		}
	}
}
