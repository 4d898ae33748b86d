/*
 * Shared enumerations for messaging, triggers, transport, services, payers, scheduling,
 * appointment states and target systems. Most are marked ComVisible(false) so COM clients cannot
 * see them. eServiceType, eReceivers, ePayerTypes and eTargetSystem have no such attribute and
 * stay visible.
 */
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Outbound is 0 and Inbound is 1, by implicit numbering.
    /// </summary>
    [ComVisible(false)]
    public enum eMessageDirection
    {
        Outbound,
        Inbound
    }

    /// <summary>
    /// Unknown is last, at 5, so new statuses inserted before it change its number.
    /// </summary>
    [ComVisible(false)]
    public enum eTriggerStatus
    {
        Ready,
        ProcessedSucessfully,
        Reprocess,
        Ignored,
        FailedToConvert,
        Unknown
    }

    /// <summary>
    /// The ordinals run from Ready at 0 to AllFailures at 13.
    /// </summary>
    [ComVisible(false)]
    public enum eMessageStatus
    {
        Ready,
        ProcessedSucessfully,
        FailedToValidate,
        InsertTablesLocked,
        InsertDataError,
        ConnectionDoesNotExist,
        UnableToConnect,
        FileCreationError,
        FTPTransmissionError,
        NAKReceived,
        TCPTransmissionError,
        TimeoutError,
        UnknownError,
        AllFailures //AllFailures should always be the last member of the enum
    }

    [ComVisible(false)]
    public enum eTransportType
    {
        TCP,
        SFTP,
        HTTPS,
        FILE,
        CHOICE_TCP
    }

    /// <summary>
    /// The numbering starts at 1, so default(eServiceType), which is 0, matches no named member.
    /// </summary>
    public enum eServiceType
    {
        Claims = 1,
        Encounters = 2,
        ERA = 3,
        Eligibility = 4,
    }

    public enum eReceivers
    {
        Direct = 0,
        EDI = 1,
        RelayHealth = 2
    }

    /// <summary>
    /// The explicit values run from 0 to 7, so the numbers stay fixed even if members are
    /// reordered.
    /// </summary>
    public enum ePayerTypes
    {
        CommercialOther = 0,
        Medicare = 1,
        Medicaid = 2,
        BlueCross = 3,
        BlueShield = 4,
        TricareChampus = 5,
        HMO = 6,
        PPO = 7	
    }

    [ComVisible(false)]
    public enum eSendInterval
    {
        EveryXMinutes,
        EveryXHours,
        OncePerDay,
    }
    

       
    /// <summary>
    /// Unknown sits last, at 3.
    /// </summary>
    [ComVisible(false)]
    public enum eTriggerTableType
    {
        Patient,
        Appointment,
        RepeatingAppointment,
        Unknown
    }

    /// <summary>
    /// The ordinals are implicit, from Unconfirmed at 0 to Late at 16; inserting a member shifts
    /// every later value.
    /// </summary>
    [ComVisible(false)]
    public enum eStatus
    {
        Unconfirmed,
        Confirmed,
        Missed,
        Cancelled,
        Rescheduled,
        CheckedIn,
        CheckedOut,
        BeingSeen,
        DropIn,
        PatientInPractice,
        LateArrival,
        Lunch,
        NoShow,
        Pending,
        Waiting,
        Attended,
        Late

    }

    /// <summary>
    /// The ordinals are implicit, from InstantDx at 0 to PracticeChoice at 15. Adding members at
    /// the end keeps the existing numbers, but inserting one shifts them.
    /// </summary>
    public enum eTargetSystem
    {
        InstantDx,
        MediNotes,
        SpringCharts,
        MDAware,
        PracticePartner,
        Medtuity,
        RelayHealth,
        WelnenixMD,
        MedisoftClinical,
        WelnenixStandardHL7,
        MedisoftStandardHL7,
        Generic,
        Undefined,
        Welnenix,
        Medisoft,
        PracticeChoice
    }
}
