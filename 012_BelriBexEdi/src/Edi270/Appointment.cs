/*
 * Holds one appointment's identifiers, date, time and length as plain settable properties with no
 * validation.
 */
using System;

namespace BelriBex.Edi.Edi270
{
    /// <summary>
    /// Represents a Appointment
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]public class Appointment
    {
        #region private members

        private System.Int32? _appointmentID;
        private System.String _patientID;
        private System.Int32? _caseID;
        private System.DateTime? _appointmentDate;
        private System.DateTime? _appointmentTime;
        private System.Int32? _appointmentLength;

        #endregion

        #region constructors

        /// <summary>
        /// Initializes an empty instance of the Appointment class
        /// </summary>
        public Appointment()
        {
            // Every nullable field starts with a value rather than null, so a new instance reports
            // HasValue as true, and callers detect unset data by comparing with 0,
            // DateTime.MinValue or an empty string.
            _appointmentID = 0;
            _patientID = string.Empty;
            _caseID = 0;
            _appointmentDate = DateTime.MinValue;
            _appointmentTime = DateTime.MinValue;
            _appointmentLength = 0;

        }

        #endregion

        #region public properties

        /// <summary>Appointment ID.</summary>
        public System.Int32? AppointmentID
        {
            get { return _appointmentID; }
            // Like every setter in this class, this one stores null as given; only the constructor
            // supplies defaults.
            set { _appointmentID = value; }
        }

        /// <summary>Patient ID.</summary>
        public System.String PatientID
        {
            get { return _patientID; }
            set { _patientID = value; }
        }

        /// <summary>Case ID.</summary>
        /// <value>Can be NULL.</value>
        public System.Int32? CaseID
        {
            get { return _caseID; }
            set { _caseID = value; }
        }

        /// <summary>
        /// Appointment Date.
        /// </summary>
        public System.DateTime? AppointmentDate
        {
            get { return _appointmentDate; }
            // Date and time are kept as two separate DateTime values, so any combining of them is
            // left to callers.
            set { _appointmentDate = value; }
        }

        /// <summary>
        /// Appointment Time.
        /// </summary>
        public System.DateTime? AppointmentTime
        {
            get { return _appointmentTime; }
            set { _appointmentTime = value; }
        }

        /// <summary>
        /// Appointment Length.
        /// </summary>
        public System.Int32? AppointmentLength
        {
            get { return _appointmentLength; }
            set { _appointmentLength = value; }
        }

        #endregion
    }
}
