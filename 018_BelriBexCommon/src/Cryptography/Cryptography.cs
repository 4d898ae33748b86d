using System;
using System.Linq;

using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.Cryptography
{
    /// <summary>
    /// This class was written to help in encryption/decryption. It will
    /// classify whether a connection string is encrypted or not and decrypt
    /// it if it is encrypted.
    /// </summary>
    public class Cryptography
    {
        public static string DecryptConnectionString(string connectionString)
        {
            try
            {
                string result = connectionString;
                // Anything that is not blank and lacks any one of the four plain connection
                // keywords is treated as encrypted.
                if (IsConnectionStringEncrypted(connectionString))
                {
                    ObreNixCryptography esCrypto = new ObreNixCryptography();
                    result = esCrypto.DecryptText(connectionString);
                    if (ApplicationSettings.appSettings().LogEvents)
                    {
                        BelriBexLogging.WriteEventLogFile("Decrypting connection string.");
                        // With event logging turned on, the encrypted input is written to the
                        // event log.
                        BelriBexLogging.WriteEventLogFile("Encrypted: " + connectionString);
                    }
                }
                return result;
            }
            catch (ArgumentOutOfRangeException e)
            {
                // Only ArgumentOutOfRangeException is wrapped; every other exception passes
                // through unchanged.
                throw new BelriBexError("Error decrypting text", e);
            }
        }

        /// <summary>
        /// This function is called to determine if a connection string is already encrypted. 
        /// </summary>
        protected static bool IsConnectionStringEncrypted(string connectionString)
        {
            bool bEncrypted = true;

            // A null string throws here at Trim.
            if (connectionString.Trim().Equals(String.Empty) || (
                connectionString.Contains("User ID=") &&
                connectionString.Contains("Password=") &&
                connectionString.Contains("Data Source=") &&
                connectionString.Contains("Initial Catalog=")))
            {
                bEncrypted = false;
            }

            return bEncrypted;
        }
    }
}
