/*
 * Sorts a list of eligibility benefits into presentation groups: eligibility status, medical
 * copayments, coinsurance, out-of-pocket maximums and benefit limitations. Assigning Benefits
 * stores the list and clears the groups. Parse then runs every benefit through five grouping
 * checks, and each check asks the factory for its own parsed benefit. Each check tests the
 * InformationCode first, and the five checks require disjoint codes (1–8, B, A, G, F), so a
 * benefit lands in at most one group. The copayment, coinsurance and limitation checks also record
 * whether the benefit should be shown by service type or by message.
 */
using System.Collections.Generic;
using System.IO;       // StreamWriter

namespace BelriBex.Edi.Edi271.DataTransformation
{
    // The class is used to group eligibility benefits into categories for easier 
    // presentation || description.
    public class EligibilityBenefitsParser
    {
        #region MEMBER VARIABLES
        /// <summary>
        /// Called once per grouping check, so Parse asks it five times for each benefit.
        /// </summary>
        private ParsedEligibilityBenefitFactory _parsedEligibilityBenefitFactory; // Used for converting EligibilityBenefit into ParsedEligibilityBenefit.
        /// <summary>
        /// Created once in the constructor and never replaced. It keeps its contents across Parse
        /// calls and is emptied only when Benefits is assigned.
        /// </summary>
        private GroupedEligibilityBenefits _groupedBenefits; // All benefits are added by criteria.
        /// <summary>
        /// Stays null until Benefits is assigned, so Benefits must be set before Parse is called.
        /// </summary>
        private List<EligibilityBenefit> _benefits; // These benefits are being used to do the parsing.        
        #endregion

        ////////////////////////////////////////////////////////
        #region CONSTRUCTORS
        public EligibilityBenefitsParser()
        {
            _parsedEligibilityBenefitFactory = new ParsedEligibilityBenefitFactory();
            // ParsedBenefits and Parse both return this same instance, so a reference a caller
            // holds also sees later clears and additions.
            _groupedBenefits = new GroupedEligibilityBenefits();
        }
        #endregion

        ////////////////////////////////////////////////////////
        #region PROPERTIES
        public List<EligibilityBenefit> Benefits
        {
            get { return _benefits; }
            set
            {
                _benefits = value;
                // Clearing here keeps results from an earlier list out of the groups built for the
                // new one.
                ClearGroupedBenefits();
            }
        }

        public GroupedEligibilityBenefits ParsedBenefits
        {
            get { return _groupedBenefits; }
        }
        #endregion

        #region PUBLIC METHODS
        /// <summary>
        /// Nothing is cleared here. Calling Parse again without reassigning Benefits calls
        /// AddEligibilityBenefit again for the same benefits.
        /// </summary>
        public GroupedEligibilityBenefits Parse()
        {
            foreach (EligibilityBenefit benefit in _benefits)
	        {
                GroupBenefit(benefit);
	        }            
            return _groupedBenefits;
        }
        #endregion

        #region PRIVATE METHODS
        #region CLEAR METHODS
        private void ClearGroupedBenefits()
        {
            _groupedBenefits.ClearAllGroups();
        }
        #endregion

        #region GROUP METHODS
        /// <summary>
        /// Each benefit is offered to all five groups, and each group check decides on its own
        /// whether to take it.
        /// </summary>
        private void GroupBenefit(EligibilityBenefit benefit)
        {
            // These methods don't have to be performed in any order.
            GroupEligibilityStatusBenefit(benefit);
            GroupMedicalCoPaymentBenefit(benefit);
            GroupMedicalCoInsuranceBenefit(benefit);
            GroupMedicalOutOfPocketExpenseBenefit(benefit);
            GroupMedicalBenefitLimitationsBenefit(benefit);
        }

        /// <summary>
        /// Grouping Elibility Status benefits with these attributes:
        ///     benefit.InformationCode = 1, 2, 3, 4, 5, 6, 7 || 8 (required)
        ///     benefit.ServiceType = empty || 30 (optional)
        /// </summary>
        /// <param name="benefit">The <see cref="EligibilityBenefit"/> object.
        /// This object can also be declared as <see cref="ParsedEligibilityBenefit"/></param>
        private void GroupEligibilityStatusBenefit(EligibilityBenefit benefit)
        {
            ParsedEligibilityBenefit parsedBenefit = _parsedEligibilityBenefitFactory.CreateParsedEligibilityBenefit(benefit);
            // Only the InformationCode and ServiceType are tested for this group; the
            // CoverageLevel is not consulted.
            if (IsEligibilityStatusBenefit(parsedBenefit))
            {
                _groupedBenefits.AddEligibilityBenefit(EligibilityBenefitGroup.EligibilityStatus, parsedBenefit);
            }
        }

