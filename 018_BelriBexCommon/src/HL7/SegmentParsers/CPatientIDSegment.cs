using System;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.HL7.SegmentParsers
{
	/// <summary>
	/// This class parses an HL7 PID segment into the patient's identity.
	/// </summary>
	public class CPatientIDSegment : CHL7Segment
	{
		public string PatientID = "";			//PID-3-1: the chart number
		public string LastName = "";			//PID-5-1
		public string FirstName = "";			//PID-5-2
		public string MiddleName = "";			//PID-5-3
		public DateTime BirthDate;				//PID-7
		public string Sex = "";					//PID-8
		public string AccountNumber = "";		//PID-18-1
		public string SocialSecurity = "";		//PID-19

		/// <summary>
		/// Each value equals its index in Fields, because index 0 holds the segment name.
		/// </summary>
		enum eFieldPositions : int
		{
			Header = 0,
			SetID,
			ExternalID,
			InternalID,
			AlternateID,
			PatientName,
			MothersMaidenName,
			BirthDate,
			Sex,
			AccountNumber = 18,
			SocialSecurity
		}

		/// <summary>
		/// The segment needs the patient name (PID-5); the later fields are read when present.
		/// </summary>
		public CPatientIDSegment(string[] Fields, CSegmentDelimiters Delimiters)
		{
			char[] ComponentDelimiters = { Delimiters.ComponentDelimiter };
			SegmentType = eSegmentType.PID;

			if (Fields.Length <= (int)eFieldPositions.PatientName)
			{
				ParseError = "Insufficient fields in PID segment";
				return;
			}

			PatientID = Fields[(int)eFieldPositions.InternalID].Split(ComponentDelimiters)[0];
			string[] name = Fields[(int)eFieldPositions.PatientName].Split(ComponentDelimiters);
			LastName = name[0];
			if (name.Length >= 2) FirstName = name[1];
			if (name.Length >= 3) MiddleName = name[2];

			if (Fields.Length > (int)eFieldPositions.BirthDate)
			{
				try
				{
					BirthDate = Utils.ParseTS(Fields[(int)eFieldPositions.BirthDate]);
				}
				catch (Exception)
				{
					ParseError = "Invalid Birth Date in PID segment";
					return;
				}
			}
			if (Fields.Length > (int)eFieldPositions.Sex) Sex = Fields[(int)eFieldPositions.Sex];
			if (Fields.Length > (int)eFieldPositions.AccountNumber) AccountNumber = Fields[(int)eFieldPositions.AccountNumber].Split(ComponentDelimiters)[0];
			if (Fields.Length > (int)eFieldPositions.SocialSecurity) SocialSecurity = Fields[(int)eFieldPositions.SocialSecurity];

			ParsedSuccessfully = true;
		}
	}
}
