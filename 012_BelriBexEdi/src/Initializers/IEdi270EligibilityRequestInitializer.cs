/*
 * Exposes the settings of a 270 eligibility request to COM late binding, along with a validity
 * check, error state and disposal. The fixed Guid and DispIds keep the dispatch contract stable
 * for COM callers.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Edi.Initializers
{
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("D445840D-ED38-4da3-A404-94C2F9E156BD")]
	public interface IEdi270EligibilityRequestInitializer
	{
		[DispId(1)]
		int AppointmentID { get; set; }
		[DispId(2)]
		string PatientID { get; set; }
		[DispId(3)]
		int CaseID { get; set; }
		[DispId(4)]
		string PayerToUse { get; set; }
		[DispId(5)]
		string InsuranceGuarantorToUse { get; set; }
		[DispId(6)]
		bool IsValid();
		[DispId(7)]
		void ClearError();
		[DispId(8)]
		bool HasError { get; }
		[DispId(9)]
		int TransactionID { get; set; }
		[DispId(10)]
		void Dispose();
		[DispId(11)]
		string AppointmentDate { get; set; }
		/// <summary>
		/// Hidden from COM, so only .NET code can call it, passing the concrete initializer by
		/// reference.
		/// </summary>
		[ComVisible(false)]
		void CopyTo(ref Edi270EligibilityRequestInitializer init);
	}
}
