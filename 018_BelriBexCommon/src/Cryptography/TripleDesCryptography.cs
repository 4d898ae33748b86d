/*
 * Offers Triple DES encryption and decryption of strings as static methods that hand the work
 * straight to TriDesStringEncrypt. The class is exposed to COM under a fixed ProgId and GUID and
 * plugs into the base class's dispose pattern.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.Cryptography
{
    /// <summary>
    /// Encrypts and decrypts strings with Triple DES.
    /// </summary>
    [ProgId("BelriBex.System.Cryptography.TripleDesCryptography"), Guid("BC5B62D9-6550-447a-A0B0-667DA7606BA7"), ClassInterface(ClassInterfaceType.None)]
    public class TripleDesCryptography : BelriBexComBase
    {
        static TripleDesCryptography()
        {
        }

        /// <summary>
        /// dispose for COM
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The flag makes base.Dispose run at most once, whether the call comes from Dispose or
            // from the finalizer.
            if (!_isDisposed)
            {
                if (disposing)
                {

                }

                base.Dispose();
            }

            _isDisposed = true;
        }

        ~TripleDesCryptography()
        {
            Dispose(false);
        }

        /// <summary>
        /// These are static, so they need no instance and do not depend on disposal state.
        /// </summary>
        public static string EncryptText(string decryptedText)
        {
            return TriDesStringEncrypt.EncryptString(decryptedText);
        }
        public static string DecryptText(string encryptedText)
        {
            return TriDesStringEncrypt.DecryptString(encryptedText);
        }

    }
}
