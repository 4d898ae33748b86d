using System;
using BelriBex.Edi.Edi270;
using BelriBex.Common;
using BelriBex.Common.Cryptography;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Initializers
{
    /// <summary>
    /// The EdiProcessorInitializerFactory is responsible for creating objects derived from 
    /// EdiProcessorInitializer automatically. This allows you to simply specify the Initializer used 
    /// in your application, and the EdiProcessorManager will create the IEdiMessageInitializer
    /// to encapsulate the executing EdiProcesor's Initailizer.
    ///
    /// Initializers created through this class will contain think wrappers for EdiProcessorInit.
    /// </summary>
    public class EdiProcessorInitializerFactory
    {
        /// <summary>
        /// Creates the DataAccessInitializer automatically.  This is used mostly in parallel
        /// with the CreateEdiMessageInitializer()
        /// </summary>
        /// <param name="initializer">IBelriBexInitializer object that is supplied by the factory</param>
        /// <returns>DataAccessInitializer</returns>
        public DataAccessInitializer CreateDataAccessInitializer(IBelriBexInitializer initializer)
        {
            // The connection strings are held encrypted on the shared initializer and are
            // decrypted only here.
            DataAccessInitializer dataAccessInitializer = new DataAccessInitializer();
            dataAccessInitializer.DatabaseProvider = BelriBexInitializer.GetInitializer().GetDatabaseProvider();
            dataAccessInitializer.SharedDBConnectionString = Cryptography.DecryptConnectionString(BelriBexInitializer.GetInitializer().SharedDBConnectionString);
            dataAccessInitializer.PracticeDBConnectionString = Cryptography.DecryptConnectionString(BelriBexInitializer.GetInitializer().PracticeDBConnectionString);

            return dataAccessInitializer;
        }

        /// <summary>
        /// Creates the IEdiMessageInitializer type automatically.  This is used mostly in parallel
        /// with the CreateDataAccessInitializer()
        /// </summary>
        /// <param name="initializer">IBelriBexInitializer object that is supplied by the factory</param>
        /// <returns>IEdiMessageInitializer</returns>
        public IEdiMessageInitializer CreateEdiMessageInitializer(Edi270EligibilityRequestInitializer initializer)
        {
            IEdiMessageInitializer ediInitializer = null;

            // Dispatch is on the exact runtime type name, so a subclass of
            // Edi270EligibilityRequestInitializer has a different name and is rejected. A null
            // initializer throws NullReferenceException here.
            Type type = initializer.GetType();
            string initializerName = type.Name;

            switch (initializerName)
            {
                case "Edi270EligibilityRequestInitializer":
                    ediInitializer = GenerateEdi270DataInitializer(initializer);
                    break;

                default:
                    {
                        throw new ArgumentException(string.Format("Initialier: {0} is not supported.", type));
                    }
            }

            return ediInitializer;
        }

        /// <summary>
        /// Generate the EdiProcessorDataInitializer based on the IBelriBexInitializer type
        /// </summary>
        /// <param name="initializer">The generic initializer type</param>
        /// <returns>Edi270DataInitializer</returns>
        private Edi270DataInitializer GenerateEdi270DataInitializer(Edi270EligibilityRequestInitializer requestInitializer)
        {
            Edi270DataInitializer edi270Initializer = new Edi270DataInitializer();
            edi270Initializer.AppointmentID = requestInitializer.AppointmentID;
            edi270Initializer.CaseID = requestInitializer.CaseID;
            edi270Initializer.PatientID = requestInitializer.PatientID;
            edi270Initializer.PayerType = GetPatientPayerType(requestInitializer.PayerToUse);
            edi270Initializer.UserName = BelriBexInitializer.GetInitializer().UserName;
            edi270Initializer.TransactionID = requestInitializer.TransactionID;
            edi270Initializer.ServiceType = "ELI";
            edi270Initializer.AppointmentDate = requestInitializer.AppointmentDate;

            edi270Initializer.InsuranceGuarantorType = GetPatientInsuranceGuarantorType(requestInitializer.InsuranceGuarantorToUse);

            // An exact, case-sensitive match on ApplicationID selects the legacy credential
            // encryption. Every other ID gets Simple.
            if (BelriBexInitializer.GetInitializer().ApplicationID.Equals("Welnenix"))
            {
                edi270Initializer.PICredentialEncryptionType = EncryptionType.Legacy;
            }
            else
            {
                edi270Initializer.PICredentialEncryptionType = EncryptionType.Simple;
            }

            return edi270Initializer;
        }

        /// <summary>
        /// Matching ignores case. An ID other than the two listed gives default(DatabaseProvider),
        /// and a null ID throws.
        /// </summary>
        private DatabaseProvider GetDatabaseProvider(string applicationID)
        {
            DatabaseProvider provider = default(DatabaseProvider);

            switch (applicationID.ToLower())
            {
                case "welnenix":
                    provider = DatabaseProvider.SqlServer;
                    break;
                case "quadero":
                    provider = DatabaseProvider.Firebird;
                    break;
            }

            return provider;
        }

        /// <summary>
        /// Takes the string value passed in and converts it to the PatientPayerType enum value
        /// </summary>
        /// <param name="payerType">string value of the PatientPayerType</param>
        /// <returns>PatientPayerType type</returns>
        private PatientPayerType GetPatientPayerType(string payerType)
        {
            PatientPayerType patientPayerType = PatientPayerType.Primary;

            try
            {
                // Enum.Parse is case-sensitive and also accepts numeric strings. Any failure,
                // including a null string, is rethrown as a plain Exception that does not keep the
                // original as its inner exception.
                patientPayerType = (PatientPayerType)Enum.Parse(typeof(PatientPayerType), payerType);
            }
            catch (Exception)
            {
                throw new Exception("PayerTypeToUse has an invalid value. Ensure that either Primary, Secondary, or Tertiary is selected.");
            }

            return patientPayerType;
        }

        /// <summary>
        /// Takes the string value passed in and converts it to the PatientInsuranceGuarantorType enum value
        /// </summary>
        /// <param name="insGuarantorTypeToUse">string value of the PatientInsuranceGuarantorType</param>
        /// <returns>PatientInsuranceGuarantorType</returns>
        private PatientInsuranceGuarantorType GetPatientInsuranceGuarantorType(string insGuarantorTypeToUse)
        {
            PatientInsuranceGuarantorType patientInsGuarantorType = PatientInsuranceGuarantorType.Primary;

            try
            {
                // Same rules as GetPatientPayerType: names are case-sensitive, numeric strings are
                // accepted, and failures are rethrown as a plain Exception.
                patientInsGuarantorType = (PatientInsuranceGuarantorType)Enum.Parse(typeof(PatientInsuranceGuarantorType), insGuarantorTypeToUse);
            }
            catch (Exception)
            {
                throw new Exception("PatientInsuranceGuarantorTypeToUse has an invalid value. Ensure that either Primary, Secondary, or Tertiary is selected.");
            }

            return patientInsGuarantorType;
        }
    }
}
