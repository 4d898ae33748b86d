using System;
using System.Security.Cryptography;

namespace BelriBex.Common.Utilities
{

    /// <summary>
    /// Summary description for QuestionResponse.
    /// </summary>
    internal class QuestionResponse
    {
        private string QuestionStringValue;
        private DateTime QuestionDate;
        private int QuestionType;
        private bool QuestionDateChosen;
        /// <summary>
        /// Minutes a question stays answerable in TestResponse. The 10- and 20-minute spans in
        /// InNetwork are separate limits.
        /// </summary>
        static int MaximumValidTimeLength = 5;

        /// <summary>
        /// Shared by every caller. NextRandom locks it so concurrent threads take turns.
        /// </summary>
        private static readonly RandomNumberGenerator SecureRandom = RandomNumberGenerator.Create();

        /// <summary>
        /// Byte index of each part in the 13-byte question. The response uses a different order, so
        /// changing any index breaks strings already issued.
        /// </summary>
        private enum QuestionPositionEnum
        {
            aryPos_RndVal1 = 0,
            aryPos_Minute = 1,
            aryPos_Month = 2,
            aryPos_RndVal3 = 3,
            aryPos_DayAdjust = 4,
            aryPos_Year2 = 5,
            aryPos_Hour = 6,
            aryPos_RndVal_2 = 7,
            aryPos_Day = 8,
            aryPos_RndVal_4 = 9,
            aryPos_Second = 10,
            aryPos_Year4 = 11,
            aryPos_ResponseType = 12
        }

        /// <summary>
        /// Byte index of each part in the 13-byte response. GenerateResponseString and TestResponse
        /// must both agree with it.
        /// </summary>
        private enum ResponsePositionEnum
        {
            responsePos_ResponseType = 0,
            responsePos_Hour = 1,
            responsePos_RndVal_4 = 2,
            responsePos_RndVal1 = 3,
            responsePos_Month = 4,
            responsePos_Year2 = 5,
            responsePos_RndVal_2 = 6,
            responsePos_Minute = 7,
            responsePos_Day = 8,
            responsePos_DayAdjust = 9,
            responsePos_Year4 = 10,
            responsePos_Second = 11,
            responsePos_RndVal3 = 12
        }

        /// <summary>
        /// Returns a non-negative random number from a cryptographic source.
        /// </summary>
        private static int NextRandom()
        {
            byte[] buffer = new byte[4];
            lock (SecureRandom)
            {
                SecureRandom.GetBytes(buffer);
            }
            // Masking the sign bit gives 0 to int.MaxValue, so the modulo taken by callers is
            // never negative.
            return BitConverter.ToInt32(buffer, 0) & int.MaxValue;
        }

