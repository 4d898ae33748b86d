using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// COM-visible class that will aggreggate and store Management Console errors.
    /// 
    /// In order to work from another assembly (ie: from PatientActivity), com-interop was stored under the TYPE and GUID of the IBelriBexErrorable, which is implemented by IBelriBexInitializer and IBelriBexError.
    /// 
    /// All errors stored from the Management Console should occur in this assembly.
    /// </summary>
    [ComVisible(true), Guid("54A4DE99-A7F3-41f8-AA41-E7463FDDC944"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBelriBexError : IBelriBexErrorable
	{
        /// <summary>
        /// Gets or set the error's message.
        /// </summary>
        [DispId(1)]String ErrorMessage { get; set; }

        /// <summary>
        /// Gets or set the string that identifies what could be wrong with an operation or expected POST.
        /// 
        /// Because EliminationTime omits error message in order to preserve other errors, unique error IDs are used to identify what parts of a POST were not executed.
        /// </summary>
        [DispId(2)]String ErrorID { get; set; }

        /// <summary>
        /// Gets or set the identifier of the object the error is coming from.
        /// </summary>
        [DispId(3)]String Source { get; set; }

        /// <summary>
        /// Gets the exception message being set to the error for more .Net saavy users.
        /// 
        /// UI is still the recommended spot.
        /// </summary>
        [DispId(4)]String ExceptionMessage { get; }

        /// <summary>
        /// Gets the stack trace for more .Net saavy users.
        /// 
        /// UI is still the recommended spot.
        /// </summary>
        [DispId(5)]String StackTrace { get; }

        /// <summary>
        /// Releases all resources used by the error, specifically, it's messages.
        /// </summary>
        [DispId(6)]void Dispose();
	}
}
