/*
 * Parses the field array of an SIU scheduling segment into an appointment ID and a short status
 * code. Failures are reported through the base class's ParsedSuccessfully and ParseError. The
 * constructor does all the work, in order: it rejects a field 8 that contains 'R' and logs this if
 * event logging is on, requires more than 25 fields, and takes the text of field 8 before its
 * first '^' as the ID. It then maps field 25 onto IN, OUT, CA, NS, LA or UNKNOWN. AppointmentTime
 * is not set by this parse.
 */
using System;
using System.Globalization;
using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.HL7.SegmentParsers
{
    public class ScheduleSegment : CHL7Segment
    {
        private string _appointmentID;
        private string _status;
        private DateTime _appointmentTime;

        public string AppointmentID
        {
            get { return _appointmentID; }
            set { _appointmentID = value; }
        }

        public string Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public DateTime AppointmentTime
        {
            get { return _appointmentTime; }
            set { _appointmentTime = value; }
        }

        /// <summary>
        /// Fields[8] is read before the length check only when present; a message with fewer than
        /// 9 fields falls through to the length check. Any 'R' in that field rejects the message.
        /// </summary>
        public ScheduleSegment(string[] Fields, CSegmentDelimiters Delimiters)
        {
            // The test is case-sensitive, so a lowercase 'r' doesn't reject the message.
            if (Fields.Length > 8 && Fields[8].Contains("R"))
            {
                string errorMessage = Resource.RepeatApptError;
                if (ApplicationSettings.appSettings().LogEvents)
                {
                    BelriBexLogging.WriteEventLogFile(errorMessage);
                }
                // Only this path sets ParsedSuccessfully to false; the later failure paths set
                // ParseError alone.
                ParsedSuccessfully = false;
                ParseError = errorMessage;
                return;
            }

            // The segment type is set only after the repeat check passes.
            SegmentType = eSegmentType.SIU;

            // Reading index 25 needs at least 26 fields.
            if (Fields.Length <= 25)
            {
                ParseError = "Insufficient fields in SIU segment";
                return;
            }

            try
            {
                // For "A123^X" the ID is "A123". With no '^', IndexOf gives -1 and Substring
                // throws, which the catch below handles. "^X" gives an empty ID with no error.
                AppointmentID = Fields[8].Substring(0, Fields[8].IndexOf('^'));
            }
            catch (Exception)
            {
                ParseError = "Appointment ID missing from message.";
                return;
            }

            try
            {
                Status = Fields[25];
                // Uppercases with the current culture, then tests for substrings.
                string upperStatus = Status.ToUpper(CultureInfo.CurrentCulture);

                // The first matching substring wins, so order matters. "PENDING OUT" becomes IN
                // because "PENDING" contains "IN". "NO SHOW" contains none of IN, OUT, CA or NS,
                // so it reaches its own branch.
                if (upperStatus.Contains("IN"))
                    Status = "IN";
                else if (upperStatus.Contains("OUT"))
                    Status = "OUT";
                else if (upperStatus.Contains("CA"))
                    Status = "CA";
                else if (upperStatus.Contains("CANCELLED"))
                    Status = "CA";
                else if (upperStatus.Contains("NS"))
                    Status = "NS";
                else if (upperStatus.Contains("NO SHOW"))
                    Status = "NS";
                else if (upperStatus.Contains("LATE"))
                    Status = "LA";
                else if (upperStatus.Contains("LA"))
                    Status = "LA";
                else
                    Status = "UNKNOWN";
            }
            catch (Exception)
            {
                // Also catches a null field 25, because ToUpper on null throws.
                ParseError = "Error parsing appointment status. Value received: " + Fields[25];
                return;
            }

            // Reached only when every earlier step succeeds.
            ParsedSuccessfully = true;
        }

        /// <summary>
        /// Names positions 0 through 25 of the segment's fields.
        /// </summary>
        private enum eFieldPositions : int
        {
            Filler = 0,
            Placer = 1,
            AppointmentID = 2,
            OccurrenceNumber = 3,
            PlacerGroupNumber = 4,
            ScheduleID = 5,
            EventReason = 6,
            AppointmentReason = 7,
            AppointmentType = 8,
            AppointmentDuration = 9,
            AppointmentDurationUnits = 10,
            AppointmentTimingQuantity = 11,
            PlacerContactPerson = 12,
            PlacerContactPhoneNumber = 13,
            PlacerContactAddress = 14,
            PlacerContactLocation = 15,
            FillerContactPerson = 16,
            FillerContactPhoneNumber = 17,
            FillerContactAddress = 18,
            FillerContactLocation = 19,
            EnteredbyPerson = 20,
            EnteredbyPhoneNumber = 21,
            EnteredbyLocation = 22,
            ParentPlacerAppointmentID = 23,
            ParentFillerAppointmentID = 24,
            FillerStatusCode = 25,
        }
    }
}