        private bool IsEligibilityStatusBenefit(ParsedEligibilityBenefit benefit)
        {
            bool isEligibilityStatusBenefit = false;
            // These are exact, case-sensitive string matches, so a value such as "01" or " 1" does
            // not qualify.
            bool stageOne = benefit.InformationCode.Equals("1") ||
                            benefit.InformationCode.Equals("2") ||
                            benefit.InformationCode.Equals("3") ||
                            benefit.InformationCode.Equals("4") ||
                            benefit.InformationCode.Equals("5") ||
                            benefit.InformationCode.Equals("6") ||
                            benefit.InformationCode.Equals("7") ||
                            benefit.InformationCode.Equals("8");
            if (stageOne)
            {
                // An empty ServiceType or the value "30" is accepted; any other service type keeps
                // the benefit out of this group.
                bool stageTwo = benefit.ServiceType.Equals(string.Empty) ||
                                benefit.ServiceType.Equals("30");
                if (stageTwo)
                {
                    isEligibilityStatusBenefit = true;
                }
            }
            return isEligibilityStatusBenefit;
        }

        /// <summary>
        /// Grouping Medical Copayment benefits with these attributes:
        ///     benefit.InformationCode = B (required)
        ///     benefit.CoverageLevel = empty || IND (required)
        ///     benefit.ServiceType = empty || 30 (required)
        /// </summary>
        /// <param name="benefit">The <see cref="EligibilityBenefit"/> object.
        /// This object can also be declared as <see cref="ParsedEligibilityBenefit"/></param>        
        private void GroupMedicalCoPaymentBenefit(EligibilityBenefit benefit)
        {
            ParsedEligibilityBenefit parsedBenefit = _parsedEligibilityBenefitFactory.CreateParsedEligibilityBenefit(benefit);
            if (IsMedicalCoPaymentBenefit(parsedBenefit))
            {
                _groupedBenefits.AddEligibilityBenefit(EligibilityBenefitGroup.MedicalCoPayments, parsedBenefit);
            }
        }

        private bool IsMedicalCoPaymentBenefit(ParsedEligibilityBenefit benefit)
        {
            bool isMedicalCoPaymentBenefit = false;
            // Only the upper-case "B" matches; "b" is rejected.
            bool stageOne = benefit.InformationCode.Equals("B");
            if (stageOne)
            {
                bool stageTwoA = benefit.CoverageLevel.Equals(string.Empty) ||
                                 benefit.CoverageLevel.Equals("IND");
                bool stageTwoB = benefit.ServiceType.Equals(string.Empty) ||
                                 benefit.ServiceType.Equals("30");
                // Together, stageTwoA and stageThreeA accept any ServiceType other than "30",
                // including an empty one.
                bool stageThreeA = !benefit.ServiceType.Equals("30");
                // A message is needed only when the ServiceType is "30".
                bool stageThreeB = !benefit.Message.Equals(string.Empty);

                // Example: CoverageLevel "IND" and ServiceType "98" give UsingServiceType.
                // CoverageLevel "" and ServiceType "30" with a Message give UsingMessage. The same
                // case with an empty Message is not grouped, and a CoverageLevel of "FAM" is never
                // grouped.
                if (stageTwoA && stageThreeA)
                {
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingServiceType;
                    isMedicalCoPaymentBenefit = true;
                }
                else if (stageTwoA && stageTwoB && stageThreeB)
                {
                    // This branch is reached with stageTwoA true only when ServiceType is "30", so
                    // stageTwoB always holds here and the Message decides.
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingMessage;
                    isMedicalCoPaymentBenefit = true;
                }
            }
            return isMedicalCoPaymentBenefit;
        }

        /// <summary>
        /// Grouping Medical Co-insurance benefits with these attributes:
        ///     benefit.InformationCode = A (required)
        ///     benefit.CoverageLevel = empty || IND (required)
        ///     benefit.ServiceType = empty || 30 (required)
        /// </summary>
        /// <param name="benefit">The <see cref="EligibilityBenefit"/> object.
        /// This object can also be declared as <see cref="ParsedEligibilityBenefit"/></param>        
        private void GroupMedicalCoInsuranceBenefit(EligibilityBenefit benefit)
        {
            ParsedEligibilityBenefit parsedBenefit = _parsedEligibilityBenefitFactory.CreateParsedEligibilityBenefit(benefit);
            if (IsMedicalCoInsuranceBenefit(parsedBenefit))
            {
                _groupedBenefits.AddEligibilityBenefit(EligibilityBenefitGroup.MedicalCoInsurance, parsedBenefit);
            }
        }

