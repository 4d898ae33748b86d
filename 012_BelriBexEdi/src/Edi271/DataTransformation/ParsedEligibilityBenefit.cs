using System;
using System.Globalization;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// A copy of a benefit made for one display group, with the criteria by which it was
	/// grouped. EligibilityBenefitsParser sets the criteria as ParsedBenefitCriteria and
	/// EligibilityBenefitsOutputFormatter reads them as FormattingCriteria: one value under both
	/// names.
	/// </summary>
	public class ParsedEligibilityBenefit : EligibilityBenefit
	{
		private EligibilityBenefitCriteria _criteria = EligibilityBenefitCriteria.None;

		public ParsedEligibilityBenefit(EligibilityBenefit benefit)
			: base(benefit)
		{
		}

		public EligibilityBenefitCriteria ParsedBenefitCriteria
		{
			get { return _criteria; }
			set { _criteria = value; }
		}

		public EligibilityBenefitCriteria FormattingCriteria
		{
			get { return _criteria; }
		}

		/// <summary>
		/// The date the period starts on (its first eight characters, CCYYMMDD) as yyyy-MM-dd, so
		/// a D8 date and an RD8 range both give one date; empty when they are not a date.
		/// </summary>
		public string DatePeriodAsSingleDate
		{
			get
			{
				DateTime date;
				if (DatePeriod.Length >= 8 &&
					DateTime.TryParseExact(DatePeriod.Substring(0, 8), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
				{
					return date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
				}
				return string.Empty;
			}
		}
	}
}
