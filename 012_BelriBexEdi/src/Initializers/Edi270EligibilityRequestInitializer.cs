/*
 * Collects the inputs for one eligibility request in a COM-exposed object and checks them before
 * use: appointment, patient, case, transaction ID, payer and guarantor choice, and appointment
 * date. IsValid first checks the settings read through BelriBexInitializer.GetInitializer(). It
 * then accepts the request when an appointment ID, a transaction ID, or a patient with a valid
 * case is present. Each problem is appended as a newline-ended line to that object's
 * ValidationErrorMessage and reported through HandleException. CopyTo duplicates the request
 * fields into another instance, and the factory in this document turns the payer and guarantor
 * strings into enum values.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using BelriBex.Common;
using BelriBex.Common.Utilities;

namespace BelriBex.Edi.Initializers
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients reach this class only through its interfaces, and
    /// they create it by the ProgId below rather than by the .NET class name.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("542B7FE7-8376-49d3-A795-0CE091127CD1")]
    [ProgId("BelriBex.Edi.Initializers.Edi270EligibilityInitializer")]
    public class Edi270EligibilityRequestInitializer : BelriBexComBase, IEdi270EligibilityRequestInitializer
    {
        #region Private Class Variables
        /// <summary>
        /// Protected, so derived initializers can read or set them directly.
        /// </summary>
        protected int _appointmentID;
        protected string _patientID;
        protected int _caseID;
        protected string _payerToUse;
        protected string _insuranceGuarantorToUse;
        protected int _transactionID;
        /// <summary>
        /// Kept as text; nothing here parses or checks it.
        /// </summary>
        protected string appointmentDate;
        #endregion

        #region Public Variable Getters/Setters
        public int AppointmentID
        {
            get { return _appointmentID; }
            set { _appointmentID = value; }
        }

        public string PatientID
        {
            get { return _patientID; }
            set { _patientID = value; }
        }

        public int CaseID
        {
            get { return _caseID; }
            set { _caseID = value; }
        }

        public string PayerToUse
        {
            get { return _payerToUse; }
            set { _payerToUse = value; }
        }

        public string InsuranceGuarantorToUse
        {
            get { return _insuranceGuarantorToUse; }
            set { _insuranceGuarantorToUse = value; }
        }

        public int TransactionID
        {
            get { return _transactionID; }
            set { _transactionID = value; }
        }

        /// <summary>
        /// Verifies the class' argument structure is filled correctly enough to processs the transaction
        /// <returns>boolean</returns>
        /// </summary>
        public bool IsValid()
        {
            // Sets the method name on the base class before any HandleException call in this
            // method.
            MethodName = "IsValid";

            bool initializerIsValid = false;

            try
            {
                // Validate Base
                bool baseInitializerIsValid = BaseInitializerIsValid();

                // Validate Special Properties
                bool appointmentID_IsValid = this.AppointmentID > 0;
                // A null PatientID makes Trim throw; the catch below reports it and IsValid
                // returns false.
                bool patientID_Exists = !(this.PatientID.Trim().Equals(string.Empty));
                // Outside the PNC application this is just CaseID > 0; inside it, it equals
                // patientID_Exists, so a patient ID alone satisfies the middle condition.
                bool caseID_IsValid = IsCaseNumberValid(patientID_Exists);
                bool transactionID_IsValid = this.TransactionID > 0;

                // Any one way of identifying the request is enough. Example: AppointmentID 0,
                // PatientID "P1", CaseID 7 and TransactionID 0 pass through the patient-and-case
                // condition.
                if (appointmentID_IsValid || (patientID_Exists && caseID_IsValid) || transactionID_IsValid)
                {
                    initializerIsValid = true;
                }
                else
                {
                    // Reached only when neither AppointmentID nor TransactionID is positive, so at
                    // least two messages are added. A present PatientID with a missing case yields
                    // Missing AppointmentID, Missing CaseID and Missing TransactionID, but not
                    // Missing PatientID.
                    List<string> validationErrorMessages = new List<string>();

                    if (!appointmentID_IsValid)
                    {
                        validationErrorMessages.Add("Missing AppointmentID");
                    }
                    if (!patientID_Exists)
                    {
                        validationErrorMessages.Add("Missing PatientID");
                    }
                    if (!caseID_IsValid)
                    {
                        validationErrorMessages.Add("Missing CaseID");
                    }
                    if (!transactionID_IsValid)
                    {
                        validationErrorMessages.Add("Missing TransactionID");
                    }
                    
                    foreach (string messages in validationErrorMessages)
                    {
                        IBelriBexInitializer initializer = BelriBexInitializer.GetInitializer();
                        // Each message ends in a newline; the trailing one is cut off further
                        // down.
                        initializer.ValidationErrorMessage += messages + "\n";
                    }
                }

                // Same as initializerIsValid && baseInitializerIsValid. The base check ran first,
                // so its messages come before this method's own in ValidationErrorMessage, and
                // they are appended even when the identifier check passes.
                initializerIsValid = (initializerIsValid == false) ? false : baseInitializerIsValid;

                if (!initializerIsValid)
                {
                    // Remove the last "\n", a new line operator, from the ValidationErrorMessage in the XmlInitializer
                    IBelriBexInitializer initializer = BelriBexInitializer.GetInitializer();
                    // Every path into this block appended at least one newline-ended message
                    // during this call, so the last character removed is that newline.
                    initializer.ValidationErrorMessage = initializer.ValidationErrorMessage.Substring(0, initializer.ValidationErrorMessage.Length - 1);

                    HandleException("Initializer is missing the following required properties to be used to carry out an EDI 270 Eligibility Request: \n" + BelriBexInitializer.GetInitializer().ValidationErrorMessage);
                }
            }
            catch (Exception ex)
            {
                // Any exception raised before the final combination, such as one from a null
                // setting or PatientID, leaves the result false.
                HandleException("Error occurred while validating the initializer.", ex);
            }

            return initializerIsValid;
        }

        public string AppointmentDate
        {
          get { return appointmentDate; }
          set { appointmentDate = value; }
        }
        #endregion

        #region Constructor/Destructor
        public Edi270EligibilityRequestInitializer()
        {
            // With ShowDebugMessages on, each message box is modal and blocks construction until
            // it is dismissed.
            if(ApplicationSettings.appSettings().ShowDebugMessages)
            {
                MessageBox.Show("Entering Edi270EligibilityRequestInitializer constructor");
            }

            this.ModuleName = "Edi270EligibilityRequestInitializer";
            this.MethodName = string.Empty;

            // Set Class Variable Defaults
            _appointmentID = 0;
            _patientID = string.Empty;
            _caseID = 0;
            // These strings must match PatientPayerType and PatientInsuranceGuarantorType member
            // names, because the factory converts them with Enum.Parse and throws on a mismatch.
            _payerToUse = "Primary";
            _insuranceGuarantorToUse = "Primary";
            _transactionID = 0;
            // The default is today's date as the current culture's short date text, so its format
            // depends on the machine's culture settings.
            appointmentDate = DateTime.Now.ToShortDateString();


            if(ApplicationSettings.appSettings().ShowDebugMessages)
            {
                MessageBox.Show("Leaving Edi270EligibilityRequestInitializer constructor");
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The _isDisposed check lets the base disposal run only once; the disposing branch has
            // no resources of its own to release.
            if (!_isDisposed)
            {
                if (disposing)
                {

                }

                base.Dispose(disposing);
            }
            _isDisposed = true;
        }

        ~Edi270EligibilityRequestInitializer()
        {
            // The finalizer passes false, so the disposing branch is skipped.
            this.Dispose(false);
        }
        #endregion

        /// <summary>
        /// Copies this initializer's properties to the istance of another initializer
        /// </summary>
        /// <param name="init">The initializer to copy to</param>
        [ComVisible(false)]
        public void CopyTo(ref Edi270EligibilityRequestInitializer init)
        {
            // Because init is passed by ref, a null argument is replaced by a fresh instance that
            // the caller's variable then refers to; ModuleName and MethodName are not copied.
            if (init == null)
            {
                init = new Edi270EligibilityRequestInitializer();
            }

            // Copy all of the properties
            init.AppointmentID = this.AppointmentID;
            init.CaseID = this.CaseID;
            init.InsuranceGuarantorToUse = this.InsuranceGuarantorToUse;
            init.PatientID = this.PatientID;
            init.PayerToUse = this.PayerToUse;
            init.TransactionID = this.TransactionID;
            // Writing the field directly has the same effect as the property, whose setter only
            // assigns it.
            init.appointmentDate = this.AppointmentDate;
        }

        #region Private Methods
        /// <summary>
        /// Verifies the BaseInitializer properties are filled correctly enough to execute the transaction.
        /// </summary> 
        /// <returns>boolean</returns>
        protected bool BaseInitializerIsValid()
        {
            // Assume the base initializer is valid until validation fails
            bool baseInitializerIsValid = true;

            // Determine if App ID, App Ver, Practice ID, Pra DB Con Str, Shared DB Con Str. or UserName is empty
            bool applicationID_IsInvalid = BelriBexInitializer.GetInitializer().ApplicationID.Trim().Equals(string.Empty);
            // Each setting is read through a fresh GetInitializer() call; a null value makes Trim
            // throw, which IsValid's catch reports.
            bool applicationVersion_IsInvalid = BelriBexInitializer.GetInitializer().ApplicationVersion.Trim().Equals(string.Empty);
            bool practiceID_IsInvalid = BelriBexInitializer.GetInitializer().PracticeID.Trim().Equals(string.Empty);
            bool practiceconnectionstring_IsInvalid = BelriBexInitializer.GetInitializer().PracticeDBConnectionString.Trim().Equals(string.Empty);
            bool managementconnectionstring_IsInvalid = BelriBexInitializer.GetInitializer().SharedDBConnectionString.Trim().Equals(string.Empty);
            bool userName_IsInvalid = BelriBexInitializer.GetInitializer().UserName.Trim().Equals(string.Empty);

            // If App ID, App Ver, Practice ID, Pra DB Con Str, Shared DB Con Str. is empty initialization fails
            if (applicationID_IsInvalid || applicationVersion_IsInvalid || practiceID_IsInvalid || practiceconnectionstring_IsInvalid || managementconnectionstring_IsInvalid || userName_IsInvalid)
            {
                // All six checks run before messages are built, so every missing setting is
                // listed, not just the first.
                baseInitializerIsValid = false;

                List<string> validationErrorMessages = new List<string>();

                if (applicationID_IsInvalid)
                {
                    validationErrorMessages.Add("Missing ApplicationID");
                }
                if (applicationVersion_IsInvalid)
                {
                    validationErrorMessages.Add("Missing ApplicationVersion");
                }
                if (practiceID_IsInvalid)
                {
                    validationErrorMessages.Add("Missing PracticeID");
                }
                if (practiceconnectionstring_IsInvalid)
                {
                    validationErrorMessages.Add("Missing Practice DB Connection String");
                }
                if (managementconnectionstring_IsInvalid)
                {
                    validationErrorMessages.Add("Missing Shared DB Connection String");
                }
                if (userName_IsInvalid)
                {
                    validationErrorMessages.Add("Missing User Name");
                }

                foreach (string messages in validationErrorMessages)
                {
                    IBelriBexInitializer initializer = BelriBexInitializer.GetInitializer();
                    initializer.ValidationErrorMessage += messages + "\n";
                }
            }

            // Returns false without calling HandleException; IsValid does the reporting.
            return baseInitializerIsValid;
        }

        private bool IsCaseNumberValid(bool patientExists)
        {
            bool caseIDIsValid = this.CaseID > 0;

            // If the app is Progress Notes (PNC), the CaseID doesn't need to be defined 
            // and we only need to validate that the PatientID is defined.

            if (BelriBexInitializer.GetInitializer().ApplicationID.Equals(ApplicationType.PNC.ToString()))
            {
                // ApplicationID is compared case-sensitively with the enum name PNC, so only that
                // exact text switches the rule.
                caseIDIsValid = patientExists;
            }

            return caseIDIsValid;
        }
        #endregion
    }  
}