        /// <summary>
        /// Generate Question string from the given date/time and type
        /// </summary>
        /// <param name="GenerationDate">Date/time to use for the question</param>
        /// <param name="TheType">Question type</param>
        /// <returns>a Question string</returns>
        private string GenerateQuestionString(DateTime GenerationDate, int TheType)
        {
            // Every date part is stored as value + 1 + DayAdjust. Example: 2024-03-15 14:07:09
            // with DayAdjust 10 gives Day 26, Month 14, Year2 35, Year4 31, Hour 25, Minute 18,
            // Second 20. The largest part, Year2 at 99 + 1 + 100, still fits in a byte.
            byte[] QuestionBinary = new byte[13];

            // Random filler bytes run from 1 to 255, so they are never zero.
            QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal1] = (byte)(NextRandom() % 255 + 1);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal_2] = (byte)(NextRandom() % 255 + 1);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal3] = (byte)(NextRandom() % 255 + 1);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal_4] = (byte)(NextRandom() % 255 + 1);

            QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] = (byte)(NextRandom() % 100 + 1);	// the adjustment added to every date part, from 1 to 100

            // convert the date and type to a byte arry
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] = (byte)(GenerationDate.Day % 255 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] = (byte)(GenerationDate.Month % 255 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] = (byte)(GenerationDate.Year % 100 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] = (byte)(((GenerationDate.Year - GenerationDate.Year % 100) / 100) % 100 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] = (byte)(GenerationDate.Hour % 255 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] = (byte)(GenerationDate.Minute % 255 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] = (byte)(GenerationDate.Second % 255 + 1 + QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust]);
            // The type is recovered as ResponseType - (DayAdjust + 1). With Type kept between 0
            // and 49, the stored byte is at most 150.
            QuestionBinary[(int)QuestionPositionEnum.aryPos_ResponseType] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + 1 + TheType);

            return EncodeString(QuestionBinary);
        }

        /// <summary>
        /// Answers a question string. Each date part keeps its value + 1 but is re-offset by a
        /// fresh DayAdjust. TheType receives the type carried in the question.
        /// </summary>
        public static string GenerateResponseString(string QuestionString, ref int TheType)
        {
            byte[] QuestionBinary = DecodeString(QuestionString);
            byte[] ResponseBinary = new byte[13];

            try
            {
                // RndVal1, RndVal3 and ResponseType are echoed unchanged because TestResponse
                // compares them byte for byte. RndVal_2 and RndVal_4 are never checked.
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal1] = QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal1];
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal_2] = (byte)(NextRandom() % 255 + 1);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal3] = QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal3];
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal_4] = (byte)(NextRandom() % 255 + 1);
                // Must be set before the parts below, which add it.
                ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] = (byte)(NextRandom() % 100 + 1);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_ResponseType] = QuestionBinary[(int)QuestionPositionEnum.aryPos_ResponseType];

                // Example: question Year2 35 with DayAdjust 10 and a response DayAdjust of 40
                // gives 65. Both decode to 24.
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Year4] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Year2] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Month] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Day] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Hour] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Second] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Minute] = (byte)(QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust]);

                // An impossible date throws here, and the catch then replaces the whole response.
                DateTime TestDate = new DateTime(
                    (QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1) * 100 + (QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1),
                    QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                    QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                    QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                    QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                    QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1);
                if (TestDate.Year == (QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1) * 100 + QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1 &&
                    TestDate.Month == QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1 &&
                    TestDate.Day == QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1 &&
                    TestDate.Hour == QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1 &&
                    TestDate.Minute == QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1 &&
                    TestDate.Second == QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1)
                {
                    TheType = QuestionBinary[(int)QuestionPositionEnum.aryPos_ResponseType] - (QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] + 1);
                }
            }
            catch (System.Exception e)
            {
                TheType = e.StackTrace.Length;
                for (int i = 0; i < 13; i++)
                    ResponseBinary[i] = (byte)(i + 1);
            }

            return EncodeString(ResponseBinary);
        }

        /// <summary>
        /// True only when all of these hold. The echoed bytes match. Every date part minus its own
        /// DayAdjust matches. The decoded question date equals TheQuestionDate exactly. That date
        /// lies between MaximumValidTimeLength minutes before CurrentDate and CurrentDate.
        /// </summary>
        private static bool TestResponse(string TheQuestion, string TheResponse, ref DateTime TheQuestionDate, DateTime CurrentDate)
        {
            byte[] QuestionBinary = DecodeString(TheQuestion);
            byte[] ResponseBinary = DecodeString(TheResponse);
            DateTime TimeTest;	// InNetwork() passes the file's last access time, IsValidResponse passes the current time

            // An impossible decoded date throws here, and this method does not catch it.
            DateTime TestDate = new DateTime(
                (QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1) * 100 + (QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1),
                QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1,
                QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] - 1);
            TimeTest = CurrentDate;

            DateTime NowTime = TimeTest;
            TimeSpan MaximumValidTime = new TimeSpan(0, MaximumValidTimeLength, 0);
            // Example: a question dated 14:07:09 passes for a CurrentDate from 14:07:09 through
            // 14:12:09 inclusive.
            NowTime = NowTime.Subtract(MaximumValidTime);

            // Byte operands are widened to int, so the differences are exact and may be negative.
            return
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal1] == QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal1] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_RndVal3] == QuestionBinary[(int)QuestionPositionEnum.aryPos_RndVal3] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_ResponseType] == QuestionBinary[(int)QuestionPositionEnum.aryPos_ResponseType] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Year4] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Year4] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Year2] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Year2] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Month] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Month] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Day] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Day] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Hour] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Hour] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Second] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Second] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                ResponseBinary[(int)ResponsePositionEnum.responsePos_Minute] - ResponseBinary[(int)ResponsePositionEnum.responsePos_DayAdjust] == QuestionBinary[(int)QuestionPositionEnum.aryPos_Minute] - QuestionBinary[(int)QuestionPositionEnum.aryPos_DayAdjust] &&
                TestDate == TheQuestionDate &&
                NowTime <= TestDate && TestDate <= TimeTest;

        }

        /// <summary>
        /// convert the byte array to a printable string to prevent data loss when using the static string
        /// </summary>
        /// <param name="QuestionBinary">the binary byte array for the question asked</param>
        /// <returns>the encrypted string with some characters substituted</returns>
        private static string EncodeString(byte[] QuestionBinary)
        {
            // The printable form swaps B for X and D for W. DecodeString reverses the swap.
            string QuestionString = DataEncryption.EncryptBinary(QuestionBinary);
            QuestionString = QuestionString.Replace("B", "X");
            QuestionString = QuestionString.Replace("D", "W");
            return QuestionString;
        }

        /// <summary>
        /// decode the string into its binary value. 
        /// </summary>
        /// <param name="QuestionString">A string to decode</param>
        /// <returns>If the QuestionString is 26 characters long, returns the string decoded to the binary array</returns>
        private static byte[] DecodeString(string QuestionString)
        {
            // Only a string of exactly 26 characters is decoded.
            if (QuestionString.Length == 26)
            {
                //undo the character substitution made by EncodeString
                String TempString = QuestionString;
                // The reversal relies on the encrypted text never containing X or W itself. Any
                // that did would come back as B or D.
                TempString = TempString.Replace("X", "B");
                TempString = TempString.Replace("W", "D");
                return DataEncryption.DecryptBinary(TempString);
            }

            // otherwise return placeholder data that will fail the comparison test
            return BinaryEncoder.StringToBinary("00000000000000000000000000");
        }


        /******************************************************************************/
        /* All of the following properties are for the backup security check          */
        /******************************************************************************/

        /// <summary>
        /// The randomly generated string to be queried of the password carrier.
        /// </summary>
        public string QuestionString
        {
            get
            {
                // The question is built once and cached. Setting QueryDate or Type clears it, so
                // the next read rebuilds it.
                if (this.QuestionStringValue == null || this.QuestionStringValue.Length <= 0)
                {
                    if (!QuestionDateChosen)
                        QuestionDate = DateTime.Now;
                    // Cut to whole seconds because the question holds only seconds and
                    // TestResponse needs an exact match with QuestionDate.
                    QuestionDate = new DateTime(QuestionDate.Year, QuestionDate.Month, QuestionDate.Day, QuestionDate.Hour, QuestionDate.Minute, QuestionDate.Second);
                    QuestionStringValue = GenerateQuestionString(this.QuestionDate, this.QuestionType);
                }
                return this.QuestionStringValue;
            }
        }

        public bool IsValidResponse(string TheResponse)
        {
            // Reading QuestionString here creates a question if none exists yet. The answer must
            // arrive within MaximumValidTimeLength minutes of that question's date.
            return TestResponse(this.QuestionString, TheResponse, ref this.QuestionDate, DateTime.Now);
        }

        /// <summary>
        /// Sets the moment in time at which the Question is being created.
        /// </summary>
        public DateTime QueryDate
        {
            get
            {
                return this.QuestionDate;
            }
            set
            {
                this.QuestionDate = value;
                this.QuestionDateChosen = true;
                this.QuestionStringValue = null;
            }
        }

        /// <summary>
        /// Allows a value [0,49] to be assigned to a 'type' variable and added as an appendage to the test string.
        /// All types [0,49] pass if they fall in the designated time range.  This is helpful in testing.
        /// </summary>
        public int Type
        {
            get
            {
                return this.QuestionType;
            }
            set
            {
                // Keeps non-negative values between 0 and 49.
                QuestionType = value % 50;
                this.QuestionStringValue = null;
            }
        }

        /// <summary>
        /// True only when the carrier file's first line holds a question and a matching response,
        /// and the question encodes the file's last write time in UTC. The last access must also
        /// fall within MaximumValidTimeLength minutes after that write. Any exception gives false.
        /// </summary>
        public static bool InNetwork()
        {
            #region Disaster Recovery Plan
            try
            {
                string carrierLine;
                System.IO.StreamReader file = new System.IO.StreamReader(@"\\recovery-host.example\Password Recovery\Password Recovery.txt");
                string QuestionString = "";
                string ResponseString = "";

                DateTime FileWriteDate;
                DateTime FileAccessDate;

                TimeSpan PasswordTimeout = new TimeSpan(0, 10, 0);	// the maximum amount of time the file with the passwords will be valid
                TimeSpan MaximumValidTime = new TimeSpan(0, 20, 0);	// max amount of time window the user has to get the password from a particular file

                // read in the line from the password carrier
                carrierLine = file.ReadLine();
                file.Close();

                // parse the carrier file line - Question and Answer will be in quotes, seperated by a comma
                int CommaPlacement = carrierLine.IndexOf(",");
                // The expected line form is "question","response". Without a comma both strings
                // stay empty.
                if (CommaPlacement >= 0)
                {
                    if (CommaPlacement > 0)
                        QuestionString = carrierLine.Substring(0, CommaPlacement).Trim();	// Question string (the first parameter on the line)

                    // Response String (the second parameter on the line)
                    if (CommaPlacement < carrierLine.Length - 1)
                        ResponseString = carrierLine.Substring(CommaPlacement + 1).Trim();
                    // Quotes are removed only when they appear at both ends. An empty string makes
                    // Substring throw, which ends in false.
                    if (QuestionString.Substring(0, 1) == @"""" && QuestionString.Substring(QuestionString.Length - 1, 1) == @"""")
                        QuestionString = QuestionString.Substring(1, QuestionString.Length - 2);
                    if (ResponseString.Substring(0, 1) == @"""" && ResponseString.Substring(ResponseString.Length - 1, 1) == @"""")
                        ResponseString = ResponseString.Substring(1, ResponseString.Length - 2);
                }

                // get the timestamp on the file with the last valid password
                FileWriteDate = System.IO.File.GetLastWriteTime(@"\\recovery-host.example\Password Recovery\Password Recovery.txt");
                // Cut to whole seconds so it can equal the decoded question date exactly.
                FileWriteDate = new DateTime(FileWriteDate.Year, FileWriteDate.Month, FileWriteDate.Day, FileWriteDate.Hour, FileWriteDate.Minute, FileWriteDate.Second);
                FileAccessDate = System.IO.File.GetLastAccessTime(@"\\recovery-host.example\Password Recovery\Password Recovery.txt");
                FileAccessDate = new DateTime(FileAccessDate.Year, FileAccessDate.Month, FileAccessDate.Day, FileAccessDate.Hour, FileAccessDate.Minute, FileAccessDate.Second);

                // convert the times to UTC, so that there are not issues if the server is in another timezone
                FileWriteDate = FileWriteDate.ToUniversalTime();
                FileAccessDate = FileAccessDate.ToUniversalTime();

                // if the correct response on the given question, and the file had been changed within the maximum timeout period
                if (TestResponse(QuestionString, ResponseString, ref FileWriteDate, FileAccessDate))
                {
                    // this fomula gets the earliest time that the file can have been accessed to get only valid passwords.
                    // This is understandable if you think of it is requiring the sum of the last accessed/last written and the maximum valid window range to be 
                    // greater than or equal to the time that the file was written.
                    FileAccessDate = FileAccessDate.Subtract(PasswordTimeout);
                    // Together with the next check, the write time must lie within 10 minutes
                    // either side of the access time. Example: written 12:00 and accessed 12:08
                    // passes, but accessed 12:11 fails.
                    if (FileAccessDate <= FileWriteDate)
                    {
                        FileAccessDate = FileAccessDate.Add(MaximumValidTime);
                        if (FileAccessDate >= FileWriteDate)
                            return true;
                    }
                }
            }
            catch (System.Exception PasswordRecoveryException)
            {
                string Test = PasswordRecoveryException.Message;
            }
            #endregion

            return false;
        }
    }
}
