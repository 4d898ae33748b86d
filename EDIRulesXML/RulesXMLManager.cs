using System;
using System.IO;

namespace EDIRulesXML
{
	/// <summary>
	/// Hands out the rule sets embedded in this assembly. EDIRules_270_ID_Usage is the one the 270
	/// token replacement runs: it picks the payer's ID set for the provider and from it, and from
	/// the payer's enrollment settings, sets the 270's information receiver (loop 2100B) values
	/// and REF segments.
	/// </summary>
	public class RulesXMLManager
	{
		/// <summary>
		/// The markup of the named rule set, or an empty string when there is no rule set by that name.
		/// </summary>
		public string GetXML(string ruleSetName)
		{
			using (Stream stream = typeof(RulesXMLManager).Assembly.GetManifestResourceStream("EDIRulesXML." + ruleSetName + ".xml"))
			{
				if (stream == null)
					return String.Empty;
				using (StreamReader reader = new StreamReader(stream))
					return reader.ReadToEnd();
			}
		}
	}
}
