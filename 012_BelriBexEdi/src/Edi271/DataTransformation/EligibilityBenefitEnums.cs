/*
 * Declares two enums with explicit values starting at zero: one names eligibility benefit groups,
 * the other names benefit criteria, with None as zero.
 */
namespace BelriBex.Edi.Edi271.DataTransformation
{
	public enum EligibilityBenefitGroup
	{
		EligibilityStatus = 0,
		MedicalBenefitLimitations = 1,
		MedicalCoPayments = 2,
		MedicalCoInsurance = 3,
		MedicalOutOfPocketMaximums = 4
	}

	public enum EligibilityBenefitCriteria
	{
		None = 0,
		UsingServiceType = 1,
		UsingMessage = 2,
		UsingCoverageDescription = 3
	}
}
