/*
 * Provides static helpers used across the program. It converts strings to and from ASCII bytes and
 * Base64, and encrypts or decrypts text with Rijndael. It computes a trimmed MD5 digest, formats
 * and parses dates for several databases and for HL7 messages, and builds SQL column and value
 * lists. It also reads and rewrites configuration, reads files and embedded resources, and exports
 * tables to CSV. Dashboard callers pass a range label to GetDates and GetIntervalType to get the
 * range's start and end and its grouping. The only shared state is the pair of static byte arrays
 * handed out by GetProductVersion and GetProductSerial.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Configuration.Assemblies;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using BelriBex.Common.Logging;
using BelriBex.Shared.DataAccess;
using Microsoft.Win32;

namespace BelriBex.Common.Utilities
{
    /// <summary>
    /// Every member is static, so the empty public constructor is never needed to call them;
    /// ComVisible(false) keeps the type out of COM type libraries.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false) ] public class Utils
    {
        /// <summary>
        /// Delegate shape for a callback that receives a single status text; nothing in this class
        /// invokes it.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false)]
        public delegate void SetUpdateMessageEvent(string Status);
        #region Common Usage Methods
      
        public Utils()
        {

        }

		/// <summary>
		/// Maps each of the three DatabaseProvider members to an upper-case name; any other value,
		/// including a member added to the enum later, throws a plain Exception, so a new provider
		/// needs a case here.
		/// </summary>
		public static string GetDatabaseTypeString(DatabaseProvider pProvider)
		{
			switch (pProvider)
			{
				case  DatabaseProvider.Advantage:
					return "ADVANTAGE";
				case  DatabaseProvider.Pervasive:
					return "PERVASIVE";
				case  DatabaseProvider.SqlServer:
					return "SQLSERVER";
				default:
					throw new Exception("Invalid type in GetDatabaseTypeString()");
			}
		}

        /// <summary>
        /// Returns the static Key array itself rather than a copy, so a caller that writes into it
        /// changes what every later caller gets.
        /// </summary>
        public static byte[] GetProductVersion()
        {
            return Key;
        }

        /// <summary>
        /// Returns the static IV array itself, with the same sharing as GetProductVersion; its 16
        /// bytes match the IV length EncryptKey and DecryptKey need.
        /// </summary>
        public static byte[] GetProductSerial()
        {
            return IV;
        }

        /// <summary>
        /// Each character must be a digit, a letter (any script, not only A–Z) or whitespace; the
        /// first other character returns false. "AB 12" gives true, "A-1" stops at '-' and gives
        /// false, and an empty string gives true because the loop never runs. A null string throws
        /// when the loop starts.
        /// </summary>
        public static bool IsAlphaNumberic(string Input)
        {
            foreach (char Temp in Input)
            {
                if(!Char.IsDigit(Temp))
                    if(!Char.IsLetter(Temp))
                        if(!Char.IsWhiteSpace(Temp))
                            return false;
            }

            return true;
        }

        /// <summary>
        /// Trim the string to the specified length from the right
        /// </summary>
        /// <param name="Input">String to be trimmed</param>
        /// <param name="MaxLen">Maxlength of the return value. This is taken from the right</param>
        /// <returns></returns>
        public static string LeftTrimString(string Input, int  MaxLen)
        {
            // Keeps the last MaxLen characters: "ABCDEFG" with MaxLen 3 has Len 7, so the first 4
            // are removed and "EFG" is returned. A string no longer than MaxLen comes back
            // unchanged, MaxLen 0 gives "", and a negative MaxLen makes Remove count past the end
            // and throw ArgumentOutOfRangeException.
            int Len =Input.Length ;
            string Output =Input ;
            if(Len >MaxLen)
            {
                Output = Input.Remove (0, Len-MaxLen  );
            }
          
            return Output;
        }

        /// <summary>
        /// RijndaelManaged defaults to CBC mode, PKCS7 padding and a 16-byte block, so Key must be
        /// 16, 24 or 32 bytes and IV 16 bytes, or the setters throw. DecryptKey reverses this only
        /// when given the same Key and IV.
        /// </summary>
        public static string EncryptKey(string sLicenseKey, byte[] Key, byte[] IV)
        {
            using (SymmetricAlgorithm mCryptAlg = new RijndaelManaged ())
            {
            mCryptAlg.Key =Key ;
            mCryptAlg.IV =IV ;

            ICryptoTransform mEncryptor = mCryptAlg.CreateEncryptor();
            // The text is encoded as ASCII, so any character above 127 becomes '?' before
            // encryption and cannot be recovered by DecryptKey.
            byte[] unencryptedBytes =StringToByteArray(sLicenseKey);
            using(MemoryStream memoryStream = new MemoryStream () )
            {
                using (CryptoStream mEncrypter = new CryptoStream (memoryStream,
							mEncryptor, CryptoStreamMode.Write ))
                {
                    mEncrypter.Write(unencryptedBytes, 0, unencryptedBytes.Length);
                    // FlushFinalBlock pads and writes the last block; reading the memory stream
                    // before this call would miss that block.
                    mEncrypter.FlushFinalBlock();
                    // GetBuffer returns the stream's whole internal array, which can be longer
                    // than the data written, so only the first Length bytes are Base64-encoded.
                    // For example, a 5-character input pads to one 16-byte block, which becomes a
                    // 24-character Base64 string.
                    byte[] myByte =memoryStream.GetBuffer ();
                    int index = (int)memoryStream.Length;

                    string encryptedString =Convert.ToBase64String (myByte ,0,index ) ;
                    return encryptedString;
                }
            }
            }
       }

        /// <summary>
        /// Return the MD5 hash of the string.
        /// 
        /// </summary>
        /// <param name="sSource"></param>
        /// <param name="TrimLength">The length of the final hash. The base 64 MD5 hash is 24 characters ending in ==. This extracts the first TrimLength</param>
        /// <returns></returns>
        public static string MD5EncryptMsg(string sSource, int TrimLength)
        {
            // retVal is always reassigned below; the digest is 16 bytes, so the Base64 text has a
            // fixed length. TrimLength 8 returns its first 8 characters, a TrimLength at or above
            // the full length returns it whole, 0 returns "", and a negative value makes Substring
            // throw.
            string retVal ="";
            // Create message byte array.
            ASCIIEncoding textConverter = new ASCIIEncoding();
            // ASCII encoding turns every non-ASCII character into '?', so two strings that differ
            // only in such characters hash the same.
            byte[] sourceBytes = textConverter.GetBytes(sSource);

            // Create the MD5 hash algorithm object and get the hash.
            MD5CryptoServiceProvider MD5 = new MD5CryptoServiceProvider();
            byte[] hashBytes = MD5.ComputeHash(sourceBytes);

            // Convert the result to a base 64 string.
            string hashValue = Convert.ToBase64String(hashBytes);
            if(hashValue.Length >TrimLength )
                retVal =hashValue.Substring(0,TrimLength );
            else
                retVal =hashValue;
        

            return retVal;


        }

        /// <summary>
        /// Runs EncryptKey's steps in reverse: Base64 to bytes, then a decrypting CryptoStream,
        /// then text. Any failure (bad Base64, a wrong key or IV that breaks the padding check, or
        /// null input) is caught and returns "". A caller therefore cannot tell a failure from an
        /// encrypted empty string.
        /// </summary>
        public static string DecryptKey(string Source, byte[] Key, byte[] IV)
        {
            try 
            {
                using (SymmetricAlgorithm mCryptAlg = new RijndaelManaged ())
                {
                mCryptAlg.Key =Key ;
                mCryptAlg.IV  =IV ;
                ICryptoTransform  Decryptor =mCryptAlg.CreateDecryptor();

                // FromBase64String throws FormatException on malformed input; the catch below
                // turns that into "".
                byte[] encryptedString =Convert.FromBase64String(Source);
                using(MemoryStream mMemoryStream  = new MemoryStream (encryptedString ,0, 
                    encryptedString.Length ))
                {

                    using (CryptoStream DecryptStream  = new CryptoStream (mMemoryStream,Decryptor ,
                    CryptoStreamMode.Read))
                    {
                    // StreamReader decodes as UTF-8 by default, which reads the ASCII bytes
                    // produced by EncryptKey unchanged.
                    using(StreamReader strmReader =new StreamReader (DecryptStream))
                    {
                    string data =strmReader.ReadToEnd ();

                    return data;
                    }
                    }

                }
                }

               
            }
            catch(Exception)
            {
            return "";
            }
 
        }

        /// <summary>
        /// Companion to ByteArrayToString; every character becomes one byte, with values above 127
        /// replaced by '?'. A null source throws ArgumentNullException from GetBytes.
        /// </summary>
        public static byte[] StringToByteArray(string source)
        {
            ASCIIEncoding encoding  = new ASCIIEncoding();
            byte[] buffer =encoding .GetBytes(source);
            return buffer;
        }

	    /// <summary>
	    /// "Hi" becomes bytes 72 and 105 and then "SGk=". Any failure, such as a null source, is
	    /// rethrown as a plain Exception that carries only the original message and not the
	    /// original exception.
	    /// </summary>
	    public static string StringToBase64String(string source)
	    {
            try
		    {
		        byte[] buffer = StringToByteArray(source);
                string str = Convert.ToBase64String(buffer);
                return str;
		    }
		    catch( Exception ex)
		    {
		        throw new Exception("Can not encode message.  Error = " + ex.Message);
		    }

	    }

        /// <summary>
        /// Decodes one byte per character; bytes above 127 come back as '?', so only pure ASCII
        /// round-trips with StringToByteArray.
        /// </summary>
        public static string ByteArrayToString(byte[] source)
        {
            ASCIIEncoding encoding  = new ASCIIEncoding();
            char[] chArray =encoding.GetChars(source);
            string data =new string (chArray );
            return data;
        }
        #endregion 
        #region ID Related
        /// <summary>
        /// Only the exact empty string throws BelriBexError naming the caller; null and
        /// whitespace-only IDs pass this check.
        /// </summary>
        public static void VerifyIdentifier(string callerID, string ID)
        {
            if(ID == "")
            {
                throw new BelriBexError("Empty ID encountered for caller: " + callerID);            
            }//End If	
        }//End Function
        #endregion 

        #region DateTime Utilites
		/// <summary>
		/// Format "N" gives 32 lowercase hex digits with no hyphens or braces.
		/// </summary>
		public static string CreateGUID()
		{
			Guid aGuid = Guid.NewGuid();
            string strID = aGuid.ToString("N");

			return strID;
		}//End Function
        #endregion 

        #region File Handling
        public static string LoadTextFileIntoString(string filePath)
        {
            // A missing file throws ApplicationException before any open is tried; errors while
            // opening or reading an existing file are swallowed below and return "".
            FileInfo  LisPath = new FileInfo(filePath);
            if(!LisPath.Exists)
            {
                    throw new ApplicationException("File not found: " + filePath);
            }
            else
            {
                FileStream src = null;
                StreamReader srcReader = null;

                string data = "";
                try
                {
                    src = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                    srcReader = new StreamReader(src);
                    // Moves the reader's underlying stream to the start so ReadToEnd returns the
                    // whole file.
                    srcReader.BaseStream.Seek(0, SeekOrigin.Begin);
                    data = srcReader.ReadToEnd();
                }
                catch(Exception srcE)
                {
                    string temp= srcE.Message;
                }
                finally
                {
                    // Closing the reader also closes src, and closing a FileStream twice does
                    // nothing, so both Close calls can run in the finally block.
                    if (srcReader != null) srcReader.Close();
                    if (src != null) src.Close();
                }
                return data;
            }
           
        }
        #endregion 
        #region sql related functions
        /// <summary>
        /// Decodes encoded column names and brackets each one for SQL Server. "_0_" becomes '#' and
        /// "_1_" becomes " - " before single underscores become spaces; the other order would turn
        /// "_0_" into " 0 ". ["Acct_0_", "Last_Name"] yields "[Acct#], [Last Name] ", keeping the
        /// trailing space. An element that is not a string throws InvalidCastException in the
        /// foreach.
        /// </summary>
        public static string BuildColumnList(System.Array src)
        {
            StringBuilder sb = new StringBuilder();
             foreach (string column in src)
            {

                string fixQuote=column.Replace("_0_", "#"); 
                string fixDash =fixQuote.Replace("_1_", " - ");
                string fixSpace =fixDash.Replace('_',' ') ;
                sb.AppendFormat("[{0}], ", fixSpace); 
            }
            string colList = sb.ToString();
            RemoveTrailingComma(ref colList);
            return colList;  
        }//End Function

        /// <summary>
        /// Same decoding as BuildColumnList without brackets, so "Pat_1_Name" becomes "Pat - Name";
        /// the list keeps a trailing space after RemoveTrailingComma.
        /// </summary>
        public static string BuildPvColumnList(System.Array src)
        {
            StringBuilder sb = new StringBuilder();
            foreach (string column in src)
            {
                string fixQuote=column.Replace("_0_", "#"); 
                string fixDash =fixQuote.Replace("_1_", " - ");
                string fixSpace =fixDash.Replace('_',' ') ;
            
                sb.AppendFormat("{0}, ", fixSpace); 
            }
            string colList = sb.ToString();
            RemoveTrailingComma(ref colList);
            return colList;  
        }//End Function

        /// <summary>
        /// Removes only the last comma in the string, wherever it is, and leaves what follows: "a,
        /// b, " becomes "a, b ". A string with no comma is unchanged, and a null string throws.
        /// </summary>
        public static void RemoveTrailingComma(ref string id )
        {
            if(id.LastIndexOf(",")  != -1 ) id = id.Remove(id.LastIndexOf(","), 1);
        }

        public static string SqlDTString(DateTime dt)
        {
            // 1753 is the lowest year SQL Server's datetime accepts, so earlier values, including
            // DateTime.MinValue, become a fixed literal at that minimum.
            if(dt.Year < 1753)
            {
                return "01/01/1753 01:01:01 AM";
            }
            else
            {
                // Uses the current culture's short date and long time patterns, so the text and
                // its day/month order vary with the machine's culture.
                string DT =dt.ToShortDateString() + " " + dt.ToLongTimeString();

                return DT;
            }
        } // end function

        public static string AdvDTStringJustDate(DateTime dt)
        {
            // Drops the time and always appends midnight, in the current culture's short date
            // format.
            return dt.ToShortDateString() + " 00:00:00";
        }

        public static string AdvTimeOnlyString(DateTime dt)
        {
            // Returns only the time in the current culture's long time pattern, for example
            // "2:07:09 PM" under US settings.
            return dt.ToLongTimeString();
        }

        /// <summary>
        /// Returns the Date as a 'yyyy-MM-dd' formatted string
        /// </summary>
        /// <param name="dt">the date to convert</param>
        /// <returns>the formatted date-time string</returns>
        public static string PvDTString(DateTime dt)
        {
            // The year is not padded while month and day are padded to two digits: month 3, day 7
            // gives "-03-07" after the year, and a year below 1000 gives fewer than four year
            // digits. No culture is involved.
            string yr = dt.Year.ToString();
            string mnth = dt.Month.ToString("D2");
            string dy = dt.Day.ToString("D2");

            string pvDate = yr + "-" + mnth + "-" + dy;
            return pvDate;

        }//End function

        /// <summary>
        /// Returns the Time as a string in the format: 'hh:mm:ss' (24 hour clock with leading 0's)
        /// </summary>
        /// <param name="ts">the time to convert</param>
        /// <returns>the formatted time string</returns>
        public static string PvTMString(TimeSpan ts)
        {

            // Uses only the Hours, Minutes and Seconds components, so whole days are dropped: a
            // span of 1 day 2 hours 5 minutes gives "02:05:00".
            string hrs = ts.Hours.ToString("D2");
            string min = ts.Minutes.ToString("D2");
            string sec = ts.Seconds.ToString("D2");

            string pvDate = hrs + ":" + min + ":" + sec;
            return pvDate;

        }//End function

        /// <summary>
        /// Builds yyyyMMddHHmmss from the local fields and appends the fixed "+0000^S" suffix. The
        /// value is not converted to UTC, so 14:07:09 is written as 140709 followed by "+0000^S".
        /// </summary>
        public static string HL7TimeStamp(DateTime dt)
        {
            string yr = dt.Year.ToString();
            string mnth = dt.Month.ToString("D2");
            string dy = dt.Day.ToString("D2");

            string hrs = dt.TimeOfDay.Hours.ToString("D2");
            string min = dt.TimeOfDay.Minutes.ToString("D2");
            string sec = dt.TimeOfDay.Seconds.ToString("D2");


            string hl7DateTime = yr + mnth + dy +
                                    hrs + min + sec + "+0000^S";
            return hl7DateTime;
        }//End function

        /// <summary>
        /// Reads only the first 12 characters as yyyyMMddHHmm; seconds are set to 0 and any suffix
        /// is ignored. A string shorter than 12, or fields out of range such as month 13, raise
        /// ArgumentOutOfRangeException, which is logged and rethrown. Non-digit fields raise
        /// FormatException, which is neither caught nor logged.
        /// </summary>
        public static DateTime HL7TimeStampToDT(string dt)
        {
            try
            {
                int Yr = int.Parse(dt.Substring(0, 4));
                int Mo = int.Parse(dt.Substring(4, 2));
                int Dy = int.Parse(dt.Substring(6, 2));
                int Hr = int.Parse(dt.Substring(8, 2));
                int Mi = int.Parse(dt.Substring(10, 2));

                DateTime hl7DateTime = new DateTime(Yr, Mo, Dy, Hr, Mi, 0);
                return hl7DateTime;
            }
            catch (ArgumentOutOfRangeException aoe)
            {
                BelriBexLogging.WriteErrorLogFile("Error converting date received in message. value: " + dt);
                throw aoe;
            }
        }//End function


        /// <summary>
        /// For eTargetSystem.RelayHealth the result is 14 digits with the century fixed as "20" in
        /// front of the two-digit year and no zone suffix. Every other target gets the same text as
        /// the single-argument overload.
        /// </summary>
        public static string HL7TimeStamp(DateTime dt, eTargetSystem target)
        {
            if (target == eTargetSystem.RelayHealth)
            {
                // "yy" yields the last two digits of the year, padded to two digits.
                string[] cc = {"20", dt.ToString("yy"), dt.Month.ToString("D2"), dt.Day.ToString("D2"),
                            dt.TimeOfDay.Hours.ToString("D2"), dt.TimeOfDay.Minutes.ToString("D2"),
                            dt.TimeOfDay.Seconds.ToString("D2") };

                string hl7DateTimeRH = string.Concat(cc);
                return hl7DateTimeRH;
            }

            string yr = dt.Year.ToString();
            string mnth = dt.Month.ToString("D2");
            string dy = dt.Day.ToString("D2");

            string hrs = dt.TimeOfDay.Hours.ToString("D2");
            string min = dt.TimeOfDay.Minutes.ToString("D2");
            string sec = dt.TimeOfDay.Seconds.ToString("D2");

            string[] ca ={yr, mnth, dy,
                                    hrs, min, sec, "+0000^S"};
            // string.Concat joins the seven parts with no separator, matching the single-argument
            // overload's output.
            string hl7DateTime = string.Concat(ca);
            return hl7DateTime;
        }//End function


        /// <summary>
        /// Creates a DateTime obj from two strings : Date and Time
        /// </summary>
        /// <param name="Date"></param>
        /// <param name="Time"></param>
        /// <returns></returns>
        public static DateTime CreateDtFromStrings(string Date, string Time)
        {
            // dtReturn starts as the current time, so if Date cannot be parsed the method logs and
            // returns the current time instead of throwing.
            DateTime dtReturn = DateTime.Now;
            try
            {
                // DateTime.Parse follows the current culture; any time included in Date is kept,
                // and the hours and minutes below are added on top of it.
                dtReturn = DateTime.Parse(Date);

                // Time must start with four digits in HHmm form: "1430" adds 14 hours and 30
                // minutes. A shorter or non-numeric Time is logged, and the parsed date without
                // the added time is returned.
                string HrStr = Time.Substring(0, 2);
                int Hr = int.Parse(HrStr);

                string MinStr = Time.Substring(2, 2);
                int Min = int.Parse(MinStr);

                dtReturn = dtReturn.AddHours(Hr);
                dtReturn = dtReturn.AddMinutes(Min);
                return dtReturn;
            }
            catch(Exception e)
            {
                BelriBexLogging.WriteErrorLogFile("CreateDtFromString().  Error converting String to date-time" + e.Message);
                return dtReturn;
            }
        }

        /// <summary>
        /// DateTime.MinValue concatenates to "1" + "01" + "01" = "10101", which is mapped to "" so
        /// an unset date produces an empty field. Other years below 1000 still give short strings.
        /// </summary>
        public static string HL7DateStamp(DateTime dt)
        {
            string yr = dt.Year.ToString();
            string mnth = dt.Month.ToString("D2");
            string dy = dt.Day.ToString("D2");

            string hl7DateTime = yr + mnth + dy;
            if (hl7DateTime == "10101")
                return string.Empty;
            return hl7DateTime;
        }//End function

        public static string HL7DateStamp(DateTime dt, eTargetSystem target)
        {
            // For eTargetSystem.RelayHealth the century is fixed as "20" before the two-digit
            // year. The other branch has no "10101" check, so unlike the one-argument overload it
            // returns "10101" for DateTime.MinValue.
            if (target == eTargetSystem.RelayHealth)
            {
                string cc = "20";
                string yr = dt.ToString("yy");
                string mnth = dt.Month.ToString("D2");
                string dy = dt.Day.ToString("D2");

                string hl7DateTime = cc + yr + mnth + dy;
                return hl7DateTime;
            }

            string yr2 = dt.Year.ToString();
            string mnth2 = dt.Month.ToString("D2");
            string dy2 = dt.Day.ToString("D2");
            string hl7DateTime2 = yr2 + mnth2 + dy2;
            return hl7DateTime2;
        }//End function

        public static DateTime ParseHL7DateStamp(string sDate)
        {
            // Needs at least 8 characters in yyyyMMdd form; any characters after them, such as a
            // time, are ignored. A shorter string throws ArgumentOutOfRangeException, non-digits
            // throw FormatException, and neither is logged.
            string yr = sDate.Substring(0, 4);
            string mnth = sDate.Substring(4, 2);
            string dy = sDate.Substring(6, 2);

            Int32 Year = int.Parse(yr);
            Int32 Month = int.Parse(mnth);
            Int32 Day = int.Parse(dy);

            return new DateTime(Year, Month, Day);
        }//End function

        #endregion 
        #region RegExp related
        /// <summary>
        /// Returns "" when the value has fewer than 8 characters or starts with a space, and
        /// otherwise returns it unchanged, with no digit check and no formatting. A null value
        /// throws at the Length check.
        /// </summary>
        public static string HL7SocialSecurityNumber(string ss)
        {
            //"123445678"
            if(ss.Length <8) return "";

            else if (ss[0] ==' ') return "";

            else return ss;

        }


        /// <summary>
        /// The first pattern accepts an optional "(ddd)", one optional whitespace character, and
        /// ddd-dddd, and must match the whole string. "(123) 456-7890" becomes "(123)456-7890" and
        /// "456-7890" is kept. A null ph passes the empty check and makes Match throw
        /// ArgumentNullException.
        /// </summary>
        public static string HL7PhoneNumber(string ph)
        {
            //(999) 999-9999"
            if (ph == "") return "";

            //Some places send phne w/space instead of '-'
            Regex r = new Regex(@"^(\(\d{3}\))?\s?\d{3}-\d{4}$");
            Match m = r.Match(ph);
            // A failed Match converts to "", which is the signal for trying the ten-digit form
            // below.
            string retval = m.ToString().Replace(" ", "");

            if (retval == "")
            {
                //Or no space at all
                Regex r1 = new Regex(@"^\d{10}$");

                //This blob re-formats numbers of the form "1234567890" to "(123)456-7890"
                Match m1 = r1.Match(ph);
                // A successful match of ^\d{10}$ always has length 10 and a failed one has length
                // 0, so this tests for success: "1234567890" becomes "(123)456-7890".
                if (m1.Length == 10)
                {
                    retval = m1.ToString();
                    string first3 = retval.Substring(0, 3);
                    string second3 = retval.Substring(3, 3);
                    string last4 = retval.Substring(6, 4);

                    retval = string.Format("({0}){1}-{2}", first3, second3, last4);
                }
            }

            // Input that fits neither pattern, such as "123-456-7890" without parentheses or
            // "123.456.7890", returns "".
            return retval;
        }//End function

        #endregion 

        #region Config related

        /// <summary>
        /// Converter a string collection into a comma delimited list. Ex. "Sr", "Jr" converts to 'Sr','Jr'
        /// Used to generate the end of a SQL WHERE string (status codes, claim types on the recover form) 
        /// </summary>
        /// <param name="src"></param>
        /// <returns></returns>
        public static string BuildValueList(System.Collections.Specialized.StringCollection src)
        {
            // Values are appended exactly as given, without added quotes, and joined with commas:
            // "Sr" and "Jr" give Sr,Jr. An empty collection gives "".
            StringBuilder sb = new StringBuilder();
            foreach (string column in src)
            {
                sb.AppendFormat("{0},", column);
            }
            string colList = sb.ToString();
            RemoveTrailingComma(ref colList);
            return colList;
        }//End Function

        /// <summary>
        /// Looks up the key with logging off, so a missing key silently yields "".
        /// </summary>
        [Obsolete("Use Configuration static class now")]
        /// <summary>
        /// Return optional keys from app.config
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string GetOptionalConfigString(string key)
        {
            return GetCString(key, false);
        }

        /// <summary>
        /// Same lookup, but a missing key is also written to the error log before "" is returned.
        /// </summary>
        [Obsolete("Use Configuration static class now")]
        public static string GetConfigString(string key)
        {
            return GetCString(key, true); //Log missing keys

        }

        private static string GetCString(string key, bool LogMissingKeys)
        {
            // AppSettingsReader.GetValue throws when the key is absent; the catch turns this and
            // any other failure into the "" set here.
            string result = "";
            try
            {
                System.Configuration.AppSettingsReader asr = new AppSettingsReader();
                result = (string)asr.GetValue(key, typeof(string));
            }
            catch (Exception)
            {
                if (LogMissingKeys)
                {
                    BelriBexLogging.WriteErrorLogFile("Error reading Configuration file. Key " + key +
                                                          " not found.");
                }
            }

            return result;
        }

        /// <summary>
        /// Trim all strings in a string array
        /// </summary>
        /// <param name="strings"></param>
        public static string[] TrimWhiteOnStringArray(string[] strings)
        {
            // Builds a new array, so the input array is left untouched; an empty array gives an
            // empty array, and a null element throws NullReferenceException at Trim.
            ArrayList retVals = new ArrayList();

            foreach (string temp in strings)
            {
                retVals.Add(temp.Trim());
            }//End foreach

            string[] retArray = (string[])retVals.ToArray(typeof(string));
            return retArray;
        }//End Function

        /// <summary>
        /// Opens a .config file as a DataSet, locates a key/value pair, updates the value and resaves the .config
        /// </summary>
        /// <param name="Key"></param>
        /// <param name="Value"></param>
        /// <param name="ConfigFile"></param>
        public static void UpdateConfigFileString(string Key, string Value, string ConfigFile)
        {
            // ReadXml infers tables from element names, so every add element of the config becomes
            // a row of the table named "add" with key and value columns taken from its attributes.
            System.Data.DataSet myConfigFile = new System.Data.DataSet();

            try
            {
                myConfigFile.ReadXml(ConfigFile);
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to retrieve the application configuration file: " + ConfigFile + " Error: " + ex.Message);
            }

            bool foundIt = false;
            // If the file has no add elements, Tables["add"] is null and the foreach below throws
            // NullReferenceException.
            DataTable workingTable = myConfigFile.Tables["add"];

            //Iterate until we find our key.
            foreach (DataRow Row in workingTable.Rows)
            {
                // The key comparison is case-sensitive, and only the first matching row is
                // updated.
                if (Row["key"].ToString() == Key)
                {
                    Row["value"] = Value;
                    foundIt = true;
                    break;
                }
            }

            if (!foundIt)
            {
                // The file is not touched when the key is missing, because the write happens only
                // after this check.
                throw new BelriBexError("Unable to find key in config file: " + Key);
            }

            #region resave the config file
            //Now resave the config file
            System.IO.FileStream CfgFile = null;
            try
            {
                // FileMode.Truncate requires the file to exist and empties it first, so a shorter
                // new document leaves no old tail behind. It also means the old content is gone
                // once this line runs.
                CfgFile = new FileStream(ConfigFile, FileMode.Truncate, FileAccess.Write);
                myConfigFile.WriteXml(CfgFile);
            }
            catch (Exception ex)
            {
                throw new BelriBexError("Unable to update config file: " + ex.Message);
            }
            finally
            {
                if (CfgFile != null) CfgFile.Close();
            }
            #endregion
        }

        #endregion

        #region embedded resource handling
        /// <summary>
        /// Gets a binary embedded resource from the assembly and outputs to a given file.
        /// </summary>
        /// <param name="ManifestResourceName"></param>
        /// <param name="Outputfile"></param>
        public static void GetEmbeddedBinaryResource(string ManifestResourceName, string Outputfile)
        {
            // Reads from this library's own assembly one byte at a time. File.Create overwrites
            // any existing output file.
            int Counter;

            // GetManifestResourceStream returns null for an unknown name; the first ReadByte then
            // throws after the output file has already been created empty.
            Stream std = System.Reflection  .Assembly.GetExecutingAssembly()
                .GetManifestResourceStream(ManifestResourceName);
            
            FileStream  Target = File.Create(Outputfile);
                while ((Counter = std.ReadByte()) != -1)
                {
                    // ReadByte returns 0–255 for data and -1 only at the end, so the cast to byte
                    // loses nothing.
                    Target.WriteByte ((byte)Counter);
                }

            std.Close();
            Target.Close();
        }//End function

        /// <summary>
        /// Retrieves a string out of the binary resource given. This is OK but cannot get text files
        /// from the assembly. Has a problem with line termination chars.
        /// </summary>
        /// <param name="ManifestResourceName"></param>
        /// <returns></returns>
        public static string GetEmbeddedResourceString(string ManifestResourceName, System.Reflection.Assembly  Assm)
        {
            // Each byte becomes one char with the same value, so ASCII text reads correctly. A
            // multi-byte UTF-8 character turns into several wrong chars, and a byte-order mark
            // shows up as leading characters.
            int Counter;
            StringBuilder SB = new StringBuilder();

            Stream std =Assm 
                .GetManifestResourceStream(ManifestResourceName);
            
            while ((Counter = std.ReadByte()) != -1)
            {
                SB.Append ((char)Counter);
            }

            std.Close();
            return SB.ToString();
        }
        #endregion 

        #region Dashboard
        /// <summary>
        /// Parses yyyymmddhhmi from the left and uses defaults for the parts the string is too
        /// short to contain: year 1980, month 1, day 1, 01:01. For example, "20240" has length 5,
        /// so only the year is read and the result is the first day of that year at 01:01.
        /// </summary>
        public static DateTime ParseTS(string TSFormattedString)
        {
            // yyyymmddhhmi
            int yr = 1980;
            int mth = 1;
            int dy = 1;
            int hr = 1;
            int mi = 1;

            // An empty string returns the default DateTime (year 1, month 1, day 1, midnight)
            // instead of the 1980 defaults.
            if (TSFormattedString.Length == 0) return new DateTime();
            string Values = TSFormattedString;

            try
            {
                // Each part is read only when the string reaches that field's full width, so an
                // odd length like 7 reads year and month but leaves day at 1.
                if (!(Values.Length < 4))
                    yr = int.Parse(Values.Substring(0, 4));
                if (!(Values.Length < 6))
                    mth = int.Parse(Values.Substring(4, 2));
                if (!(Values.Length < 8))
                    dy = int.Parse(Values.Substring(6, 2));
                if (!(Values.Length < 10))
                    hr = int.Parse(Values.Substring(8, 2));
                if (!(Values.Length < 12))
                    mi = int.Parse(Values.Substring(10, 2));

                return new DateTime(yr, mth, dy, hr, mi, 0);
            }
            catch (Exception) { 
                // A bare throw rethrows the same exception with its stack trace intact; non-digit
                // fields surface as FormatException and impossible values as
                // ArgumentOutOfRangeException.
                throw; //turn off silent error for this function
            }
        }

        #region Replication

        /// <summary>
        /// convertert a passed in sql min date (1/1/1753) to minimum DateTime value
        /// </summary>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static DateTime ConvertSqlDtToInternalDt(DateTime dt)
        {
            // Only an exact match with Enumerations.SQL_MIN_DATE, including time of day, maps to
            // DateTime.MinValue; every other value passes through unchanged.
            return dt == Enumerations.SQL_MIN_DATE ? DateTime.MinValue : dt;
        }

        /// <summary>
        /// Format the DateTime appropriate for Advantage
        /// </summary>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static string AdvDTString(DateTime dt)
        {
            // TimeOfDay.ToString gives hh:mm:ss and adds seven fractional digits only when there
            // are sub-second ticks, so 14:07:09.5 becomes "14:07:09.5000000". The date part
            // follows the current culture.
            string tmString = dt.TimeOfDay.ToString();
            string advDate = dt.ToShortDateString() + " " + tmString;
            return advDate;
        }

        /// <summary>
        /// Format the DateTime appropriate for Advantage, used by medisoft
        /// </summary>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static string AdvDTStringDateOnly(DateTime dt)
        {

            // Both branches produce the short date with " 00:00:00" appended and the time
            // discarded; the default DateTime formats as year 1, month 1, day 1.
            if (dt == new DateTime())
            {
                DateTime d = new DateTime();
                return d.ToShortDateString() + " 00:00:00";
            }
            else
            {
                DateTime d = new DateTime(dt.Year, dt.Month, dt.Day);
                return d.ToShortDateString() + " 00:00:00";
            }
        }
        #endregion 
        #region page/view columns
        /// <summary>
        /// Create datatable from view using View.ToTable will remove any hidden or non-selected columns
        /// </summary>
        /// <param name="dataView">source data view</param>
        /// <returns>data table</returns>
        public static DataTable CreateTable(DataView dataView)
        {
            if (dataView == null)
            {
                // Null is rejected up front, before dataView.Table is read.
                throw new ArgumentNullException("dataView",Resource.DataViewObjectError);
            }
            // clone the data structure from the dataview table
            DataTable returnTable = dataView.Table.Clone();
            int colCnt = 0;
            //find the columns that should be included in the table
            string[] columnNames = new string[returnTable.Columns.Count];
            // The column names are collected once so that every row below is copied through the
            // same list.
            foreach (DataColumn col in returnTable.Columns)
            {
                columnNames[colCnt++] = col.ColumnName;
            }
            //get the row enumerator from the dataview
            IEnumerator viewEnumerator = dataView.GetEnumerator();
            DataRowView drView;
            DataRow dr;
            // for each row in the dataview, add to the return table
            while (viewEnumerator.MoveNext())
            {
                drView = (DataRowView)viewEnumerator.Current;
                dr = returnTable.NewRow();

                try
                {
                    foreach (string colName in columnNames)
                    {
                        // A failed value copy is wrapped in DashboardException with the original
                        // as the inner exception.
                        dr[colName] = drView[colName];
                    }
                }
                catch (Exception ex)
                {
                    throw new DashboardException(Resource.ViewToTableError,ex);
                }
                // The row is added only after all its columns are set. A cloned constraint such as
                // a unique key can still throw here, and that exception is not wrapped.
                returnTable.Rows.Add(dr);
            }
            return returnTable;
        }
        #endregion

        #region date range
        /// <summary>
        /// get the first day of the quanter of which this date occurs
        /// </summary>
        /// <param name="date"></param>
        /// <param name="calendarFilter"></param>
        /// <param name="fiscalStart"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfQuarter(DateTime date, ECalendar calendarFilter, DateTime fiscalStart)
        {
            // In calendar mode the quarter comes from the month: month 8 gives (8-1)/3+1 = 3, so
            // the start is month 7, day 1. The fiscal branch ignores date and snaps fiscalStart to
            // the start of its own calendar quarter: month 5 gives quarter 2, so month 4, day 1 of
            // fiscalStart's year.
            int quarter = 0;
            if (calendarFilter == ECalendar.Calendar)
            {
                quarter = (date.Month - 1) / 3 + 1;
                return new DateTime(date.Year, (3 * quarter) - 2, 1);
            }
            else
            {
                quarter = (fiscalStart.Month - 1) / 3 + 1;
                return new DateTime(fiscalStart.Year, (3 * quarter) - 2, 1);

            }
        }

        /// <summary>
        /// get the last day of the quarter in which this date occcurs
        /// </summary>
        /// <param name="date"></param>
        /// <param name="calendarFilter"></param>
        /// <param name="fiscalStart"></param>
        /// <returns></returns>
        public static DateTime LastDayOfQuarter(DateTime date, ECalendar calendarFilter, DateTime fiscalStart)
        {
            // Calendar mode takes the first day of the quarter's last month, adds a month and
            // steps back a day: month 8 gives quarter 3, then month 9 day 1, then month 10 day 1,
            // then month 9 day 30. Quarter 4 returns December 31 directly.
            int quarter = 0;
            if (calendarFilter == ECalendar.Calendar)
            {
                quarter = (date.Month - 1) / 3 + 1;
                if (quarter < 4)
                {
                    return new DateTime(date.Year, 3 * quarter, 1).AddMonths(1).AddDays(-1);
                }
                else
                {
                    return new DateTime(date.Year, 12, 31);
                }
            }
            else
            {
                // Uses fiscalStart's month to pick the quarter, the same way FirstDayOfQuarter's
                // fiscal branch does.
                quarter = (fiscalStart.Month - 1) / 3 + 1;
                if (quarter < 4)
                {
                    return new DateTime(fiscalStart.Year, 3 * quarter, 1).AddMonths(1).AddDays(-1);
                }
                else
                {
                    return new DateTime(date.Year, 12, 31);
                }

            }
        }
        /// <summary>
        /// get the first day of last month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfLastMonth(DateTime date)
        {
            // Month 1 minus 1 would be month 0, which DateTime rejects, so January wraps to
            // December of the previous year.
            if (date.Month - 1 == 0)
            {
                return new DateTime(date.Year - 1, 12, 1);
            }
            else
            {
                return new DateTime(date.Year, date.Month - 1, 1);
            }
        }
        /// <summary>
        /// get the last day of last month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime LastDayOfLastMonth(DateTime date)
        {
            // Stepping back one day from the first of the current month gives the right last day
            // whatever the month's length, including day 29 of February in a leap year.
            return FirstDayOfCurrentMonth(date).AddDays(-1);
        }
        /// <summary>
        /// get the first day of last year
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <param name="calendarFilter"></param>
        /// <param name="fiscalStart"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfLastYear(DateTime date, ECalendar calendarFilter, DateTime fiscalStart)
        {
            // Calendar mode gives January 1 of the previous year. Fiscal mode moves fiscalStart
            // back one year, which throws ArgumentOutOfRangeException when fiscalStart is February
            // 29 and the earlier year is not a leap year.
            if (calendarFilter == ECalendar.Calendar)
            {
                return new DateTime((date.Year - 1), 1, 1);
            }
            else
            {
                return new DateTime(fiscalStart.Year - 1, fiscalStart.Month, fiscalStart.Day);
            }

        }
        /// <summary>
        /// get the last day of last year
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <param name="calendarFilter"></param>
        /// <param name="fiscalStart"></param>
        /// <returns></returns>
        public static DateTime LastDayOfLastYear(DateTime date, ECalendar calendarFilter, DateTime fiscalStart)
        {
            // Calendar mode gives December 31 of the previous year; fiscal mode gives the day
            // before fiscalStart, so a fiscalStart of month 4 day 1 yields month 3 day 31.
            if (calendarFilter == ECalendar.Calendar)
            {
                return new DateTime((date.Year - 1), 12, 31);
            }
            else
            {
                return new DateTime(fiscalStart.Year, fiscalStart.Month, fiscalStart.Day).AddDays(-1);
            }
        }
        /// <summary>
        /// get the first day of the week in which this date occurs
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfWeek(DateTime date)
        {
            // find the day of the week for passed in date
            int intDayOfWeek = (int)date.DayOfWeek;
            // subtract to get to previous sunday
            return DateTime.Now.AddDays(-intDayOfWeek);

        }
        /// <summary>
        /// get the last day of the week in which this date occurs
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime LastDayOfWeek(DateTime date)
        {
            // find the day of the week for passed date
            int intDayOfWeek = (int)date.DayOfWeek;
            // add to get to next sunday
            return DateTime.Now.AddDays(7-intDayOfWeek );
        }
        /// <summary>
        /// get the first day of next month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfNextMonth(DateTime date)
        {
            // Snapping to day 1 before AddMonths keeps the day from being clamped; December rolls
            // into January of the next year.
            return new DateTime(date.Year,date.Month,1).AddMonths(1);
        }

        /// <summary>
        /// get the last day of next month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        
        public static DateTime LastDayOfNextMonth(DateTime date)
        {
            // The first day of next month serves as the base for finding the next month's last
            // day.
            DateTime firstDayOfNextMonth = FirstDayOfNextMonth(date);
            // Moving to the first of the month after next means stepping back one day below lands
            // on next month's real last day.
            firstDayOfNextMonth=firstDayOfNextMonth.AddMonths(1);
            return firstDayOfNextMonth.AddDays(-1);
        }

        /// <summary>
        /// get the first day of current month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime FirstDayOfCurrentMonth(DateTime date)
        {
            // Keeps year and month and drops the day and time, giving midnight on day 1.
            return new DateTime(date.Year, date.Month, 1);
        }
        /// <summary>
        /// get the last day of current month
        /// 
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime LastDayOfCurrentMonth(DateTime date)
        {
            // Works like LastDayOfNextMonth with no offset: first of this month, plus one month,
            // minus one day; month 2 of a non-leap year ends on day 28.
            DateTime firstDayOfCurrentMonth = FirstDayOfCurrentMonth(date);
            firstDayOfCurrentMonth=firstDayOfCurrentMonth.AddMonths(1); 
            return firstDayOfCurrentMonth.AddDays(-1);

        }
        /// <summary>
        /// Maps a trimmed, case-sensitive range label to a start/end pair. "All", "Custom" and any
        /// unknown label return the default pair, with both dates equal to DateTime.MinValue.
        /// Labels are resolved against the current clock, never against fiscalStart's own year
        /// unless the fiscal helpers use it.
        /// </summary>
        public static KeyValuePair<DateTime, DateTime> GetDates(string date, ECalendar calendarFilter, DateTime fiscalStart)
        {
            KeyValuePair<DateTime, DateTime> returnVal = new KeyValuePair<DateTime, DateTime>();
            switch (date.Trim())
            {
                case "All":
                    // all handled below intentionally left blank
                    break;
                case "Current Month":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfCurrentMonth(DateTime.Now), LastDayOfCurrentMonth(DateTime.Now));
                    break;

                case "Current Quarter":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart), LastDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart));
                    break;

                case "Current Week":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfWeek(DateTime.Now), LastDayOfWeek(DateTime.Now));
                    break;

                case "Last 12 Months":
                    // The "Last N Months" ranges count the current month, so they go back N-1
                    // months from now and keep the current time of day at both ends instead of
                    // snapping to month boundaries.
                    returnVal = new KeyValuePair<DateTime, DateTime>(DateTime.Now.AddMonths(-11), DateTime.Now);
                    break;
                case "Last 3 Months":
                    returnVal = new KeyValuePair<DateTime, DateTime>(DateTime.Now.AddMonths(-2), DateTime.Now);
                    break;

                case "Last 6 Months":
                    returnVal = new KeyValuePair<DateTime, DateTime>(DateTime.Now.AddMonths(-5), DateTime.Now);
                    break;

                case "Last Month":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfLastMonth(DateTime.Now), LastDayOfLastMonth(DateTime.Now));
                    break;

                case "Last Quarter":
                    // The end adds one day before moving back three months so it lands on a
                    // first-of-month before stepping back. If the current quarter ends on month 6
                    // day 30, that becomes month 7 day 1, then month 4 day 1, then month 3 day 31.
                    // Subtracting three months from month 6 day 30 directly would give month 3 day
                    // 30.
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart).AddMonths(-3), LastDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart).AddDays(1).AddMonths(-3).AddDays(-1));
                    break;

                case "Last Week":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfWeek(DateTime.Now).AddDays(-7), LastDayOfWeek(DateTime.Now).AddDays(-7));
                    break;

                case "Last Year":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfLastYear(DateTime.Now, calendarFilter, fiscalStart), LastDayOfLastYear(DateTime.Now, calendarFilter, fiscalStart));
                    break;
                case "Next Month":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfNextMonth(DateTime.Now), LastDayOfNextMonth(DateTime.Now));
                    break;

                case "Next Quarter":
                    // Uses the same add-a-day trick forward: month 9 day 30 becomes month 10 day
                    // 1, then month 1 day 1, then December 31. Adding three months to month 9 day
                    // 30 directly would stop at December 30.
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart).AddMonths(3), LastDayOfQuarter(DateTime.Now, calendarFilter, fiscalStart).AddDays(1).AddMonths(3).AddDays(-1));
                    break;
                case "Next Week":
                    returnVal = new KeyValuePair<DateTime, DateTime>(FirstDayOfWeek(DateTime.Now).AddDays(7), LastDayOfWeek(DateTime.Now).AddDays(7));
                    break;

                case "Today":
                    // Runs from midnight today to the current moment, not to the end of the day.
                    returnVal = new KeyValuePair<DateTime, DateTime>(new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0), DateTime.Now);
                    break;

                case "Tomorrow":
                    // Ends at 23:59:59 exactly, so events in the last fraction of that second fall
                    // outside the range.
                    returnVal = new KeyValuePair<DateTime, DateTime>(DateTime.Today.AddDays(1),
                        DateTime.Today.AddDays(1).Add(new TimeSpan(23, 59, 59)));
                    break;

                case "Yesterday" :
                    returnVal = new KeyValuePair<DateTime, DateTime>(DateTime.Today.AddDays(-1),
                        DateTime.Today.AddDays(-1).Add(new TimeSpan(23, 59, 59)));
                    break;
            }
            return returnVal;
        }
        /// <summary>
        /// get the type of grouping for given date range.
        /// Intervals are days, week, month
        /// </summary>
        /// <param name="date"></param>
        /// <param name="dateFrom"></param>
        /// <param name="dateTo"></param>
        /// <returns></returns>
        public static char GetIntervalType(string date, DateTime dateFrom, DateTime dateTo)
        {
            // The default char ('\0') is returned for any label not listed below, so callers must
            // handle an empty grouping.
            char intType = new Char();
            int numdays = 0;
            TimeSpan ts;
            switch (date.Trim())
            {
                case "All":
                    intType = 'm';
                    break;
                case "Custom":
                    // TimeSpan.Days counts whole days only, and a range where dateTo is before
                    // dateFrom gives a negative count, which falls into the daily bucket.
                    ts = dateTo.Subtract(dateFrom);
                    numdays = ts.Days;
                    // Under 90 days groups by day ('d'), 90 to 359 by week ('w'), 360 or more by
                    // month ('m'); for example 89 days gives 'd' and 360 gives 'm'.
                    if (numdays < 90)
                    {
                        intType = 'd';
                    }
                    else if (numdays >= 90 && numdays < 360)
                    {
                        intType = 'w';
                    }
                    else
                    {
                        intType = 'm';
                    }
                    break;
                case "Current Month":
                    intType = 'd';
                    break;

                case "Current Quarter":
                    intType = 'd';
                    break;

                case "Current Week":
                    intType = 'd';
                    break;

                case "Last 12 Months":
                    intType = 'm';
                    break;
                case "Last 3 Months":
                    intType = 'm';
                    break;

                case "Last 6 Months":
                    intType = 'm';
                    break;

                case "Last Month":
                    intType = 'd';
                    break;

                case "Last Quarter":
                    intType = 'w';
                    break;

                case "Last Week":
                    intType = 'd';
                    break;

                case "Last Year":
                    intType = 'm';
                    break;
                case "Next Month":
                    intType = 'd';
                    break;

                case "Next Quarter":
                    intType = 'w';
                    break;
                case "Next Week":
                    intType = 'd';
                    break;

                // The three single-day labels share one case and are all grouped by day.
                case "Today":
                case "Tomorrow":
                case "Yesterday":
                    intType = 'd';
                    break;
            }
            return intType;

        }

        #endregion
        #region file handle

        /// <summary>
        /// export a given datatable to path given as csv format
        ///
        /// </summary>
        /// <param name="source"></param>
        /// <param name="pathWithFileName"></param>
        public static void ExportToCsv(DataTable source, String pathWithFileName)
        {
            try
            {
                // Both validation exceptions are thrown inside the try, so the catch below wraps
                // them too, with the original as the inner exception; a null path likewise ends up
                // wrapped.
                if (pathWithFileName.Length == 0)
                {
                    throw new DashboardException(Resource.CsvExportPathEmpty);
                }
                if (source == null || source.Columns.Count == 0)
                {
                    throw new DashboardException(Resource.CsvExportSourceEmpty);
                }
                // append false overwrites any existing file; StreamWriter writes UTF-8 by default.
                StreamWriter sw = new StreamWriter(pathWithFileName, false);
                //headers
                string[] columns = new string[source.Columns.Count];
                // load columns names for header row
                for (int i = 0; i < source.Columns.Count; i++)
                {
                    columns[i] = source.Columns[i].ColumnName;
                    // Header names go through the same quoting rule as data values, so a column
                    // name containing a comma stays one field.
                    columns[i] = GetWritableValue(columns[i]);
                }
                //write to header row to output
                sw.WriteLine(string.Join(",", columns));

                // load the rest of the data

                for (int i = 0; i < source.Rows.Count; i++)
                {
                    string[] currentRow = new string[source.Columns.Count];
                    for (int j = 0; j < source.Columns.Count; j++)
                    {
                        object currentItem = source.Rows[i][j];
                        // DBNull and null become empty fields through GetWritableValue.
                        currentRow[j] = GetWritableValue(currentItem);
                        
                    }
                    // write row to file
                    sw.WriteLine(string.Join(",", currentRow));
                }
                sw.Close();
            }
            catch (Exception ex)
            {
                throw new DashboardException(Resource.CsvExportError,ex);
            }
        }

        /// <summary>
        /// verifies for csv output object is valid by checking for nulls or replacing 
        /// with empty string, and checking for commas, making it quoted if necessary
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string GetWritableValue(object value)
        {
            // Null and DBNull become empty strings; comparing with Convert.DBNull works because
            // DBNull has a single instance.
            if (value == null || value == Convert.DBNull){
                return string.Empty;
            }
            // Only values containing a comma are wrapped in double quotes. Embedded quotes and
            // line breaks are written as they are, so a value like a,b becomes "a,b" while say
            // "hi" stays unquoted.
            if (value.ToString().IndexOf(",") == -1){
                return value.ToString();
            }
            return "\"" + value.ToString() + "\"";
        }

        #endregion

      
        #endregion

        #region Read MediSoft Registry -- Shared Server
        public static string GetMediSoftSharedServerFromRegistry()
        {
            try 
            {
                // Each progress message is written only when the LogEvents setting is on; the
                // error path in the catch logs regardless.
                if(ApplicationSettings.appSettings ().LogEvents) 
				    BelriBexLogging.WriteMessageLogFile("Getting medisoft root data path");
					
                // Reads from the current user's hive; a missing subkey yields null and the method
                // returns "" without throwing.
                RegistryKey MediSoftRegistry = Registry.CurrentUser.OpenSubKey("Software\\MediSoft");            
            
                if (MediSoftRegistry != null)
                {							
                    // A missing "Root Data Path" value gives null, and the Trim below then throws
                    // NullReferenceException, which the catch logs and rethrows.
                    string result = (string)MediSoftRegistry.GetValue("Root Data Path");
                    if(ApplicationSettings.appSettings ().LogEvents) 
                            BelriBexLogging.WriteMessageLogFile("Read key from registry: " + result);
							
                    MediSoftRegistry.Close(); 
                    if(ApplicationSettings.appSettings ().LogEvents) 
                            BelriBexLogging.WriteMessageLogFile("Returning: " + result.Trim());
                               
                    // The trimmed root path gets "\shareddata.add" appended.
                    return result.Trim() + "\\shareddata.add";
                }
                else
                {
                    if(ApplicationSettings.appSettings ().LogEvents) 
                             BelriBexLogging.WriteMessageLogFile("Error, returning empty string");
                    return string.Empty;  // could not read key
                }
            }
            catch(Exception ex)
            {
                BelriBexLogging.WriteMessageLogFile("Error retrieving medisoft shared server location. " + ex.Message+ex.StackTrace);
                throw;
            }

        }//End function
        #endregion

        #region Read Welnenix Registry -- Shared Server
        /// <summary>
        /// Read which shared server and catalog Welnenix is pointing to.
        /// </summary>
        public static void GetWelnenixSharedServerAndCatalog(LogOnInfo loginInfo)
        {
            string localServer = string.Empty,
                localCatalog = string.Empty;

            try
            {
                // The legacy login call fills the server and catalog through ref parameters, and
                // both are copied onto loginInfo.
                bool found = Welnenix.Legacy.Login.GetServerNSharedDBInfo(ref localServer, ref localCatalog);
                loginInfo.SharedServer = localServer;
                // The catalog is wrapped in single quotes, so catalog X is stored as 'X'.
                loginInfo.Catalog = "'" + localCatalog + "'";
            }
            catch (Exception e)
            {
                throw e;
            }
        }
        #endregion


        #region Utils
        public static string GetVersionNumber()
        {
            // The product comes from the config key named by Resource.CoreProduct; a missing key
            // is logged and gives "", which matches no product and returns "".
            string coreProduct = GetConfigString(Resource.CoreProduct);
            string versionNumber = String.Empty;

            // Product names are compared case-insensitively against the EProducts member names.
            if (coreProduct.ToUpper() == EProducts.WELNENIX.ToString().ToUpper())
            {
                string localCatalog = string.Empty,
                    localServer = string.Empty;

                try
                {
                    bool found = Welnenix.Legacy.Login.GetServerNSharedDBInfo(ref localServer, ref localCatalog);
                    // For the WELNENIX product the catalog name reported by the legacy login call
                    // is what is returned as the version.
                    return localCatalog;
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
            else if (coreProduct.ToUpper() == EProducts.MEDISOFT.ToString().ToUpper())
            {
                return GetConfigString(Resource.MedisoftProductVersion);
            }
            else
                return String.Empty;

        }//End function


        /// <summary>
        /// Same product test as the parameterless overload, but with the product passed in; a null
        /// coreProduct throws NullReferenceException at ToUpper.
        /// </summary>
        public static string GetVersionNumber(string coreProduct)
        {
            string versionNumber = String.Empty;

            if (coreProduct.ToUpper() == EProducts.WELNENIX.ToString().ToUpper())
            {
                // Only the three configured values listed below map to a "SharedData " label; any
                // other value, including a missing key, falls through to "".
                versionNumber = GetConfigString(Resource.WelnenixProductVersion);

                if (versionNumber == "2007")
                {
                    return "SharedData 2007";
                }
                else if (versionNumber == "2008")
                {
                    return "SharedData 2008";

                }
                else if (versionNumber == "2009")
                {
                    return "SharedData 2009";

                }
            }
            else if (coreProduct.ToUpper() == EProducts.MEDISOFT.ToString().ToUpper())
            {
                // The configured version string is returned as stored, without mapping.
                return GetConfigString(Resource.MedisoftProductVersion);

            }
            return String.Empty;
        }

        #endregion

        /// <summary>
        /// Shared by every caller through GetProductVersion; its 32 bytes fit the largest key size
        /// RijndaelManaged accepts.
        /// </summary>
        private static byte[] Key = new byte[32];
        /// <summary>
        /// Shared by every caller through GetProductSerial; its 16 bytes match RijndaelManaged's
        /// default 128-bit block, the IV length EncryptKey and DecryptKey need.
        /// </summary>
        private static byte[] IV = new byte[16];

    }//End class
}//End Namespace
