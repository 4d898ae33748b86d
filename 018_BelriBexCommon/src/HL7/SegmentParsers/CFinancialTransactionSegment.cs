/*
 * Turns one FT1 financial transaction segment, already split into fields, into typed values held
 * in public fields and properties. The constructor does all the work. It checks the field count,
 * then parses the set ID, date and quantity, and stops at the first of these that fails by setting
 * ParseError and returning. It then splits the location, diagnosis, performer and procedure
 * composites on the component delimiter, and the optional modifier field on the repetition
 * delimiter. ParsedSuccessfully is set only when every step completes.
 */
using System;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.HL7.SegmentParsers
{
	/// <summary>
	/// This class parses an HL7 FT1 segment into its elements.
	/// </summary>
	public class CFinancialTransactionSegment: CHL7Segment
	{
		/// <summary>
		/// Left at DateTime's default value when parsing stops before the date, so callers should
		/// check ParsedSuccessfully before using it.
		/// </summary>
		public DateTime TransactionDate;						//FT1-4: Directly
		private int transactionUnits;
		/// <summary>
		/// Unlike the public string fields below, the four modifiers have no initializer, so any
		/// modifier not present in FT1-26 stays null rather than empty.
		/// </summary>
		private string transactionModifier1;				//FT1-26-1: Directly
		private string transactionModifier2;				//FT1-26-2: Directly
		private string transactionModifier3;				//FT1-26-3: Directly
		private string transactionModifier4;				//FT1-26-4: Directly

		/// <summary>
		/// Get accessor for the TransactionUnits property
		/// </summary>
		public int TransactionUnits
		{
			get {return transactionUnits;}
			set {transactionUnits = value;}
		}

		/// <summary>
		/// Get accessor for the TransactionModifier1 property
		/// </summary>
		public string TransactionModifier1
		{
			get {return transactionModifier1;}
			set {transactionModifier1 = value;}
		}

		/// <summary>
		/// Get accessor for the TransactionModifier2 property
		/// </summary>
		public string TransactionModifier2
		{
			get {return transactionModifier2;}
			set {transactionModifier2 = value;}
		}

		/// <summary>
		/// Get accessor for the TransactionModifier3 property
		/// </summary>
		public string TransactionModifier3
		{
			get {return transactionModifier3;}
			set {transactionModifier3 = value;}
		}

		/// <summary>
		/// Get accessor for the TransactionModifier4 property
		/// </summary>
		public string TransactionModifier4
		{
			get {return transactionModifier4;}
			set {transactionModifier4 = value;}
		}

		public int ProcessingOrder = 1;						//FT1-1: Directly
		public string TransactionType = "";					//FT1-6: Directly
		/// <summary>
		/// Kept at 1 when FT1-10 is empty, since the constructor parses the quantity only for a
		/// non-empty field.
		/// </summary>
		public int TransactionQuantity = 1;					//FT1-10: Directly
		public string PointOfCare = "";						//FT1-16-1: Directly
		public string Room = "";								//FT1-16-2: Directly
		public string Bed = "";									//FT1-16-3: Directly
		public string Facility = "";							//FT1-16-4: Directly
		public string DiagnosisID = "";						//FT1-19-1: Directly
		public string DiagnosisDescription = "";			//FT1-19-2: Directly
		public string DiagnosisCodingSystem = "";			//FT1-19-3: Directly
		public string PerformedByID = "";					//FT1-20-1: Directly
		public string PerformedByFamilyName = "";			//FT1-20-2: Directly
		public string PerformedByGivenName = "";			//FT1-20-3: Directly
		public string ProcedureID = "";						//FT1-25-1: Directly
		public string ProcedureDescription = "";			//FT1-25-2: Directly
		public string ProcedureCodingSystem = "";			//FT1-25-3: Directly
		public string Mod1 = "";
		public string Mod2 = "";
		public string Mod3 = "";
		public string Mod4 = "";

		/// <summary>
		/// Each member's value is the array index of that field. Header takes 0 for the segment
		/// name, so the index equals the FT1 field number; for example, TransactionQuantity is 10
		/// for FT1-10 and TransactionModifiers is 26.
		/// </summary>
		enum eFieldPositions : int
		{
			Header = 0,
			SetID,
			TransactionID,
			TransactionBatchID,
			TransactionDate,
			TransactionPostingDate,
			TransactionType,
			TransactionCode,
			TransactionDescription,
			TransactionDescriptionAlt,
			TransactionQuantity,
			TransactionAmountExtended,
			TransactionAmountUnit,
			DepartmentCode,
			InsurancePlanID,
			InsuranceAmount,
			AssignedPatientLocation,
			FeeSchedule,
			PatientType,
			DiagnosisCode,
			PerformedByCode,
			OrderedByCode,
			UnitCost,
			FillerOrderNumber,
			EnteredByCode,
			ProcedureCode,
			TransactionModifiers
		}

        /// <summary>
        /// This constructor parses the HL7 FT1 segment passed as an array of Strings into its component components.
        /// </summary>
        /// <param name="Delimiters">The set of Delimiters for this segment.</param>
        /// <param name="Fields">The FT1 segment passed in as an array of Strings for each of its constituent Fields.</param>
        /// <created>July 6, 2011</created>
        public CFinancialTransactionSegment(string[] Fields, CSegmentDelimiters Delimiters)
        {
            string[] FieldComponents = null;
            string[] ModifierComponents = null;
            char[] ComponentDelimiters = { Delimiters.ComponentDelimiter };
            // Modifiers arrive as repetitions of FT1-26, so that field is split on the repetition
            // delimiter rather than the component delimiter.
            char[] ModifierDelimiters = { Delimiters.RepetitionDelimiter };
            string InputString, TrimmedString;

            SegmentType = eSegmentType.FT1;

            // Indices up to ProcedureCode (25) are read unconditionally, so 26 elements is the
            // minimum. With fewer, only ParseError is set and ParsedSuccessfully is left unset.
            if (Fields.Length < 26)
            {
                ParseError = "Insufficient Fields in FT1 segment";
            }
            else
            {
                try
                {
                    // int.Parse throws on empty, non-numeric or out-of-range text such as "abc" or
                    // "2147483648". The catch records the error, and the early return leaves every
                    // later field at its default.
                    ProcessingOrder = int.Parse(Fields[(int)eFieldPositions.SetID]);
                }
                catch (Exception)
                {
                    ParseError = "Invalid Processing Order in FT1 segment";
                    return;
                }

                InputString = Fields[(int)eFieldPositions.TransactionDate];
                try
                {
                    TransactionDate = Utils.ParseTS(InputString);
                }
                catch (Exception)
                {
                    ParseError = "Invalid Transaction Date in FT1 segment";
                    return;
                }

                TransactionType = Fields[(int)eFieldPositions.TransactionType];

                try
                {
                    // An empty FT1-10 is allowed and keeps the default of 1, but a non-empty value
                    // that is not an integer fails the whole segment.
                    if (Fields[(int)eFieldPositions.TransactionQuantity] != "")
                    {
                        TransactionQuantity = int.Parse(Fields[(int)eFieldPositions.TransactionQuantity]);
                    }
                }
                catch (Exception)
                {
                    ParseError = "Invalid Transaction Quantity in FT1 segment";
                    return;
                }

                InputString = Fields[(int)eFieldPositions.AssignedPatientLocation];
                // Splitting an empty string yields one empty element, so the first component is
                // always assigned. For example, "ICU^101^B" gives PointOfCare "ICU", Room "101"
                // and Bed "B", and Facility stays empty because only three components exist.
                FieldComponents = InputString.Split(ComponentDelimiters);
                if (FieldComponents.Length >= 1) PointOfCare = FieldComponents[0];
                if (FieldComponents.Length >= 2) Room = FieldComponents[1];
                if (FieldComponents.Length >= 3) Bed = FieldComponents[2];
                if (FieldComponents.Length >= 4) Facility = FieldComponents[3];

                InputString = Fields[(int)eFieldPositions.DiagnosisCode];
                FieldComponents = InputString.Split(ComponentDelimiters);
                if (FieldComponents.Length >= 1) DiagnosisID = FieldComponents[0];
                if (FieldComponents.Length >= 2) DiagnosisDescription = FieldComponents[1];
                if (FieldComponents.Length >= 3) DiagnosisCodingSystem = FieldComponents[2];

                InputString = Fields[(int)eFieldPositions.PerformedByCode];
                FieldComponents = InputString.Split(ComponentDelimiters);
                // The performer ID is upper-cased, so "ab12" is stored as "AB12"; the name
                // components are stored as received.
                if (FieldComponents.Length >= 1) PerformedByID = FieldComponents[0].ToUpper();
                if (FieldComponents.Length >= 2) PerformedByFamilyName = FieldComponents[1];
                if (FieldComponents.Length >= 3) PerformedByGivenName = FieldComponents[2];

                InputString = Fields[(int)eFieldPositions.ProcedureCode];
                FieldComponents = InputString.Split(ComponentDelimiters);
                if (FieldComponents.Length >= 1) ProcedureID = FieldComponents[0];
                if (FieldComponents.Length >= 2) ProcedureDescription = FieldComponents[1];
                if (FieldComponents.Length >= 3) ProcedureCodingSystem = FieldComponents[2];

                // FT1-26 is optional: a 26-element array ends at the procedure code, and in that
                // case all four modifiers stay null.
                if (Fields.Length > 26)
                {
                    InputString = Fields[(int)eFieldPositions.TransactionModifiers];
                    ModifierComponents = InputString.Split(ModifierDelimiters);
                    if (ModifierComponents.Length >= 1)
                    {
                        TrimmedString = ModifierComponents[0];
                        // Empty repetitions are skipped, so for "25~~59" modifier 1 is "25",
                        // modifier 2 stays null and modifier 3 is "59". Repetitions beyond the
                        // fourth are ignored.
                        if (TrimmedString.Length > 0) TransactionModifier1 = TrimmedString.Trim();
                    }
                    if (ModifierComponents.Length >= 2)
                    {
                        TrimmedString = ModifierComponents[1];
                        if (TrimmedString.Length > 0) TransactionModifier2 = TrimmedString.Trim();
                    }
                    if (ModifierComponents.Length >= 3)
                    {
                        TrimmedString = ModifierComponents[2];
                        if (TrimmedString.Length > 0) TransactionModifier3 = TrimmedString.Trim();
                    }
                    if (ModifierComponents.Length >= 4)
                    {
                        TrimmedString = ModifierComponents[3];
                        if (TrimmedString.Length > 0) TransactionModifier4 = TrimmedString.Trim();
                    }
                }
                // Reached only when no step returned early. Fields that were merely absent from a
                // composite still count as success.
                ParsedSuccessfully = true;
            }
        }
    }
}
