/*
 * Carries the parameters of one message request: appointment, patient, case, payer and guarantor
 * choices, user, service type, batch and transaction numbers, and the credential encryption mode.
 * The constructor gives every field except the service type a starting value, and the callers then
 * overwrite these through plain properties that do no checks. GetTransactionProcessor hands this
 * object and a data-access initializer to a new Edi270TransactionProcessor, so the properties
 * should be filled in before that call.
 */
using System;
using BelriBex.Common;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi270
{
    public class Edi270DataInitializer : IEdiMessageInitializer
    {
        /// <summary>
        /// The numeric IDs start at 0 from the constructor, so a zero here means the caller never
        /// assigned one.
        /// </summary>
        private int _appointmentID;
        private string _patientID;
        private int _caseID;
        private PatientPayerType _payerType;
        private PatientInsuranceGuarantorType _insuranceGuarantorType;
        private string _userName;
        /// <summary>
        /// The constructor never sets this field, so ServiceType stays null until a caller assigns
        /// it.
        /// </summary>
        private string _serviceType;
        private int _transactionID;
        private int _batchID;
        private EncryptionType _piCredentialsEncryptionType;
        /// <summary>
        /// The appointment date is kept as text, not as a DateTime, so its format is whatever the
        /// writer supplied or the culture-dependent default from the constructor.
        /// </summary>
        private string appointmentDate;

        public int AppointmentID
        {
            get
            {
                return _appointmentID;
            }
            set
            {
                _appointmentID = value;
            }
        }
        public string PatientID
        {
            get
            {
                return _patientID;
            }
            set
            {
                _patientID = value;
            }
        }
        public int CaseID
        {
            get
            {
                return _caseID;
            }
            set
            {
                _caseID = value;
            }
        }
        public PatientPayerType PayerType
        {
            get
            {
                return _payerType;
            }
            set
            {
                _payerType = value;
            }
        }
        public PatientInsuranceGuarantorType InsuranceGuarantorType
        {
            get
            {
                return _insuranceGuarantorType;
            }
            set
            {
                _insuranceGuarantorType = value;
            }
        }
        public string UserName
        {
            get
            {
                return _userName;
            }
            set
            {
                _userName = value;
            }
        }
        public string ServiceType
        {
            get
            {
                return _serviceType;
            }
            set
            {
                _serviceType = value;
            }
        }
        public int BatchID
        {
            get
            {
                return _batchID;
            }
            set
            {
                _batchID = value;
            }
        }
        public int TransactionID
        {
            get
            {
                return _transactionID;
            }
            set
            {
                _transactionID = value;
            }
        }
        public string AppointmentDate
        {
            get
            {
                return appointmentDate;
            }
            set
            {
                appointmentDate = value;
            }
        }

        /// <summary>
        /// The defaults are empty strings for text IDs, the Primary payer, the Subscriber guarantor
        /// type and managed-code credential encryption.
        /// </summary>
        public Edi270DataInitializer()
        {
            _appointmentID = 0;
            _caseID = 0;
            _patientID = string.Empty;
            _payerType = PatientPayerType.Primary;
            _insuranceGuarantorType = PatientInsuranceGuarantorType.Subscriber;
            _userName = string.Empty;
            _transactionID = 0;
            _batchID = 0;
            _piCredentialsEncryptionType = EncryptionType.ManagedCode;
            // ToShortDateString formats with the current thread culture, so the default text
            // differs between machines with different regional settings.
            appointmentDate = DateTime.Now.ToShortDateString();
        }

        #region IEdiMessageInitializer

        /// <summary>
        /// Each call builds a new processor around this instance, and nothing here caches or reuses
        /// an earlier one.
        /// </summary>
        public IEdiTransactionProcessor GetTransactionProcessor( DataAccessInitializer dataAccessInitializer )
        {
            return new Edi270TransactionProcessor( this, dataAccessInitializer );
        }

        public EncryptionType PICredentialEncryptionType
        {
            get
            {
                return _piCredentialsEncryptionType;
            }
            set
            {
                _piCredentialsEncryptionType = value;
            }
        }

        #endregion
    }
}
