/*
 * Reads an HL7 EVN segment's field array into an event type and an event time. Any failed check
 * stores a message in ParseError and returns at once, so ParsedSuccessfully is set only when every
 * check passes.
 */
using System;

namespace BelriBex.Common.HL7.SegmentParsers
{
    public class CEventSegment : CHL7Segment
    {
        private enum eFieldPositions
        {
            Header = 0,
            EventCode = 1,
            RecordedTime = 2,
            PlannedEventTime = 3,
            EventReason = 4,
            OperatorID = 5,
            EventOccuredTime = 6,
            
        }
        public DateTime EventTime;
        public eHL7EventType EventType = eHL7EventType.P03;

        public CEventSegment(string[] Fields, CSegmentDelimiters Delimiters)
        {
            SegmentType = eSegmentType.EVN;

            // Index 3 is read below, so fewer than four fields stops parsing here.
            if (Fields.Length <= (int)eFieldPositions.PlannedEventTime)
            {
                ParseError = "Insufficient fields in EVN segment";
                return;
            }

            // Only P03 is accepted; any other code, including an empty field, is a parse error.
            switch (Fields[(int)(eFieldPositions.EventCode)])
            {
                case "P03":
                    EventType = eHL7EventType.P03;
                    break;
                default:
                    ParseError = "Invalid Event type in EVN segment";
                    return;
            }

            string stam;
            stam = Fields[(int) eFieldPositions.PlannedEventTime];
            // Any exception from the timestamp parser becomes a parse error, and EventTime keeps
            // its default value.
            try
            {
                EventTime = BelriBex.Common.Utilities.Utils.ParseTS(stam);
            }
            catch (Exception)
            {
                ParseError = "Invalid Planned Event Time in EVN Segment";
                return;
            }

            ParsedSuccessfully = true;

        }
    }
}
