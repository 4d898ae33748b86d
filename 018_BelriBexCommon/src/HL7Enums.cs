/*
 * Enumerations for the HL7 side: event and message types, supported HL7 versions, UI states, code
 * and library kinds, connection status, file name qualifiers, send days, marital status and merge
 * sequence. Most are hidden from COM.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
	#region Enumns - exposed

	[ComVisible(false)]
	public enum eHL7EventType
	{
		A04,
		A08,
		S12,
		S13,
		S14,
		S15,
		S17,
		P03,
		A40,
		A28,
		A31,
		/// <summary>
		/// UNKNOWN is pinned at 100, leaving a gap after the eleven events numbered 0 to 10.
		/// </summary>
		UNKNOWN = 100
	}

	[ComVisible(false)]
	public enum eHL7MessageType
	{
		SIU,
		ADT,
		DFT,
		ACK,
		MRG,
		/// <summary>
		/// Unlike the event enum, UNKNOWN here takes the next value, 5.
		/// </summary>
		UNKNOWN
	}

	public enum ePracticeHL7Versions
	{
		V2_3,
		V2_3_1,
		V2_4
	}

	[ComVisible(false)]
	public enum eApplicationState
	{
		Ready,
		Configuring,
		NewConnection,
		ConnectionList,
		ConnectionEdit,
		ConnectionProtocolEdit,
		ErrorManagement,
		Reports,
		ReportsOutbound,
		ReportsInbound,
		ApplicationSettings
	}

	public enum eas
	{
		up,
		down
	}

	[ComVisible(false)]
	public enum eCodeType
	{
		Provider,
		Transaction,
		Diagnosis
	}

	[ComVisible(false)]
	public enum eConnectionStatus
	{
		Enabled,
		Disabled,
		Unregistered
	}

	public enum eEntityType
	{
		Person,
		NonPerson
	}

	[ComVisible(false)]
	public enum eFileNameQualifier
	{
		None,
		DateTime,
		Sequence,
		Random
	}

	[ComVisible(false)]
	public enum eHL7SendDays
	{
		/// <summary>
		/// SUN is 0 through SAT 6, the same order and values as System.DayOfWeek.
		/// </summary>
		SUN,
		MON,
		TUE,
		WED,
		THU,
		FRI,
		SAT
	}

	/// <summary>
	/// The libraries that can be mapped between systems
	/// </summary>
	[ComVisible(false)]
	public enum eLibraries
	{
		Provider,
		Facility,
		Procedure,
		Diagnosis,
		/// <summary>
		/// None comes last here, so its value is 4, not 0.
		/// </summary>
		None
	}

	[ComVisible(false)]
	public enum eMaritalStatus
	{
		Divorced,
		Seperated,
		Married,
		Single,
		Widowed
	}

	[ComVisible(false)]
	public enum eMergeSequence
	{
		/// <summary>
		/// Starts at 1, so Empty ends up as 8.
		/// </summary>
		PriorPatientIdentifierList = 1,
		PriorAlternatePatientId,
		PriorPatientAccountNumber,
		PriorPatientId,
		PriorVisitNumber,
		PriorAlternateVisitId,
		PriorPatientName,
		Empty
	}

	#endregion	
	
}
