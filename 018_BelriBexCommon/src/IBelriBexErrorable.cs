using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// COM-visible class that will aggreggate errors from the Management Console.
    /// 
    /// In order to work from another assembly (ie: from PatientActivity), com-interop was stored under the TYPE and GUID of the IBelriBexErrorable, which is implemented by IBelriBexInitializer and IBelriBexError.
    /// 
    /// All errors stored from the Management Console should occur in this assembly.
    /// </summary>
    [ComVisible(true), Guid("66123936-9B94-4e4a-A79D-415B10F6786C"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBelriBexErrorable
	{
        /// <summary>
        /// Gets an object's BelriBexError or NullError if non exists.
        /// </summary>
        [DispId(1)]BelriBexError Error { get; }

        /// <summary>
        /// Clears out the object's error.
        /// </summary>
        [DispId(2)]void ClearError();
        
        /// <summary>
        /// Returns true when an object's error is not a NullError.
        /// </summary>
        [DispId(3)]bool HasError { get; }
	}
}
