/*
 * Declares late-bound COM contracts for text encryption and decryption, plus a small internal
 * enum. Callers can pass no key, an int key, or a string key with a mode string, and there are
 * binary-string variants. Failures are reported through Error and HasError and cleared with
 * ClearError rather than thrown.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.AccessControl;
using System.Security.Principal;

namespace BelriBex.Common.Cryptography
{
    /// <summary>
    /// The numbering is explicit from zero, so Filename is 1 and Text is 2; reordering members
    /// changes these numbers.
    /// </summary>
    internal enum ObreNixTextEncryptionTypes
    {
        Code = 0,
        Filename,
        Text
    };


    /// <summary>
    /// Under IDispatch, late-bound callers reach members through these DispIds, so changing an
    /// existing id breaks compiled clients.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("81EC27F5-F999-4a6b-96EF-80C29020D039")]
    public interface IObreNixCryptography
    {
        /// <summary>
        /// Each DecryptText and EncryptText overload has its own DispId, so a late-bound caller can
        /// reach every signature separately.
        /// </summary>
        [DispId(1)]
        string DecryptText(string encryptedText);
        [DispId(2)]
        string DecryptText(string encryptedText, int key);

        [DispId(3)]
        string EncryptText(string text);

        [DispId(4)]
        string EncryptText(string text, int key);

        [DispId(5)]
        void Dispose();  // This is included, though it is not recommended by Microsoft. 
                         //It just seems strange to not have a "close" method (as it was in VB6)

        [DispId(6)]
        string EncryptBinaryString(string decryptedText);

        [DispId(7)]
        string DecryptBinaryString(string encryptedText);

        [DispId(8)]
        BelriBexError Error
        {
            get;

        }

        [DispId(9)]
        void ClearError();

        [DispId(10)]
        bool HasError
        {
            get;
        }

        /// <summary>
        /// Ids 11 and 12 come after the error members, so existing ids stay the same.
        /// </summary>
        [DispId(11)]
        string DecryptText(string text, string key, string encryptionMode);

        [DispId(12)]
        string EncryptText(string text, string key, string encryptionMode);
    };
}
