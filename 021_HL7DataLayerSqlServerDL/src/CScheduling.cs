using System.Collections.Generic;
using BelriBex.Common;
using BelriBex.Common.HL7;
using BelriBex.Common.HL7.SegmentParsers;

namespace HL7.DataLayer.SqlServerDL
{
    /// <summary>
    /// Applies inbound scheduling (SIU) messages to the practice's appointments, through the practice
    /// connection of the CSqlServer that last set itself as Parent.
    /// </summary>
    public class CScheduling
    {
        private static CScheduling instance;

        /// <summary>The appointment status each SCH status (as ScheduleSegment reduces it) stands for.</summary>
        private static readonly Dictionary<string, eStatus> Statuses = new Dictionary<string, eStatus>
        {
            { "IN", eStatus.CheckedIn },
            { "OUT", eStatus.CheckedOut },
            { "CA", eStatus.Cancelled },
            { "NS", eStatus.NoShow },
            { "LA", eStatus.LateArrival }
        };

        public CSqlServer Parent;

        private CScheduling()
        {
        }

        public static CScheduling GetSch()
        {
            if (instance == null)
                instance = new CScheduling();
            return instance;
        }

        /// <summary>
        /// Sets the status of the appointment each parsed SCH segment names; a segment that did not
        /// parse, or a status it does not know, changes nothing.
        /// </summary>
        public void UpdateAppointment(CParsedMessage ParsedMessage)
        {
            foreach (CHL7Segment segment in ParsedMessage.Segments)
            {
                ScheduleSegment schedule = segment as ScheduleSegment;
                if (schedule == null || !schedule.ParsedSuccessfully || !Statuses.ContainsKey(schedule.Status))
                    continue;
                Parent.NonQuery(Parent.sqlPracticeConnection, "UPDATE [Scheduled Appointment] SET Status = @Status WHERE [Appointment ID] = @ID",
                    "@Status", Statuses[schedule.Status], "@ID", schedule.AppointmentID);
            }
        }
    }
}
