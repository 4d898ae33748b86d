/*
 * Reads shared-database details and credentials through the Welnenix.Legacy.Login type and
 * reverses a byte-level scheme in Decrypt. The credential and validation methods first require
 * Login.dll under the given startup path, log progress only when LogEvents is on, and let failures
 * reach the caller. Decrypt makes two passes over one array. The first is an XOR pass that visits
 * bytes from the middle outward, with a key that changes after every byte. The second reverses the
 * leading and trailing halves.
 */
using System;
using System.Collections.Generic;
using System.IO;

using BelriBex.Common.Cryptography;
using BelriBex.Common.Utilities;
using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    /// <summary>
    /// This class is designed to decrypt the server, database, login and password
    /// of the database.
    /// </summary>
    public class WelnenixDecrypt
    {
        //returns the shared database name
        public static string GetSharedDatabase()
        {
            try
            {
                
                string server = String.Empty;
                string sharedDatabase = String.Empty;
                // The call also fills server, but only the shared database name is returned.
                bool result = Welnenix.Legacy.Login.GetServerNSharedDBInfo(ref server, ref sharedDatabase);

                return sharedDatabase; 
            }
            catch (Exception e)
            {
                throw e;
            }         
        }

        public bool ValidatePracticeLoginPassword(string server, string database, string login, string password, string startupPath)
        {
            try
            {
                if (ApplicationSettings.appSettings().LogEvents)
                    BelriBexLogging.WriteMessageLogFile("Validating practice login: "
                        + "Server: " + server 
                        + " database: " + database 
                        + " startupPath: " + startupPath);

                // The file check only looks for Login.dll under startupPath; the call below goes
                // through the referenced Welnenix.Legacy.Login type.
                if (!File.Exists(startupPath + "\\Login.dll"))
                {
                    throw new ArgumentException(Resource.LoginDLLNotFound);
                }

                bool userValidated = Welnenix.Legacy.Login.ValidatePracticeLoginPassword(database, login, password);
                if (userValidated)
                {
                    if (ApplicationSettings.appSettings().LogEvents)
                        BelriBexLogging.WriteMessageLogFile("User validation succeeded"); 
                    return true; 
                }
                else
                {
                    if (ApplicationSettings.appSettings().LogEvents)
                        BelriBexLogging.WriteMessageLogFile("User validation failed");
                    return false;
                }


            }
            catch (Exception)
            {
                throw;
            }
        }

        //this method gets the credentials for connecting to the shared database
        public static KeyValuePair<string, string> GetDBCredentials (string startupPath)
        {
            try
            {
                if (ApplicationSettings.appSettings().LogEvents)
                    BelriBexLogging.WriteMessageLogFile("Getting shared database login and password.");

                string login = "";
                string password = "";

                // This ArgumentException is thrown outside the inner try, so the inner catch does
                // not log it.
                if (!File.Exists(startupPath + "\\Login.dll"))
                    throw new ArgumentException(Resource.LoginDLLNotFound);

                try
                {
                    bool result = Welnenix.Legacy.Login.GetMasterLoginAndPassword(ref login, ref password);

                    if (result == false)
                        throw new ArgumentException(Resource.LoginPasswordError);

                    // Both values come back from the legacy call still encrypted. They are
                    // decrypted before being returned as the pair's key (login) and value
                    // (password).
                    ObreNixCryptography esCrypto = new ObreNixCryptography();
                    password = esCrypto.DecryptText(password);
                    login = esCrypto.DecryptText(login);
                }
                catch (Exception ex)
                {
                    BelriBexLogging.WriteMessageLogFile(ex.Message);
                    throw; 
                }

                return new KeyValuePair<string,string>(login, password);
            }
            catch (Exception)
            {
                throw;
            }

        }



        private static byte XorBytes(byte one, byte two)
        {
            Int32 a = one;
            Int32 b = two;

            Int32 c = a ^ b;

            byte newByte = (byte)c;
            return newByte;
        }

        /// <summary>
        /// two must not be zero, since integer % by zero throws DivideByZeroException. Decrypt only
        /// passes 223, so results lie in 0..222.
        /// </summary>
        private static byte ModuloBytes(byte one, byte two)
        {
            Int32 a = (Int32)one;
            Int32 b = (Int32)two;
            Int32 c = a % b;

            byte newByte = (byte)c;
            return newByte;
        }

        public static string Decrypt(byte[] Source)
        {
            
            Int32 SourceLength = Source.Length;
            long i;
            long HalfLength;
            long k = 17;
            long iTemp = SourceLength;
            byte temp;

            // The starting key uses the length cast to a byte, so only its low eight bits count: a
            // length of 300 behaves like 44.
            byte XorByte = WelnenixDecrypt.XorBytes(89, (byte)SourceLength);

            // No copy is made: Destination is the caller's array, so Source itself is overwritten
            // with the decrypted bytes.
            byte[] Destination = Source;

            HalfLength = SourceLength;
            // HalfLength is the length rounded down to even, then halved: 7 gives 3, and 8 gives
            // 4.
            HalfLength = HalfLength - HalfLength % 2;
            HalfLength = HalfLength / 2;

            // Odd steps move right from HalfLength and even steps move left below it. For length 5
            // (HalfLength 2) the visit order is 2, 1, 3, 0, 4. Right indexes past the end are
            // skipped, and the loop ends once the left index drops below 0.
            for (i = 1; ; i++)
            {
                if (i % 2 != 0)
                {
                    iTemp = HalfLength + (i - 1) / 2;
                    if (iTemp >= SourceLength)
                        continue;
                }
                else
                {
                    iTemp = HalfLength - i / 2;
                    if (iTemp < 0)
                        break;
                }
                temp = Destination[iTemp];

                Destination[iTemp] = XorBytes(Destination[iTemp], XorByte);
                // A zero result means the byte equalled the key. XORing again restores it, so such
                // bytes keep their original value.
                if (Destination[iTemp] == 0)
                    Destination[iTemp] = XorBytes(Destination[iTemp], XorByte);

                k = k + 17 + XorByte;
                // The next key mixes the running counter k, the current key, and the byte before
                // and after XOR. The sum is cut to a byte and then reduced modulo 223.
                iTemp = k + XorByte + temp + Destination[iTemp];

                byte b = (byte) iTemp;
                XorByte = ModuloBytes(b, (byte)223);
            }

            Utils.ByteArrayToString(Destination);

            iTemp = HalfLength;

            // reverse the first half
            for (i = iTemp - 1; i >= 0; i--)
            {
                if (i < iTemp - i - 1)
                    break;

                temp = Destination[i];
                Destination[i] = Destination[iTemp - i - 1];
                Destination[iTemp - i - 1] = temp;
            }

            // diff shifts the same reversal onto the last HalfLength bytes. For length 5, diff is
            // 3, so bytes 3 and 4 swap and the middle byte 2 stays put.
            long diff = SourceLength - iTemp;

            // reverse the trailing half
            for (i = iTemp - 1; i >= 0; i--)
            {
                if (i < iTemp - i - 1)
                    break;

                temp = Destination[i + diff];
                Destination[i + diff] = Destination[iTemp - i - 1 + diff];
                Destination[iTemp - i - 1 + diff] = temp;
            }

            string dString = Utils.ByteArrayToString(Destination);

            return dString;
        }
    }


}
