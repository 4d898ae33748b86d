/*
 * Lists HL7 segment kinds, with UNKNOWN at 0 as the default, and the possible outcomes of checking
 * an acknowledgement.
 */
namespace BelriBex.Common.HL7.SegmentParsers
{
    public enum eSegmentType
    {
        UNKNOWN,
        MSA,
        MSH,
        EVN,
        PID,
        PV1,
        ORC,
        DG1,
        FT1,
        SIU        
    }

    public enum eAckResult
    {
        Success,
        Reject,
        Error,
        ParseFail,
        ControIDMismatch,
        Timeout
    }
}
