/*
 * Enumerations for the EDI eligibility side: 271 response hierarchy levels, processor and
 * transformation kinds, receivers, service and enrollment statuses, and patient insurance and
 * payer positions. Several members set explicit or negative values, and some are aliases that
 * share a value with another member.
 */
namespace BelriBex.Common
{
    /// <summary>
    /// The hierarchy levels of a 271 eligibility response.
    /// </summary>
    public enum Edi271HierarchyLevels
    {
        /// <summary>
        /// Numbering starts at 1, so the four levels run 1 to 4 (dependent is 4), not from 0.
        /// </summary>
        InformationSourceLevelHierarchyLevelID = 1,
        InformationReceiverLevelHierarchyLevelID,
        SubscriberLevelHierarchyLevelID,
        DependentLevelHierarchyLevelID,
        /// <summary>
        /// The Loop names are aliases, not new values; SubscriberLoop and
        /// SubscriberLevelHierarchyLevelID both equal 3 and compare equal.
        /// </summary>
        InformationSourceLoop = InformationSourceLevelHierarchyLevelID,
        InformationReceiverLoop = InformationReceiverLevelHierarchyLevelID,
        SubscriberLoop = SubscriberLevelHierarchyLevelID,
        DependentLoop = DependentLevelHierarchyLevelID
    }

    public enum EdiProcessorInitializerType
    {
        Edi270DataInitializer
    }

    public enum EdiTransformationType
    {
        EdiXmlToFlatAscii,
        EdiFlatAsciiToInternalData,
        /// <summary>
        /// AsciiFlat is an alias of EdiXmlToFlatAscii, so both are 0.
        /// </summary>
        AsciiFlat = EdiXmlToFlatAscii
    }

    /// <summary>
    /// The receivers eligibility requests can be sent to.
    /// </summary>
    public enum EligibilityEDIReceiver
    {
        /// <summary>
        /// NOT_SET is -1, which makes DIRECT 0, MEDAVANT 1, MEDAVANT_STAGE 2 and RELAYHEALTH 3.
        /// </summary>
        NOT_SET = -1,
        DIRECT,
        MEDAVANT,
        MEDAVANT_STAGE,
        RELAYHEALTH
    }

    public enum EligibilityServiceStatus
    {
        EDI_ESS_STATUS_UNKNOWN = -1,
        EDI_ESS_INACTIVE,
        EDI_ESS_ACTIVE
    }

    public enum ServiceApprovalStatus
    {
        EDI_SAS_STATUS_UNKNOWN = -1,
        EDI_SAS_NOT_ENROLLED = 0,
        EDI_SAS_ENROLLED = 1,
        /// <summary>
        /// Pending is -2, kept apart from the unknown value of -1.
        /// </summary>
        EDI_SAS_ENROLLMENT_PENDING = -2
    }

    public enum PatientInsuranceGuarantorType
    {
        Primary,
        Secondary,
        Tertiary,
        AllInsuranceGuarantors,
        Subscriber
    }

    public enum PatientPayerType
    {
        Primary,
        Secondary,
        Tertiary,
        AllPayers
    }

    public enum ProcessValueNodeType
    {
        FirstAvailable,
        RulesOnly
    }
}