        private bool IsMedicalCoInsuranceBenefit(ParsedEligibilityBenefit benefit)
        {
            bool isMedicalCoInsuranceBenefit = false;
            // Uses the same coverage-level, service-type and message rules as the copayment check,
            // keyed on the upper-case code "A".
            bool stageOne = benefit.InformationCode.Equals("A");
            if (stageOne)
            {
                bool stageTwoA = benefit.CoverageLevel.Equals(string.Empty) ||
                                 benefit.CoverageLevel.Equals("IND");
                bool stageTwoB = benefit.ServiceType.Equals(string.Empty) ||
                                 benefit.ServiceType.Equals("30");
                bool stageThreeA = !benefit.ServiceType.Equals("30");
                bool stageThreeB = !benefit.Message.Equals(string.Empty);

                if (stageTwoA && stageThreeA)
                {
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingServiceType;
                    isMedicalCoInsuranceBenefit = true;
                }
                else if (stageTwoA && stageTwoB && stageThreeB)
                {
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingMessage;
                    isMedicalCoInsuranceBenefit = true;
                }
            }
            return isMedicalCoInsuranceBenefit;
        }

        /// <summary>
        /// Grouping Medical Out-of-Pocket Expense benefits with these attributes:
        ///     benefit.InformationCode = G (required)
        ///     benefit.ServiceType = empty || 30 (required)
        /// </summary>
        /// <param name="benefit">The <see cref="EligibilityBenefit"/> object.
        /// This object can also be declared as <see cref="ParsedEligibilityBenefit"/></param>        
        private void GroupMedicalOutOfPocketExpenseBenefit(EligibilityBenefit benefit)
        {
            ParsedEligibilityBenefit parsedBenefit = _parsedEligibilityBenefitFactory.CreateParsedEligibilityBenefit(benefit);
            if (IsMedicalOutOfPocketExpenseBenefit(parsedBenefit))
            {
                // The CoverageLevel is not checked and no ParsedBenefitCriteria is set for this
                // group.
                _groupedBenefits.AddEligibilityBenefit(EligibilityBenefitGroup.MedicalOutOfPocketMaximums, parsedBenefit);
            }
        }

        private bool IsMedicalOutOfPocketExpenseBenefit(ParsedEligibilityBenefit benefit)
        {
            bool isMedicalOutOfPocketExpenseBenefit = false;
            // Any CoverageLevel passes, but a ServiceType other than empty or "30" is rejected.
            bool stageOne = benefit.InformationCode.Equals("G");
            if (stageOne)
            {
                bool stageTwo = benefit.ServiceType.Equals(string.Empty) ||
                                benefit.ServiceType.Equals("30");
                if (stageTwo)
                {
                    isMedicalOutOfPocketExpenseBenefit = true;
                }
            }
            return isMedicalOutOfPocketExpenseBenefit;
        }

        /// <summary>
        /// Grouping Medical Benefit Limitations benefits with these attributes:
        ///     benefit.InformationCode = F (required)
        ///     benefit.CoverageLevel = empty || IND (required)
        ///     benefit.ServiceType = empty || 30 (required)
        /// </summary>
        /// <param name="benefit">The <see cref="EligibilityBenefit"/> object.
        /// This object can also be declared as <see cref="ParsedEligibilityBenefit"/></param>
        private void GroupMedicalBenefitLimitationsBenefit(EligibilityBenefit benefit)
        {
            ParsedEligibilityBenefit parsedBenefit = _parsedEligibilityBenefitFactory.CreateParsedEligibilityBenefit(benefit);
            if (IsMedicalBenefitLimitationsBenefit(parsedBenefit))
            {
                _groupedBenefits.AddEligibilityBenefit(EligibilityBenefitGroup.MedicalBenefitLimitations, parsedBenefit);
            }
        }

        private bool IsMedicalBenefitLimitationsBenefit(ParsedEligibilityBenefit benefit)
        {
            bool isMedicalBenefitLimitationsBenefit = false;
            // Uses the same rules as the copayment check, keyed on "F". A benefit with
            // CoverageLevel "IND" and ServiceType "30" but no Message is dropped.
            bool stageOne = benefit.InformationCode.Equals("F");
            if (stageOne)
            {
                bool stageTwoA = benefit.CoverageLevel.Equals(string.Empty) ||
                                 benefit.CoverageLevel.Equals("IND");
                bool stageTwoB = benefit.ServiceType.Equals(string.Empty) ||
                                 benefit.ServiceType.Equals("30");
                bool stageThreeA = !benefit.ServiceType.Equals("30");
                bool stageThreeB = !benefit.Message.Equals(string.Empty);

                if (stageTwoA && stageThreeA)
                {
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingServiceType;
                    isMedicalBenefitLimitationsBenefit = true;
                }
                else if (stageTwoA && stageTwoB && stageThreeB)
                {
                    benefit.ParsedBenefitCriteria = EligibilityBenefitCriteria.UsingMessage;
                    isMedicalBenefitLimitationsBenefit = true;
                }
            }
            return isMedicalBenefitLimitationsBenefit;
        }
        #endregion
        #endregion
    }
}
