/*
 * Declares a late-bound COM contract for encrypting and decrypting text and strings. Its error
 * members come from IBelriBexErrorable.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Runtime.InteropServices.Expando;
using BelriBex.Common.Cryptography;

namespace BelriBex.Common.Cryptography
{
    /// <summary>
    /// Inherits the error contract from IBelriBexErrorable, so error members are not repeated
    /// here.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("BA39110B-EE60-498f-9ADF-066E3F1AB2CA")]
    public interface IRsaCryptography : IBelriBexErrorable
    {
        /// <summary>
        /// The new keyword redeclares the inherited Dispose so that this interface's dispatch table
        /// exposes it under DispId 1.
        /// </summary>
        [DispId(1)]
        new void Dispose();

        /// <summary>
        /// The ids jump from 1 to 5, so ids 2 to 4 are left unused on this interface.
        /// </summary>
        [DispId(5)]
        String EncryptText(String decryptedText);

        [DispId(6)]
        String DecryptText(String encryptedText);

        [DispId(7)]
        String EncryptString(String stringToEncrypt);

        [DispId(8)]
        String DecryptString(String stringToDecrypt);

        /// <summary>
        /// A single entry point whose Boolean argument picks the direction, for callers that prefer
        /// one method to two.
        /// </summary>
        [DispId(9)]
        String EncryptDecrypt(String value, Boolean encrypt);
    }
}
