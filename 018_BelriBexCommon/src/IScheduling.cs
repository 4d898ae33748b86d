/*
 * Reads single and repeating appointments into a typed Appointment dataset, lists appointment ids
 * and repeat instances, builds S12 message data from a trigger, and updates an appointment from a
 * parsed HL7 message.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads and updates appointments in the practice database.
    /// </summary>
    [ComVisible(false)]
    public interface IScheduling
    {
        /// <summary>
        /// Returns a bool and fills the dataset given; the repeating form also takes repeat
        /// details.
        /// </summary>
        bool GetRepeatingAppointment(int AppointmentID, CRepeatInfo ri, DataSets.Appointment Appointmentds);

        bool GetSingleAppointment(int AppointmentID, DataSets.Appointment Appointmentds);

        void GetS12MessageData(CTrigger trigger, String ConnectionName, ArrayList Messages);

        CMessage GetRecentChartIDFromMessageData(CTrigger trigger, String ConnectionName);

        /// <summary>
        /// Lists ids from StartTime over a window given in whole days.
        /// </summary>
        void GetSingleAppointmentList(DateTime StartTime, int WindowWidthDays, ArrayList AppointmentIDs);

        void GetSingleRepeatAppointmentList(int RepeatID, ArrayList AppointmentIDs);

        void GetRepeatingAppointmentList(DateTime luDate, ArrayList RptAppointmentIDs);

        bool HasRptAppointmentExpired(int ApptID);

        /// <summary>
        /// Instance dates are passed back as strings in a StringCollection.
        /// </summary>
        void GetRepeatingAppointmentInstances(int RptApptID, DateTime StartDate, DateTime EndDate, StringCollection InstanceDates);

        /// <summary>
        /// Takes the whole parsed message, not a dataset.
        /// </summary>
        void UpdateAppointment(HL7.CParsedMessage ParsedMessage);
    }
}
