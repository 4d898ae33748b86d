using System;
using System.Collections.Generic;
using BelriBex.Common;
using BelriBex.Common.Cryptography;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi270
{
	/// <summary>
	/// The data of one 270 eligibility request, read from the practice database for the
	/// appointment, the patient and case, or the earlier transaction the initializer names: the
	/// patient, the insurance of the case the PayerType picks with its insured (the subscriber,
	/// from the policy InsuranceGuarantorType picks), the payer, the provider with his eligibility
	/// enrolment with the payer, and the receiver the request goes to. Each value is a named field
	/// the payer's field mappings can give to a template token; a field with no data is empty.
	/// </summary>
	public class Edi270MessageData
	{
		private readonly Dictionary<string, string> _fields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		private readonly Edi270DataAccess _dataAccess;
		private string _patientID;
		private int _caseID;
		private int _appointmentID;
		private string _messageContents = string.Empty;

		public Edi270MessageData(Edi270DataInitializer ediDataInitializer, DataAccessInitializer dataAccessInitializer)
		{
			_dataAccess = new Edi270DataAccess(dataAccessInitializer);
			_patientID = ediDataInitializer.PatientID;
			_caseID = ediDataInitializer.CaseID;
			_appointmentID = ediDataInitializer.AppointmentID;

			// The request is for an appointment, a patient's case, or a transaction sent before.
			if (_appointmentID > 0)
			{
				LoadFields("SELECT PatientID, CaseID FROM EdiAppointment WHERE AppointmentID = @appointmentID", "@appointmentID", _appointmentID);
				_patientID = this["PatientID"];
				_caseID = ToInt32(this["CaseID"]);
			}
			else if (_patientID.Trim().Length == 0 && ediDataInitializer.TransactionID > 0)
			{
				LoadFields("SELECT PatientID, CaseID, AppointmentID FROM EdiTransaction WHERE TransactionID = @transactionID", "@transactionID", ediDataInitializer.TransactionID);
				_patientID = this["PatientID"];
				_caseID = ToInt32(this["CaseID"]);
				_appointmentID = ToInt32(this["AppointmentID"]);
			}
			_fields["PatientID"] = _patientID;
			_fields["AppointmentDate"] = ediDataInitializer.AppointmentDate;
			_fields["CurrentDate"] = DateTime.Now.ToString();
			_fields["ControlNumber"] = DateTime.Now.ToString("HHmmssfff");

			LoadFields("SELECT ProviderCode, FacilityCode FROM EdiCase WHERE PatientID = @patientID AND CaseID = @caseID",
				"@patientID", _patientID, "@caseID", _caseID);

			// Priority 1 to 3 is the primary, secondary or tertiary insurance of the case. The
			// subscriber is the insured of the policy of the guarantor type asked for, or of the
			// payer's own policy.
			int payerPriority = (int)ediDataInitializer.PayerType + 1;
			int guarantorPriority = ediDataInitializer.InsuranceGuarantorType <= PatientInsuranceGuarantorType.Tertiary
				? (int)ediDataInitializer.InsuranceGuarantorType + 1 : payerPriority;
			const string policy = "FROM EdiCaseInsurance WHERE PatientID = @patientID AND CaseID = @caseID AND Priority = @priority";
			LoadFields("SELECT InsuranceCode, PolicyNumber AS SubscriberMemberID, GroupNumber AS SubscriberGroupNumber " + policy,
				"@patientID", _patientID, "@caseID", _caseID, "@priority", payerPriority);
			LoadFields("SELECT InsuredID " + policy, "@patientID", _patientID, "@caseID", _caseID, "@priority", guarantorPriority);

			LoadFields("SELECT LastName AS PatientLastName, FirstName AS PatientFirstName, MiddleName AS PatientMiddleName, " +
				"BirthDate AS PatientBirthDate, Sex AS PatientSex FROM EdiPatient WHERE PatientID = @patientID", "@patientID", _patientID);
			LoadFields("SELECT LastName AS SubscriberLastName, FirstName AS SubscriberFirstName, MiddleName AS SubscriberMiddleName, " +
				"BirthDate AS SubscriberBirthDate, Sex AS SubscriberSex FROM EdiPatient WHERE PatientID = @insuredID", "@insuredID", this["InsuredID"]);
			_fields["PatientIsSubscriber"] = this["InsuredID"].Equals(_patientID, StringComparison.OrdinalIgnoreCase) ? "Y" : "N";

			LoadFields("SELECT Name AS PayerName, InsuranceCategory, PayerID, ReceiverID, " +
				"EligibilityPasswordRequired AS IsPayerEligibilityEnrollmentPasswordRequired, " +
				"EligibilityUserNameRequired AS IsPayerEligibilityEnrollmentUserNameRequired FROM EdiInsurance WHERE InsuranceCode = @insuranceCode",
				"@insuranceCode", InsuranceCode);
			LoadFields("SELECT LastName AS ProviderLastName, FirstName AS ProviderFirstName, NPI AS ProviderNPI, TaxID AS ProviderTaxID " +
				"FROM EdiProvider WHERE ProviderCode = @providerCode", "@providerCode", ProviderCode);
			LoadFields("SELECT UserID AS ProviderEligibilityEnrollmentUserID, Password AS ProviderEligibilityEnrollmentPassword " +
				"FROM EdiProviderEnrollment WHERE ProviderCode = @providerCode AND InsuranceCode = @insuranceCode",
				"@providerCode", ProviderCode, "@insuranceCode", InsuranceCode);
			LoadFields("SELECT ReceiverCode, Name AS ReceiverName, ServerUrl AS ReceiverServerUrl, HostName AS ReceiverHostName, " +
				"LoginID AS ReceiverLoginID, LoginPassword AS ReceiverLoginPassword, CertificateFile AS ReceiverCertificateFile, " +
				"SubmitterID AS ReceiverSubmitterID FROM EdiReceiver WHERE ReceiverID = @receiverID", "@receiverID", ReceiverID);

			// The passwords are stored encrypted the way the calling application keeps them.
			if (ediDataInitializer.PICredentialEncryptionType == EncryptionType.Legacy)
			{
				DecryptField("ReceiverLoginPassword");
				DecryptField("ProviderEligibilityEnrollmentPassword");
			}
		}

		/// <summary>The value of a field, empty when the request has no such data.</summary>
		public string this[string dataField]
		{
			get
			{
				string value;
				return _fields.TryGetValue(dataField, out value) ? value : string.Empty;
			}
		}

		public string PatientID { get { return _patientID; } }

		public int CaseID { get { return _caseID; } }

		public int AppointmentID { get { return _appointmentID; } }

		/// <summary>The payer's ID, empty when the insurance has none (or the case no insurance).</summary>
		public string PayerID { get { return this["PayerID"]; } }

		public string ProviderCode { get { return this["ProviderCode"]; } }

		public string InsuranceCode { get { return this["InsuranceCode"]; } }

		public string InsuranceCategory { get { return this["InsuranceCategory"]; } }

		/// <summary>The built message, set by Edi270Message once it is transformed.</summary>
		public string MessageContents
		{
			get { return _messageContents; }
			set { _messageContents = value; }
		}

		public string ReceiverLoginID { get { return this["ReceiverLoginID"]; } }

		public string ReceiverLoginPassword { get { return this["ReceiverLoginPassword"]; } }

		public string ReceiverCode { get { return this["ReceiverCode"]; } }

		public string ReceiverServerUrl { get { return this["ReceiverServerUrl"]; } }

		public string ReceiverCertificateFile { get { return this["ReceiverCertificateFile"]; } }

		public string ReceiverHostName { get { return this["ReceiverHostName"]; } }

		public int ReceiverID { get { return ToInt32(this["ReceiverID"]); } }

		/// <summary>
		/// Reads the first row of a query into the fields, one per column under its name.
		/// </summary>
		private void LoadFields(string sql, params object[] parameters)
		{
			NullableDataReader reader = _dataAccess.ExecuteReader(sql, parameters);
			try
			{
				if (reader.Read())
				{
					for (int i = 0; i < reader.FieldCount; i++)
						_fields[reader.GetName(i)] = reader.GetString(reader.GetName(i));
				}
			}
			finally
			{
				reader.Close();
			}
		}

		private void DecryptField(string dataField)
		{
			if (this[dataField].Length > 0)
			{
				using (ObreNixCryptography cryptography = new ObreNixCryptography())
					_fields[dataField] = cryptography.DecryptText(this[dataField]);
			}
		}

		private static int ToInt32(string value)
		{
			int number;
			return int.TryParse(value, out number) ? number : 0;
		}
	}
}
