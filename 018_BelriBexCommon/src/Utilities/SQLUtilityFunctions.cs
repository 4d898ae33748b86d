using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using BelriBex.Common.Logging;
using Advantage.Data.Provider;

namespace BelriBex.Common.Utilities
{
	/// <summary>
	/// Used to generate a safe string that will be used in a SQL statement
	/// </summary>
    [ComVisible(false)]
	public class SQLUtilityFunctions
	{
		/// <summary>
		/// Private constructor: the class holds only static helpers.
		/// </summary>
		private SQLUtilityFunctions(){}

        /// <summary>
        /// Ensure the assignment is correct.  This will still encapuslate any single quotes with another one. 
        /// This codes check to see if the string is already in single quotes on both sides.
        /// </summary>
        /// <param name="DateConstant"></param>
        /// <returns></returns>
        public static string PrepareDate(DateTime DateConstant)
        {
            // The date is written with the invariant culture, so the quoted text is the same on
            // every machine. Existing quotes are never checked, so the date is always wrapped.
            return PrepareIdentifier(DateConstant.ToString(CultureInfo.InvariantCulture), IdentifierType.identifierSingleQuote, false);
        }

		/// <summary>
		/// Ensure the assignment is correct.  This will still encapuslate any single quotes with another one. 
		/// This codes check to see if the string is already in single quotes on both sides.
		/// </summary>
		/// <param name="StringConstant"></param>
        /// <param name="CheckForExistingBrackets">This is used ensure that the existing database does not have existing single quotes</param>
		/// <returns></returns>
		public static string PrepareString(string StringConstant, bool CheckForExistingBrackets)
		{
			return PrepareIdentifier(StringConstant, IdentifierType.identifierSingleQuote, CheckForExistingBrackets);
		}

        /// <summary>
        /// Ensure the assignment is correct.  This will still encapuslate any single quotes with another one. 
        /// This codes check to see if the string is already in single quotes on both sides.
        /// </summary>
        /// <param name="StringConstant"></param>
		/// <returns></returns>
		public static string PrepareString(string StringConstant)
		{
			return PrepareIdentifier(StringConstant, IdentifierType.identifierSingleQuote, true);
		}

		/// <summary>
		/// Ensure the assignment is correct.  This will still encapuslate any brackets with another one. 
		/// This codes check to see if the string is already in a bracket on both sides.
		/// </summary>
		/// <param name="IdentifierName"></param>
        /// <param name="CheckForExistingBrackets">This is used ensure that the existing database does not have existing brackets</param>
		/// <returns></returns>
		public static string PrepareIdentifier(string IdentifierName, bool CheckForExistingBrackets)
		{
			return PrepareIdentifier(IdentifierName, IdentifierType.identifierBracket, CheckForExistingBrackets);
		}

        /// <summary>
        /// Ensure the assignment is correct.  This will still encapuslate any brackets with another one. 
        /// This codes check to see if the string is already in a bracket on both sides.
        /// </summary>
        /// <param name="IdentifierName"></param>
		/// <returns></returns>
		public static string PrepareIdentifier(string IdentifierName)
		{
			return PrepareIdentifier(IdentifierName, IdentifierType.identifierBracket);
		}

		/// <summary>
		/// Ensure the assignment is correct.  This will still encapuslate any brackets with another one. 
		/// This codes check to see if the string is already in a bracket on both sides.
		/// </summary>
        /// <returns></returns>
		public static string PrepareIdentifier(string IdentifierName, IdentifierType Identifier)
		{
			return PrepareIdentifier(IdentifierName, Identifier, true);
		}

