using System.Collections.Generic;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The dependent loop (2000D) of a 271: the dependent's name and address, the AAA that
	/// validates the dependent and the EB benefits in the order they came.
	/// </summary>
	public class Dependent : LocationEntity
	{
		private RequestValidation _requestValidation = new RequestValidation();
		private List<EligibilityBenefit> _eligibilityBenefits = new List<EligibilityBenefit>();

		public RequestValidation RequestValidation
		{
			get { return _requestValidation; }
			set { _requestValidation = value; }
		}

		public List<EligibilityBenefit> EligibilityBenefits
		{
			get { return _eligibilityBenefits; }
		}

		public int EligibilityBenefitCount
		{
			get { return _eligibilityBenefits.Count; }
		}

		public void AddEligibilityBenefit(EligibilityBenefit benefit)
		{
			_eligibilityBenefits.Add(benefit);
		}
	}
}
