/*
 * Exposes one EDI request to COM dispatch callers. It covers sending the request, reading its
 * result, getting the request and response text in a chosen format, and its error state.
 */
using System;
using BelriBex.Edi.Initializers;
using BelriBex.Common;
using System.Runtime.InteropServices;

namespace BelriBex.Edi.Requests
{
    [Guid("04C20709-9EB5-49be-A309-0AD7058956C3")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IEdiRequest : IBelriBexErrorable
    {
        [DispId(1)]
        bool HasBeenSent { get; }
        [DispId(2)]
        void Send();
		[DispId(3)]
		string Result { get; }
		[DispId(4)]
		string GetRequest(string format);
		[DispId(5)]
		string GetResponse(string format);
		[DispId(6)]
		BelriBexError Error { get; }
		[DispId(7)]
		void ClearError();
		[DispId(8)]
		bool HasError { get; }
		/// <summary>
		/// Not COM-visible, so BatchID takes no DispId and is reachable only from .NET code.
		/// </summary>
		[ComVisible(false)]
		int BatchID { get; set; }
		[DispId(9)]
		void Dispose();
		/// <summary>
		/// Returns the concrete initializer class, not its interface.
		/// </summary>
		[DispId(10)]
		Edi270EligibilityRequestInitializer Edi270Initializer { get; set; }

    }
}