		/// <summary>
		/// Ensure the assignment is correct.  This will still encapuslate any brackets with another one. 
		/// This codes check to see if the string is already in a bracket on both sides.
		/// </summary>
		/// <param name="IdentifierName"></param>
        /// <returns></returns>
		public static string PrepareIdentifier(string IdentifierName, IdentifierType Identifier, bool CheckForExistingBrackets)
		{
			// Doubles every closing delimiter and then wraps the whole value, e.g. a]b becomes
			// [a]]b]. Only the closing delimiter is doubled, so an opening '[' stays as it is.
			string IdentifierSend = IdentifierName;
			string BeginningBracket = "[";					//assume bracket identifier
			string EndingBracket = "]";
			string EatBracket = "]]";		//needed when encountering exiting brackets
			
			switch(Identifier)
			{
				case IdentifierType.identifierQuote:
					BeginningBracket = "\"";
					EndingBracket = "\"";
					EatBracket = "\"\"";		//needed when encountering exiting brackets
					break;

				case IdentifierType.identifierSingleQuote:
					BeginningBracket = "'";
					EndingBracket = "'";
					EatBracket = "''";		//needed when encountering exiting brackets
					break;

				case IdentifierType.identifierBracket:
					
					break;
			}

			// An empty string comes back unchanged, not as [] or ''. A null throws.
			if(IdentifierSend.Length > 0)
			{
				// When checking is on, a value that already starts and ends with the delimiter and
				// has every inner delimiter doubled is returned untouched. For example, 'x' stays 'x'.
				if(!CheckForExistingBrackets ||
					(IdentifierSend.Length < 2 ||
					IdentifierSend.Substring(0,1) != BeginningBracket ||
					IdentifierSend.Substring(IdentifierSend.Length-1,1) != EndingBracket ||
					IdentifierSend.Substring(1, IdentifierSend.Length-2).Replace(EatBracket, "").Contains(EndingBracket)))
				{
					IdentifierSend = IdentifierSend.Replace(EndingBracket,EatBracket);
					IdentifierSend = BeginningBracket + IdentifierSend + EndingBracket; 
				}
			}

			return IdentifierSend;
		}

        /// <summary>
        /// Strings used in a SQL update statement need to be fixed so that it will
        /// not cause a SQL Injection attack.  In this case, the new byte string 
        /// given to the database will not include a single quote character and
        /// will not be recognized as a SQL command at the end of a string parameter.
        /// </summary>
        /// <param name="unsafeString"></param>
        /// <returns></returns>
        public static string SafeUpdateString(string unsafeString)
        {
            // Builds the text as a concatenation of CHAR codes, e.g. "ab" becomes CHAR (97) + CHAR
            // (98), so the text holds no quote. A character above 255 becomes NCHAR of its code,
            // e.g. NCHAR (8364) for the euro sign. An empty input returns an empty string.
            StringBuilder safeString = new StringBuilder(14 * unsafeString.Length);    //11 characters per byte average length.  Hence multiplier of 14.
            for (int i = 0; i < unsafeString.Length; i++)
            {
                if (i > 0) safeString.Append(" + ");
                safeString.AppendFormat(unsafeString[i] > 255 ? "NCHAR ({0})" : "CHAR ({0})", (int)unsafeString[i]);
            }

            return safeString.ToString();
        }

        /// <summary>
        /// Byte arrays used in a SQL update statement need to be fixed so that it will
        /// not cause a SQL Injection attack.  In this case, the new byte array given to the 
        /// database will not include a single quote character.
        /// </summary>
        /// <param name="unsafeByteArray"></param>
        /// <returns></returns>
        public static string SafeUpdateString(byte[] unsafeByteArray)
        {
            StringBuilder safeString = new StringBuilder(14 * unsafeByteArray.Length);    //11 characters per byte average length.  Hence multiplier of 14.
            for (int i = 0; i < unsafeByteArray.Length; i++)
            {
                if (i > 0) safeString.Append(" + ");
                // Each byte becomes its own one-byte VARBINARY joined with +. An empty array gives
                // an empty string.
                safeString.AppendFormat("CONVERT (VARBINARY (1), ({0}))", unsafeByteArray[i]);
            }

            return safeString.ToString();
        }

