/*
 * Exposes a collection of EdiRequest objects to COM. It supports adding, removing, clearing and
 * index access, plus a cursor set by MoveFirstRequest, advanced by MoveNextRequest and read
 * through CurrentRequest. It also offers a batch send, shared error state and disposal.
 */
using System;
using BelriBex.Common;
using System.Runtime.InteropServices;

namespace BelriBex.Edi.Requests
{
    [Guid("2B8E0347-93C1-487e-A5C3-158201947271")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IEdiRequestManager : IBelriBexErrorable
    {
		[DispId(1)]
		 void AddRequest(EdiRequest ediRequest);
        [DispId(2)]
        int  RequestCount { get; }
        /// <summary>
        /// The two RemoveRequest overloads carry separate DispIds, so dispatch callers reach each
        /// one by its own ID.
        /// </summary>
        [DispId(3)]
        EdiRequest RemoveRequest();
        [DispId(4)]
        EdiRequest RemoveRequest(int requestIndex);
        [DispId(5)]
        int ClearRequests();
        [DispId(6)]
        void MoveFirstRequest();
        [DispId(7)]
        void MoveNextRequest();
        [DispId(8)]
        EdiRequest CurrentRequest { get; }
        [DispId(9)]
        EdiRequest GetRequest(int requestIndex);
		[DispId(10)]
		void SendRequests();
		[DispId(11)]
		BelriBexError Error { get; }
		[DispId(12)]
		void ClearError();
		[DispId(13)]
		bool HasError { get; }
		[DispId(14)]
		void AddRequestUsingInitializer(BelriBexInitializer ediInitializer);
		[DispId(15)]
		void Dispose();
    }
}
