/*
 * Carries one transaction record as plain mutable state: identifiers for the batch, patient,
 * payer, provider, appointment and case, the request and response text, and verification and
 * transaction status values. Every property reads or writes its backing field directly, with no
 * validation, conversion or change notification. The constructor gives each field a non-null
 * default.
 */
using System;

namespace BelriBex.Edi
{
    /// <summary>
    /// Represents a 270 eligibility transaction to be used with EdiTransactionManager
    /// </summary>
    public class EdiTransaction
    {
        /// <summary>
        /// The numeric IDs are nullable, but the constructor sets them to 0, so null appears only
        /// if a caller assigns it.
        /// </summary>
        private int? _transactionID;
        private int? _batchID;
        private string _patientID;
        private string _payerID;
        private string _providerCode;
        private int? _appointmentID;
        private int? _caseID;
        private int? _verificationStatus;
        private string _verificationDetails;
        private string _transactionType;
        private string _request;
        private string _response;
        private int? _transactionStatus;
        private string _transactionDetails;
        private DateTime? _transactionDate;

        /// <summary>
        /// Defaults are 0 for the IDs and TransactionStatus, empty text for the strings and
        /// MinValue for TransactionDate. VerificationStatus starts at -1 rather than 0, so an
        /// untouched verification status reads as -1.
        /// </summary>
        public EdiTransaction()
        {
            _appointmentID = 0;
            _batchID = 0;
            _caseID = 0;
            _transactionID = 0;
            _patientID = string.Empty;
            _payerID = string.Empty;
            _providerCode = string.Empty;
            _request = string.Empty;
            _response = string.Empty;
            // TransactionDate starts at DateTime.MinValue, not null, so HasValue is already true
            // before any date is set.
            _transactionDate = DateTime.MinValue;
            _transactionDetails = string.Empty;
            _transactionStatus = 0;
            _transactionType = string.Empty;
            _verificationDetails = string.Empty;
            _verificationStatus = -1;
        }

        /// <summary>
        /// The setter stores any value, including null or a negative number, without checks.
        /// </summary>
        public int? TransactionID
        {
            get
            {
                return _transactionID;
            }
            set
            {
                this._transactionID = value;
            }
        }

        public int? BatchID
        {
            get
            {
                return _batchID;
            }
            set
            {
                this._batchID = value;
            }
        }

        /// <summary>
        /// String properties accept null, which replaces the empty default set by the constructor.
        /// </summary>
        public string PatientID
        {
            get
            {
                return _patientID;
            }
            set
            {
                this._patientID = value;
            }
        }

        public string PayerID
        {
            get
            {
                return _payerID;
            }
            set
            {
                this._payerID = value;
            }
        }

        public string ProviderCode
        {
            get
            {
                return _providerCode;
            }
            set
            {
                this._providerCode = value;
            }
        }

        public int? AppointmentID
        {
            get
            {
                return _appointmentID;
            }
            set
            {
                this._appointmentID = value;
            }
        }

        public int? CaseID
        {
            get
            {
                return _caseID;
            }
            set
            {
                this._caseID = value;
            }
        }

        /// <summary>
        /// Holds -1 until set; this class gives no meaning to particular status numbers.
        /// </summary>
        public int? VerificationStatus
        {
            get
            {
                return _verificationStatus;
            }
            set
            {
                this._verificationStatus = value;
            }
        }

        public string VerificationDetails
        {
            get
            {
                return _verificationDetails;
            }
            set
            {
                this._verificationDetails = value;
            }
        }

        public string TransactionType
        {
            get
            {
                return _transactionType;
            }
            set
            {
                this._transactionType = value;
            }
        }

        public string Request
        {
            get
            {
                return _request;
            }
            set
            {
                this._request = value;
            }
        }

        public string Response
        {
            get
            {
                return _response;
            }
            set
            {
                this._response = value;
            }
        }

        public int? TransactionStatus
        {
            get
            {
                return _transactionStatus;
            }
            set
            {
                this._transactionStatus = value;
            }
        }

        public string TransactionDetails
        {
            get
            {
                return _transactionDetails;
            }
            set
            {
                this._transactionDetails = value;
            }
        }

        /// <summary>
        /// Accepts null, which replaces the MinValue default.
        /// </summary>
        public DateTime? TransactionDate
        {
            get
            {
                return _transactionDate;
            }
            set
            {
                this._transactionDate = value;
            }
        }
    }
}
