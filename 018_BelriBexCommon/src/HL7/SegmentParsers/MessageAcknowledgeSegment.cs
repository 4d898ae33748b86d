/*
 * Turns an HL7 MSA segment, already split into fields, into an acknowledgement result, control ID
 * and error text. The base class carries the segment type and parse status, which only the
 * constructor sets.
 */
namespace BelriBex.Common.HL7.SegmentParsers
{
  public class CHL7Segment 
  {
    public eSegmentType SegmentType;
    public bool ParsedSuccessfully = false;
    public string ParseError = "Unknown Parse Error";

  } // CHL7Segment

  public class CMessageAcknowledgeSegment: CHL7Segment
  {
    private enum eFieldPositions
    {
      /// <summary>
      /// Index 0 holds the segment name, so MSA-1 starts at index 1.
      /// </summary>
      Header = 0,
      MSA_1 = 1,
      MSA_2 = 2,
      MSA_3 = 3,
    }
    
    public eAckResult AckResult;
    public string ControlID = "";
    public string ErrorMsg = "";

    public CMessageAcknowledgeSegment( string[] Fields, CSegmentDelimiters Delimiters )
    {
      SegmentType = eSegmentType.MSA;

      // Without MSA-1, ParsedSuccessfully stays false.
      if (Fields.Length < 2)
      {
        return;
      } // if ( Fields.Length < 2 )

      // Test for the result type
      switch(Fields[(int) eFieldPositions.MSA_1])
      {
        // Both code families map to the same three results, e.g. "CA" and "AA" both give Success.
        case "AA": AckResult = eAckResult.Success;  break;
        case "AE": AckResult = eAckResult.Error;    break;
        case "AR": AckResult = eAckResult.Reject;   break;
        case "CA": AckResult = eAckResult.Success;  break;
        case "CE": AckResult = eAckResult.Error;    break;
        case "CR": AckResult = eAckResult.Reject;   break;
        // An unknown code returns early, so ParsedSuccessfully stays false and ControlID and
        // ErrorMsg stay empty.
        default:   AckResult = eAckResult.Error;    return;

      } // switch(Fields[(int) eFieldPositions.MSA_1] )

      // Missing optional fields keep their empty defaults; a four-element array fills both.
      if( Fields.Length > 2 )
      {
        ControlID = Fields[(int) eFieldPositions.MSA_2];
      }
      
      if( Fields.Length > 3 )
      {
        ErrorMsg = Fields[(int) eFieldPositions.MSA_3];
      }

      ParsedSuccessfully = true;
    } // CMessageAcknowledgeSegment(string[] Fields, CSegmentDelimiters Delimiters)

} // CMessageAcknowledgeSegment

} // BelriBex.Common.HL7.SegmentParsers
