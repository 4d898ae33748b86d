/*
 * Declares a late-bound COM contract for Triple DES text encryption, with its own error members
 * (Error, HasError, ClearError) declared directly instead of inherited.
 */
using System;
using System.Security.Cryptography;
using System.Runtime.InteropServices;

namespace BelriBex.Common.Cryptography
{
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("FE4845E5-A2B0-4533-A362-B9A4C0168942")]
    public interface ITripleDesCryptography
    {
        /// <summary>
        /// Its DispIds, 1 to 6, are numbered independently of the other cryptography interfaces.
        /// </summary>
        [DispId(1)]
        void Dispose();

        [DispId(2)]
        BelriBexError Error
        {
            get;
        }

        [DispId(3)]
        void ClearError();

        [DispId(4)]
        bool HasError
        {
            get;
        }

        [DispId(5)]
        string EncryptText(string decryptedText);

        [DispId(6)]
        string DecryptText(string encryptedText);
    }
}
