/*
 * Declares the IDispatch COM interface that ClaimsManager implements, giving each member a fixed
 * dispatch ID so late-bound callers reach it by number. IDs 2 and 6 both expose the initializer:
 * ClaimsManager routes Initializer through ClaimsManagementInit, so setting either one stores a
 * copy.
 */
using System;
using System.Runtime.InteropServices;

using BelriBex.Common;
using BelriBex.Common.Utilities;
using BelriBex.ClaimsManagement.Initializers;

namespace BelriBex.ClaimsManagement
{
    #region Interface for CMS WebServices.
    /// <summary>
    /// COM Interface for CMS Web Tool Services.
    /// </summary>
    [Guid("BB644EFC-BA86-4dda-BB52-D28E664913F1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IClaimsManager :  IBelriBexErrorable
    {
        /// <summary>
        /// Returns the service approval status as an integer, or -1 if the lookup threw.
        /// </summary>
        [DispId(1)]
        Int32 GetAuthenticationStatus();

        [DispId(2)]
        BelriBex.ClaimsManagement.Initializers.ClaimsManagementInitializer ClaimsManagementInit
        {
            get;
            set;
        }

        [DispId(3)]
        BelriBexError Error
        {
            get;
        }

        [DispId(4)]
        void ClearError();

        [DispId(5)]
        bool HasError
        {
            get;
        }

        [DispId(6)]
        BelriBex.ClaimsManagement.Initializers.ClaimsManagementInitializer Initializer
        {
            get;
            set;
        }

        [DispId(7)]
        void Dispose();
    }
    #endregion
}
