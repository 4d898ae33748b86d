/*
 * Holds parsed eligibility benefits sorted into five lists, one per group handled in the switches,
 * filled with AddEligibilityBenefit and read back with GetBenefitGroup. The lists are created once
 * in the constructor and afterwards only cleared, never replaced, so a list returned earlier stays
 * the live list for its group.
 */
using System.Collections.Generic;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    public class GroupedEligibilityBenefits
    {
        private List<ParsedEligibilityBenefit> _eligibilityStatus;
        private List<ParsedEligibilityBenefit> _medicalCoPayments;
        private List<ParsedEligibilityBenefit> _medicalCoInsurance;
        private List<ParsedEligibilityBenefit> _medicalOutOfPocketMaximums;
        private List<ParsedEligibilityBenefit> _medicalBenefitLimitations;

        public GroupedEligibilityBenefits()
        {
            _eligibilityStatus = new List<ParsedEligibilityBenefit>();
            _medicalCoPayments = new List<ParsedEligibilityBenefit>();
            _medicalCoInsurance = new List<ParsedEligibilityBenefit>();
            _medicalOutOfPocketMaximums = new List<ParsedEligibilityBenefit>();
            _medicalBenefitLimitations = new List<ParsedEligibilityBenefit>();
        }


        /// <summary>
        /// Appends to the list matching the group; a group value outside the five cases is ignored
        /// without error. Duplicates and null benefits are added as given.
        /// </summary>
        public void AddEligibilityBenefit(EligibilityBenefitGroup group, ParsedEligibilityBenefit benefit)
        {
            switch (group)
            {
                case EligibilityBenefitGroup.EligibilityStatus:
                    _eligibilityStatus.Add(benefit);
                break;

                case EligibilityBenefitGroup.MedicalBenefitLimitations:
                    _medicalBenefitLimitations.Add(benefit);
                break;

                case EligibilityBenefitGroup.MedicalCoInsurance:
                    _medicalCoInsurance.Add(benefit);
                break;

                case EligibilityBenefitGroup.MedicalCoPayments:
                    _medicalCoPayments.Add(benefit);
                break;

                case EligibilityBenefitGroup.MedicalOutOfPocketMaximums:
                    _medicalOutOfPocketMaximums.Add(benefit);
                break;
            }
        }

        /// <summary>
        /// Returns the stored list itself, not a copy, so changes made by the caller show up here;
        /// a group value outside the five cases returns null.
        /// </summary>
        public List<ParsedEligibilityBenefit> GetBenefitGroup(EligibilityBenefitGroup group)
        {
            List<ParsedEligibilityBenefit> list = null;

            switch (group)
            {
                case EligibilityBenefitGroup.EligibilityStatus:
                    list =  _eligibilityStatus;
                    break;

                case EligibilityBenefitGroup.MedicalBenefitLimitations:
                    list = _medicalBenefitLimitations;
                    break;

                case EligibilityBenefitGroup.MedicalCoInsurance:
                    list = _medicalCoInsurance;
                    break;

                case EligibilityBenefitGroup.MedicalCoPayments:
                    list = _medicalCoPayments;
                    break;

                case EligibilityBenefitGroup.MedicalOutOfPocketMaximums:
                    list = _medicalOutOfPocketMaximums;
                    break;
            }

            return list;
        }

        /// <summary>
        /// Empties all five lists in place, so lists obtained earlier from GetBenefitGroup become
        /// empty as well.
        /// </summary>
        public void ClearAllGroups()
        {
            _eligibilityStatus.Clear();
            _medicalBenefitLimitations.Clear();
            _medicalCoInsurance.Clear();
            _medicalOutOfPocketMaximums.Clear();
            _medicalCoPayments.Clear();
        }

    }
}
