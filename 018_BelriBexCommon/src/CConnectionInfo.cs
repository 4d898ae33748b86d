/*
 * Holds the settings and schedule state for one connection to an external system, mostly as public
 * fields, with defaults set by the constructor. IsConnectionReadyToTransmit decides whether a send
 * is due by measuring from LastTransmission under the chosen SendIntervalType. For the
 * once-per-day case it calls IsDayInCollection to match each candidate weekday against
 * SendIntervalDays. Nothing in the class updates LastTransmission, so whoever sends must set it,
 * or the connection stays due on every check.
 */
using System;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using BelriBex.Common.HL7;
using BelriBex.Shared.DataAccess;


namespace BelriBex.Common
{
    /// <summary>
    /// Summary description for CConnectionInfo
    /// </summary>
    [ComVisible(false)]
    public class CConnectionInfo
    {
        public int ConnectionID;
        public eConnectionStatus Status;
        public DateTime CreateDt;
        public DateTime UpdateDt;
        public DateTime SynchronizedDt;
        public bool IsSynchronized;
        public long Sequence;
        public string Server;
        public string ServerType;
        public string Database;
        public string PracticeName;
        public string ConnectionName;
        public string PracticeID;
        public string PartnerID;
        public eTargetSystem TargetSystemType;
        public string TargetURL;
        public int TargetInputPort;
        public int TargetOutputPort;
        public int ConnectionTimeout;
        public eTransportType TransportType;
        public string FilePath;
        public string FilePathIn;
        public string FileRootName;
        public bool FileOverwrite;
        public eFileNameQualifier FileNameQualifier;
        public int AppointmentWindow;
        public bool SendAppointments;
        public eSendInterval SendIntervalType;
        public int SendInterval;
        public StringCollection SendIntervalDays;
        public DateTime SendTime;
        public StringCollection MessageTypesToSend;
        public StringCollection MessageTypesToReceive;
        public DateTime LastTransmission;
        public int ExtraInt1;
        public int ExtraInt2;
        public string PostingName = "";
        public string ExtraChar1 = "";
        public string ExtraChar2 = "";
        public string LoginName = "";
        public string LoginPassword = "";
        private DatabaseProvider dbType;

        public DatabaseProvider DBType
        {
            get { return dbType; }
            set { dbType = value; }
        }

        private bool _sendapptstatus;
        public bool SendApptStatus
        {
            get { return _sendapptstatus; }
            set { _sendapptstatus = value; }
        }

        private bool _receiveapptstatus;
        public bool ReceiveApptStatus
        {
            get { return _receiveapptstatus; }
            set { _receiveapptstatus = value; }
        }

        /// <summary>
        /// constructor
        /// </summary>
        public CConnectionInfo()
        {
            MessageTypesToSend = new StringCollection();
            // MessageTypesToSend starts with "ADT" as its only entry, while the receive list and
            // SendIntervalDays start empty. With OncePerDay and no days listed,
            // IsConnectionReadyToTransmit always returns false.
            MessageTypesToSend.Add("ADT");
            MessageTypesToReceive = new StringCollection();
            SendIntervalDays = new StringCollection();
            // Starting at MinValue makes an interval schedule due on the first check, because
            // MinValue plus a few minutes is long past.
            LastTransmission = System.DateTime.MinValue;
            // Only the TimeOfDay part of SendTime is read, so the date stored here does not
            // matter.
            SendTime = System.DateTime.Now;
            Status = eConnectionStatus.Unregistered;
            ConnectionTimeout = 15;
            AppointmentWindow = 10;
            SendInterval = 5;
            SendAppointments = false;
            TargetURL = "127.0.0.1";
            PracticeID = "";
            PartnerID = "";

            LibrarySyncDt = System.DateTime.MinValue;
            SyncFileLocation = "";

            EnableMapping = null;

            PPServiceDirectory = "";
        }

        /// <summary>
        /// method returns if the passed connection is ready to transmit its state
        /// </summary>
        public bool IsConnectionReadyToTransmit()
        {
            DateTime now = System.DateTime.Now;

            if (this.SendIntervalType == eSendInterval.OncePerDay)
            {
                // Walks each calendar day after the last transmission through today. Example: last
                // sent Monday, today Wednesday, days {"Wed"}: Tuesday is skipped and Wednesday
                // matches. The result is then true once the clock reaches SendTime's time of day.
                for (DateTime testDate = LastTransmission.AddDays(1); testDate.Date <= now.Date; testDate = testDate.AddDays(1))
                {
                    if (IsDayInCollection(testDate.DayOfWeek))
                    {
                        // This compares against today's clock even when the matched day is an
                        // earlier one. Example: with Tue listed, it is now Wed 08:00 and SendTime
                        // is 10:00, so the loop ends false.
                        if (this.SendTime.TimeOfDay <= now.TimeOfDay)
                            return true;
                    }
                }

                return false;
            }
            else
            {
                // SendInterval counts minutes for every type except OncePerDay and EveryXHours.
                // Example: EveryXHours with 5 becomes 300 minutes, so a send at 09:00 is next due
                // at 14:00.
                double timeMinutes = this.SendInterval;

                if (this.SendIntervalType == eSendInterval.EveryXHours)
                    timeMinutes = this.SendInterval * 60.0; //change hours to minutes

                DateTime testDate = this.LastTransmission.AddMinutes(timeMinutes);
                if (now >= testDate)
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// Method to determine whether passed day name is part of the day name collection in the 
        /// connection object
        /// </summary>
        private bool IsDayInCollection(DayOfWeek Day)
        {
            char[] trimChars = { ' ' };
            // The weekday name is cut to three letters, so Wednesday becomes "Wed". Entries match
            // after trailing spaces are trimmed and both sides are uppercased, so "wed " matches
            // but "Wednesday" or " Wed" does not.
            string sTestDay = Day.ToString().Substring(0, 3);

            foreach (string dayName in SendIntervalDays)
            {
                if (dayName.TrimEnd(trimChars).ToUpper() == sTestDay.ToUpper())
                    return true;
            }

            return false;
        }
        /// <summary>
        /// These are given starting values in the constructor. EnableMapping stays null until a
        /// value is assigned.
        /// </summary>
        public DateTime LibrarySyncDt { get; set; }
        public string SyncFileLocation { get; set; }
        public bool? EnableMapping { get; set; }
        public string PPServiceDirectory { get; set; }
    }
}
