/*
 * Wraps two native exports of Login.dll that encrypt or decrypt a string in place, for .NET
 * callers and, through the COM attributes, COM clients. Each public call first checks that
 * Login.dll sits in the application's startup folder and copies the input into a StringBuilder
 * with capacity 128. The native function then overwrites that buffer, and the result is accepted
 * only when the returned length is from 0 to 127. EncryptText and DecryptText forward to these
 * wrappers unchanged.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Security.Cryptography;
using System.Windows.Forms;
using System.IO;

namespace BelriBex.Common.Cryptography
{
        /// <summary>
        ///		Exposes string encryption to COM
        ///		
        ///		Encrypts and decrypts strings through the native Login.dll library.
        /// </summary>
        [ClassInterface(ClassInterfaceType.None)]
        [Guid("D827FB22-2886-4036-9FDB-B2B45007863B"), ProgId("BelriBex.Common.Cryptography.RsaCryptography")]
        public class RsaCryptography : BelriBexComBase
        {
#region C++ Interop

            /// <summary>
            /// These externs share their names with the public wrappers below, and overload
            /// resolution picks the native one only when a StringBuilder is passed.
            /// </summary>
            [DllImport("Login.dll")]
            private static extern int EncryptString(StringBuilder stringToEncrypt, int maximumEncryptedStringLength);

            [DllImport("Login.dll")]
            private static extern int DecryptString(StringBuilder stringToDecrypt, int maximumEncryptedStringLength);


            public static string EncryptString(string stringToEncrypt)
            {
                string returnString = string.Empty;
                
                // The builder is the in/out buffer the native call rewrites; for "abc" it starts
                // with length 3 and capacity 128, matching the limit passed to the native side.
                StringBuilder secret = new StringBuilder(stringToEncrypt, 128);

                // Checking first means a missing DLL raises DllNotFoundException with this message
                // before any native call is tried.
                if (RsaEncryptionAssemblyExists() == true)
                {
                    int length = EncryptString(secret, 128);

                    // The return value is read as the result length, so 0 to 127 is accepted and a
                    // negative value or 128 and above raises FormatException.
                    if (0 <= length && length < 128)
                    {
                        returnString = secret.ToString();

                    }
                    else
                    {
                        throw new FormatException("String could not be encrypted correctly.");
                    }
                   
                }
                else
                {
                    throw new DllNotFoundException("Operation requires POMIS's Login.dll file, which was not found.  Critical Error.");
                    
                }

                return returnString;

            }

            public static string DecryptString(string stringToDecrypt)
            {
                string returnString = string.Empty;

                StringBuilder secret = new StringBuilder(stringToDecrypt, 128);

                if (RsaEncryptionAssemblyExists() == true)
                {
                    int length = DecryptString(secret, 128);

                    if (0 <= length && length < 128)
                    {
                        returnString = secret.ToString();

                    }
                    else
                    {
                        throw new FormatException("String could not be decrypted correctly.");
                    }
                
                }
                else
                {
                    throw new DllNotFoundException("Operation requires POMIS's Login.dll file, which was not found.  Critical Error.");
                }

                return returnString;

            }

#endregion

#region Encryption / Decryption

            private static string EncryptDecrypt(string value, bool encrypt)
            {
                return "";
            }

            private static void InitializeRSA()
            {
            }

            private static bool RsaEncryptionAssemblyExists()
            {
                string filePath;


                // Only the executable's own folder is checked, so Login.dll must be deployed next
                // to it.
                filePath = Application.StartupPath + @"\Login.dll";

                return File.Exists(filePath);

            }

            /// <summary>
            /// Forwards unchanged, so the same DLL check, 128-character limit and exceptions apply.
            /// </summary>
            public static string EncryptText(string decryptedText)
            {
                return EncryptString(decryptedText);
            }

            public static string DecryptText(string encryptedText)
            {
                return DecryptString(encryptedText);
            }

#endregion
            

        }
}
