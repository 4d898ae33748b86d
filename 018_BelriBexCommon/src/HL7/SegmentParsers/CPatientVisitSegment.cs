using System;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.HL7.SegmentParsers
{
	/// <summary>
	/// This class parses an HL7 PV1 segment into its elements.
	/// </summary>
    /// <created>July 6, 2011</created>
	public class CPatientVisitSegment: CHL7Segment
	{
		/// <summary>
		/// Stays default(DateTime) when the segment has fewer than 45 fields.
		/// </summary>
		private DateTime AdmitDateTime;					//PV1-44: Directly 
		private string PatientClass = "";				//PV1-2: Directly
		private string PointOfCare = "";					//PV1-3-1: Directly
		private string LocationDescription = "";		//PV1-3-9: Directly
		private string AttendingDoctorID = "";			//PV1-7-1: Directly
		private string AttendingDoctorLastName = "";	//PV1-7-2: Directly
		private string AttendingDoctorFirstName = "";	//PV1-7-3: Directly


		/// <summary>
		/// Each value equals its index in Fields, because index 0 holds the segment name.
		/// </summary>
		enum eFieldPositions : int
		{
			Header = 0,
			SetID,
			PatientClass,
			AssignedPatientLocation,
			AdmissionType,
			PreadmitNumber,
			PriorPatientLocation,
			AttendingDoctor,
			ReferringDoctor,
			ConsultingDoctor,
			HospitalService,
			TemporaryLocation,
			PreadmitTestIndicator,
			ReadmissionIndicator,
			AdmitSource,
			AmbulatoryStatus,
			VIPIndicator,
			AdmittingDoctor,
			PatientType,
			VisitNumber,
			FinancialClass,
			ChargePriceIndicator,
			CourtesyCode,
			CreditRating,
			ContractCode,
			ContractEffectiveDate,
			ContractAmount,
			ContractPeriod,
			InterestCode,
			TransfertoBadDebtCode,
			TransfertoBadDebtDate,
			BadDebtAgencyCode,
			BadDebtTransferAmount,
			BadDebtRecoveryAmount,
			DeleteAccountIndicator,
			DeleteAccountDate,
			DischargeDisposition,
			DischargedtoLocation,
			DietType,
			ServicingFacility,
			BedStatus,
			AccountStatus,
			PendingLocation,
			PriorTemporaryLocation,
			AdmitDateTime,

		}
        /// <summary>
        /// This constructor parses the HL7 PV1 segment passed as an array of Strings into its component components.
        /// </summary>
        /// <param name="Delimiters">The set of Delimiters for this segment.</param>
        /// <param name="Fields">The PV1 segment passed in as an array of Strings for each of its constituent Fields.</param>
        /// <created>July 6, 2011</created>
        public CPatientVisitSegment(string[] Fields, CSegmentDelimiters Delimiters)
        {
            // Components are split on the message's component delimiter, so "ICU^^^^^^^^East Wing"
            // gives "ICU" as point of care and "East Wing" as the ninth component.
            string[] FieldComponents = null;
            char[] ComponentDelimiters = { Delimiters.ComponentDelimiter };
            string field;

            SegmentType = eSegmentType.PV1;

            PatientClass = Fields.Length > (int)eFieldPositions.PatientClass ? Fields[(int)eFieldPositions.PatientClass] : "";

            field = Fields.Length > (int)eFieldPositions.AssignedPatientLocation ? Fields[(int)eFieldPositions.AssignedPatientLocation] : "";
            FieldComponents = field.Split(ComponentDelimiters);
            if (FieldComponents.Length >= 1) PointOfCare = FieldComponents[0];
            // The location description is the ninth component (index 8), so it is only read when
            // at least nine components are present.
            if (FieldComponents.Length >= 9) LocationDescription = FieldComponents[8];

            field = Fields.Length > (int)eFieldPositions.AttendingDoctor ? Fields[(int)eFieldPositions.AttendingDoctor] : "";
            FieldComponents = field.Split(ComponentDelimiters);
            if (FieldComponents.Length >= 1) AttendingDoctorID = FieldComponents[0];
            if (FieldComponents.Length >= 2) AttendingDoctorLastName = FieldComponents[1];
            if (FieldComponents.Length >= 3) AttendingDoctorFirstName = FieldComponents[2];

            // AdmitDateTime is index 44, so the segment needs at least 45 fields. A shorter
            // segment is still a successful parse, with no admit time.
            if (Fields.Length >= 45)
            {
				field = Fields[(int)eFieldPositions.AdmitDateTime];
				try
				{
					AdmitDateTime = Utils.ParseTS(field);
				}
				catch (Exception)
				{
					// The parse fails only when an admit time field is present and Utils.ParseTS
					// throws on it.
					ParseError = "Invalid Admit Date-Time in PV1 segment";
					return;
				}
			}
			// Only set after every step has passed; each failure path returns before reaching it.
			ParsedSuccessfully = true;
		}
    }
}
