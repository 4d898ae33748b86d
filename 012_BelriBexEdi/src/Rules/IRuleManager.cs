/*
 * Exposes rule processing to COM dispatch callers around a RuleInputData initializer. It offers
 * processed results, processed XMT, a rule error code and message, and the shared error state.
 */
using System;
using BelriBex.Common;
using System.Runtime.InteropServices;

namespace BelriBex.Edi.Rules
{
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("22B71B45-8012-4bba-A477-A7A9F5DA5733")]
    
    public interface IRuleManager : IBelriBexErrorable
    {
        [DispId(1)]
        void ProcessRules();
        [DispId(2)]
        RuleInputData Initializer { set; get; }
        [DispId(3)]
        BelriBexError Error { get; }
        [DispId(4)]
        void ClearError();
        [DispId(5)]
        bool HasError { get; }
        [DispId(6)]
        void Dispose();
        [DispId(7)]
        string ProcessedRuleResults { get; set; }
        [DispId(8)]
        int RuleErrorCode { get; set; }
        [DispId(9)]
        string RuleErrorMessage { get; set; }
        [DispId(10)]
        string ProcessedXMT { get; }
		[DispId(11)]
		string GetIDSet();
		/// <summary>
		/// GetLoop takes its own RuleInputData argument instead of reading the Initializer
		/// property.
		/// </summary>
		[DispId(12)]
		string GetLoop(RuleInputData rid);

    }
}
