/*
 * Parses the fields of a DG1 diagnosis segment into public values. Problems are reported through
 * ParseError, and ParsedSuccessfully is set only when every step passes. Each failure returns
 * early, leaving the later fields at their defaults.
 */
using System;

namespace BelriBex.Common.HL7.SegmentParsers
{
    // Diagnosis Segment - DG1
    public class CDiagnosisSegment : CHL7Segment
    {
        public int ParentSequenceNumber = 1;
        public int ProcessingOrder = 1;
        public string DiagnosisID = "";
        public string DiagnosisDescription = "";
        public string DiagnosisCodingSystem = "";
        public string DiagnosisType = "";

        enum eFieldPositions
        {
            Header = 0,
            SetID = 1,
            DiagnosisCodingMethod = 2,
            DiagnosisCode = 3,
            DiagnosisDescription = 4,
            DiagnosisTime = 5,
            DiagnosisType = 6
        }

        public CDiagnosisSegment(string[] Fields, CSegmentDelimiters Delimiters)
        {
            string[] SubFields = null;

            SegmentType = eSegmentType.DG1;

            // At least seven fields are needed because index 6 is read, so a segment with six or
            // fewer stops here.
            if (Fields.Length <= (int)eFieldPositions.DiagnosisType)
            {
                ParseError = "Insufficient fields in DG1 segment";
                return;
            }

            try
            {
                // Int32.Parse throws on empty or non-numeric text such as "A", and that becomes
                // the processing-order error.
                ProcessingOrder = Int32.Parse(Fields[(int)eFieldPositions.SetID]);
            }
            catch (Exception)
            {
                ParseError = "Invalid Processing Order in DG1 segment";
                return;
            }

            // diagnosis code
            SubFields = Fields[(int)eFieldPositions.DiagnosisCode].Split(Delimiters.ComponentDelimiter);
            // With "^" as component delimiter, the code field "250.00^Diabetes^I9" gives ID
            // "250.00", description "Diabetes" and coding system "I9"; missing components keep "".
            // The description comes from this field, not from field 4.
            if (SubFields.Length >= 1)
                DiagnosisID = SubFields[0];
            if (SubFields.Length >= 2)
                DiagnosisDescription = SubFields[1];
            if (SubFields.Length >= 3)
                DiagnosisCodingSystem = SubFields[2];

            DiagnosisType = Fields[(int)eFieldPositions.DiagnosisType];

            ParsedSuccessfully = true;
        }

    }
}
