namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// Makes the copies EligibilityBenefitsParser groups, so marking or changing a copy leaves
	/// the parsed benefit as it was.
	/// </summary>
	public class ParsedEligibilityBenefitFactory
	{
		public ParsedEligibilityBenefit CreateParsedEligibilityBenefit(EligibilityBenefit benefit)
		{
			return new ParsedEligibilityBenefit(benefit);
		}
	}
}