        /// <summary>
        /// C# just doesn't understand splitting a string by a single character string   [""]. It
        /// actually wants a blank character '' to break up the characters in the string. 
        /// </summary>
        /// <param name="connectionString">A decrypted Advantage Connection String</param>
        /// <returns></returns>
        public static Dictionary<string, string> SplitDecryptedAdvantageConnectionString(string connectionString)
        {
            // A null string throws NullReferenceException, which is logged and rethrown. An empty
            // string returns null.
            try
            {
                if (connectionString.Length > 0)
                {
                    string resultString = connectionString;
                    string[] connectionStringArray = resultString.Split( ';');

                    Dictionary<string, string> connectionElements = new Dictionary<string, string>();

                    if (connectionStringArray != null && connectionStringArray.Length > 0)
                    {
                        for (int i = 0; i < connectionStringArray.Length; i++)
                        {
                            // Unlike SplitConnectionStringIntoParts, the key keeps its trailing
                            // '=', e.g. "User ID=" maps to "x". Empty segments, such as the one
                            // after a trailing ';', are not skipped, so a second blank piece
                            // throws on the duplicate key.
                            connectionElements.Add(connectionStringArray[i].Substring(0, (connectionStringArray[i].LastIndexOf("=") + 1)).Trim(),
                            connectionStringArray[i].Substring(connectionStringArray[i].LastIndexOf("=") + 1, connectionStringArray[i].Length - (connectionStringArray[i].LastIndexOf("=") + 1)).Trim()
                            );
                        }
                        return connectionElements;
                    }
                    else throw new ApplicationException("Error splitting connection string: " + connectionString);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                BelriBexLogging.WriteErrorLogFile("Error parsing connection string: " + ex.Message + ex.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// Used to get the value of a string item in a data reader. This will return 
        /// a string value of "" if the value does not exist or is null.
        /// </summary>
        /// <param name="Reader">AdsDataReader</param>
        /// <param name="Index">Int32</param>
        /// <returns>String value</returns>
        public static string GetNullableStringAdv(AdsDataReader Reader, Int32 Index)
        {
            string returnString = "";
            char[] trimChar = { ' ' };

            try
            {
                if (Reader != null)
                {
                    if (!Reader.IsDBNull(Index))
                        returnString = Reader[Index].ToString().TrimEnd(trimChar);
                    else
                        returnString = "";
                }
                else
                    returnString = "";
            }
            catch (Exception ex)
            {
                // If the reader is null or the index is bad, this read throws again inside the
                // catch, and that exception escapes the method.
                BelriBexLogging.WriteErrorLogFile("Error processing: " + Reader[Index] + 
                    " " + ex.Message + ex.StackTrace);
                returnString = "";
            }

            return returnString;


        }


        /// <summary>
        /// Used to get the value of a string item in a sql data reader. This will return 
        /// a string value of "" if the value does not exist or is null.
        /// </summary>
        /// <param name="Reader">AdsDataReader</param>
        /// <param name="Index">Int32</param>
        /// <returns>String value</returns>
        public static string GetNullableStringSql(SqlDataReader Reader, Int32 Index)
        {
            string returnString = "";
            char[] trimChar = { ' ' };

            // GetString throws for a column that is not a string, and a null Reader throws.
            // Nothing is caught here, unlike the Adv version.
            if (!Reader.IsDBNull(Index))
                returnString = Reader.GetString(Index).TrimEnd(trimChar);

            return returnString;
        }

        /// <summary>
        /// Used to create a sql connection string
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        public static string CreateSqlConnectionString(LogOnInfo info)
        {
            string user = info.SharedUser;
            string pwd = info.SharedPassword;
            string svr = info.SharedServer;
            string catalog = info.Catalog;

            // The password and the data source are wrapped in double quotes, while the user id and
            // the catalog are not.
            string tmpCString = string.Format(CultureInfo.CurrentCulture,   //was providing NULL for culture info, use Current for culture info
                                        "packet size=4096;user id={0};password=\"{1}\";data source=\"{2}\";persist security info=False;initial catalog={3}",
                                        user, pwd, svr, catalog);
            return tmpCString;
        }

        /// <summary>
        /// Used to create a connection string for the ADS shared database
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        public static string CreateAdsSharedConnectionString(LogOnInfo info)
        {
            //use temp variables for security
            string user = info.SharedUser;
            string pwd = info.SharedPassword;
            string svr = info.SharedServer;
            string type = info.ServerType.ToString();

            string tmpCString = string.Format(CultureInfo.CurrentCulture,
                                        "Data Source = \"{0}\"; User ID = \"{1}\"; Password = \"{2}\"; TableType = ADT; ServerType = {3}",
                                        svr, user, pwd, type);
            // Logs a copy of the connection string with the password masked, and only when
            // LogEvents is on.
            if (ApplicationSettings.appSettings().LogEvents)
            {
                string logCString = string.Format(CultureInfo.CurrentCulture,
                                        "Data Source = \"{0}\"; User ID = \"{1}\"; Password = \"{2}\"; TableType = ADT; ServerType = {3}",
                                        svr, user, "*****", type);
                BelriBexLogging.WriteMessageLogFile("Shared connection string: " + logCString);
            }
            return tmpCString;
        }

        /// <summary>
        /// Used to create a connection string for the ADS practice database
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        public static string CreateAdsPracticeConnectionString(LogOnInfo info)
        {
            //use temp variables for security
            string user = info.PracticeUser;
            string pwd = info.PracticePassword;
            string svr = info.PracticeServer;
            string type = info.ServerType.ToString();

            string tmpCString = string.Format(CultureInfo.CurrentCulture,
                                        "Data Source = \"{0}\"; User ID = \"{1}\"; Password = \"{2}\"; TableType = ADT; ServerType = {3}",
                                        svr, user, pwd, type);
            if (ApplicationSettings.appSettings().LogEvents)
            {
                string logCString = string.Format(CultureInfo.CurrentCulture,
                                        "Data Source = \"{0}\"; User ID = \"{1}\"; Password = \"{2}\"; TableType = ADT; ServerType = {3}",
                                        svr, user, "*****", type);
                BelriBexLogging.WriteMessageLogFile("Practice connection string: " + logCString);
            }

            return tmpCString;
        }

        /// <summary>
        /// Breaks a SQL connection string into its key value pairs.
        /// The key will be the parameter name on the left of the equals sign.
        /// The value will be the parameter value on the right of the equals sign.
        /// If there are not two parameters in each of the connection string elements,
        /// then nothing will be returned.
        /// </summary>
        /// <param name="connectionString"></param>
        /// <returns></returns>
        public static Dictionary<string, string> SplitConnectionStringIntoParts(string connectionString)
        {
            try
            {
                if (connectionString.Length > 0)
                {
                    string resultString = connectionString;
                    string[] connectionStringArray = resultString.Split(';');

                    Dictionary<string, string> connectionElements = new Dictionary<string, string>();

                    if (connectionStringArray != null && connectionStringArray.Length > 0)
                    {
                        for (int i = 0; i < connectionStringArray.Length; i++)
                        {
                            if (string.IsNullOrEmpty(connectionStringArray[i].Trim()))
                                continue;   //connection parts need to be non-blank
                            
                            // Splits at the last '=', so a value containing '=' is cut wrongly. A
                            // segment with no '=' makes Substring(0,-1) throw, and a repeated key
                            // throws on Add. Both are logged and rethrown.
                            connectionElements.Add(connectionStringArray[i].Substring(0, connectionStringArray[i].LastIndexOf("=")).Trim(),
                            connectionStringArray[i].Substring(connectionStringArray[i].LastIndexOf("=") + 1, connectionStringArray[i].Length - (connectionStringArray[i].LastIndexOf("=") + 1)).Trim()
                            );
                        }
                        return connectionElements;
                    }
                    else throw new ApplicationException("Error splitting connection string: " + connectionString);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                BelriBexLogging.WriteErrorLogFile("Error parsing connection string: " + ex.Message + ex.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// To prevent SQL Attacks, two single quotes can be used in place of one to correctly parse equations with
        /// single quotes
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static string FixNamesForSql(string name)
        {   //correct a name so it will work in SQL queries and inserts
            // Doubles single quotes only. It does not add the surrounding quotes, and a null name
            // throws.
            return name.Replace("'", "''");
        }
    }
}
