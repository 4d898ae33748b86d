/*
 * Turns raw EDI field strings into display text for dates, a date range, a time, currency,
 * percentages, telephone numbers and ZIP codes, with the output format choosing the branch. Date
 * and time outputs get a parse pattern from GetInputFormatString and take a fixed-length prefix of
 * the value. They parse that prefix with the invariant culture, and a value that is too short or
 * will not parse becomes DateTime.MinValue instead of raising. Numeric outputs use double.TryParse
 * and fall back to zero. Phone and ZIP outputs split the value by position and return short values
 * trimmed. No state is kept between calls.
 */
using System;
using System.Globalization;

namespace BelriBex.Edi
{
    public class EdiFormatter
    {
        /// <summary>
        /// Maps an input format to a DateTime.TryParseExact pattern. None, and any value other than
        /// the three listed, gives an empty string, which the date and time branches of FormatValue
        /// treat as a missing input format and reject with ArgumentException.
        /// </summary>
        private static string GetInputFormatString(EdiInputFormat inputFormat)
        {
            string inputFormatString = string.Empty;

            switch (inputFormat)
            {
                case EdiInputFormat.Time_HHMM:
                    inputFormatString = "HHmm";
                    break;
                case EdiInputFormat.Date_YYMMDD:
                    inputFormatString = "yyMMdd";
                    break;
                case EdiInputFormat.Date_CCYYMMDD:
                    inputFormatString = "yyyyMMdd";
                    break;
                default:
                    inputFormatString = string.Empty;
                    break;
            }

            return inputFormatString;
        }

        /// <summary>
        /// Passes EdiInputFormat.None, so through this overload every date, date-range and time
        /// output throws ArgumentException; only the currency, percent, telephone and ZIP outputs
        /// produce text here.
        /// </summary>
        public static string FormatValue(string value, EdiOutputFormat outputFormat)
        {
            return FormatValue(value, EdiInputFormat.None, outputFormat);
        }

        /// <summary>
        /// Only the branch matching outputFormat runs, and an output format with no case returns an
        /// empty string. The date, time, telephone and ZIP branches read value.Length, so value
        /// must not be null for them; double.TryParse simply fails on null and yields zero.
        /// </summary>
        public static string FormatValue(string value, EdiInputFormat inputFormat, EdiOutputFormat outputFormat)
        {
            string returnValue = string.Empty;

            string inputFormatString;
            string inputValue;
            DateTime dtValue = new DateTime();
            DateTime dtValue2 = new DateTime();
            DateTime dtValue3 = new DateTime();
            double doubleInputValue;
            double doubleOutputValue;
            double doublePercValue;

            switch (outputFormat)
            {
                case EdiOutputFormat.Date_MMDDYY:
                    inputFormatString = GetInputFormatString(inputFormat);
                    inputValue = string.Empty;

                    // The pattern check comes before the length check, so a missing input format
                    // throws even when the value is empty.
                    if (inputFormatString.Equals(string.Empty))
                    {
                        throw new System.ArgumentException("Unable to format output. No InputFormat was specified for a Date Value");
                    }

                    if (value.Length >= 6)
                    {
                        // Characters after the sixth are ignored; with Date_YYMMDD the two-digit
                        // year is placed in a century by the invariant calendar's two-digit-year
                        // rule.
                        inputValue = value.Substring(0, 6);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue))
                        {
                            dtValue = DateTime.MinValue;
                        }
                    }
                    else
                    {
                        dtValue = DateTime.MinValue;
                    }

                    // string.Format uses the current culture, so the slash becomes that culture's
                    // date separator; the MinValue fallback prints as 01/01/01 where the separator
                    // is a slash.
                    returnValue = string.Format("{0:MM/dd/yy}", dtValue);
                    break;
                case EdiOutputFormat.Date_MMDDCCYY:
                    inputFormatString = GetInputFormatString(inputFormat);
                    inputValue = string.Empty;

                    if (inputFormatString.Equals(string.Empty))
                    {
                        throw new System.ArgumentException("Unable to format output. No InputFormat was specified for a Date Value");
                    }

                    if (value.Length >= 8)
                    {
                        // Eight characters are taken to fit a CCYYMMDD pattern; a shorter value
                        // skips parsing and prints the MinValue fallback, 01/01/0001.
                        inputValue = value.Substring(0, 8);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue))
                        {
                            dtValue = DateTime.MinValue;
                        }
                    }
                    else
                    {
                        dtValue = DateTime.MinValue;
                    }

                    returnValue = string.Format("{0:MM/dd/yyyy}", dtValue);
                    break;
                case EdiOutputFormat.Date_MMDDCCYYWithDashes:
                    inputFormatString = GetInputFormatString(inputFormat);
                    inputValue = string.Empty;

                    if (inputFormatString.Equals(string.Empty))
                    {
                        throw new System.ArgumentException("Unable to format output. No InputFormat was specified for a Date Value");
                    }

                    if (value.Length >= 8)
                    {
                        inputValue = value.Substring(0, 8);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue))
                        {
                            dtValue = DateTime.MinValue;
                        }
                    }
                    else
                    {
                        dtValue = DateTime.MinValue;
                    }

                    // Same parse as the slashed output; only the separator differs, and here the
                    // dash is literal rather than culture-dependent.
                    returnValue = string.Format("{0:MM-dd-yyyy}", dtValue);
                    break;
                case EdiOutputFormat.DateRange_MMDDCCYY:
                    inputFormatString = GetInputFormatString(inputFormat);
                    inputValue = string.Empty;

                    if (inputFormatString.Equals(string.Empty))
                    {
                        throw new System.ArgumentException("Unable to format output. No InputFormat was specified for a Date Value");
                    }

                    // A value of at least 16 characters holds two back-to-back eight-character
                    // dates: characters 0-7 give the start and 8-15 the end, and each falls back
                    // to MinValue on its own if it fails to parse.
                    if (value.Length >= 16)
                    {
                        inputValue = value.Substring(0, 8);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue2))
                        {
                            dtValue2 = DateTime.MinValue;
                        }

                        inputValue = value.Substring(8, 8);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue3))
                        {
                            dtValue3 = DateTime.MinValue;
                        }
                    }
                    else if (value.Length >= 8)
                    {
                        inputValue = value.Substring(0, 8);

                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue2))
                        {
                            dtValue2 = DateTime.MinValue;
                        }

                        // With only one date present, the end of the range is MinValue, so the
                        // text ends in "to 01/01/0001".
                        dtValue3 = DateTime.MinValue;
                    }
                    else
                    {
                        dtValue2 = DateTime.MinValue;
                        dtValue3 = DateTime.MinValue;
                    }

                    returnValue = string.Format("{0:MM/dd/yyyy} to {1:MM/dd/yyyy}", dtValue2, dtValue3);
                    break;
                case EdiOutputFormat.Time_HHMM:
                    inputFormatString = GetInputFormatString(inputFormat);
                    inputValue = string.Empty;

                    if (inputFormatString.Equals(string.Empty))
                    {
                        throw new System.ArgumentException("Unable to format output. No InputFormat was specified for a Time Value");
                    }

                    if (value.Length >= 4)
                    {
                        inputValue = value.Substring(0, 4);

                        // Only a time pattern is given, so the parsed DateTime carries the current
                        // date and only its hours and minutes are printed; an out-of-range value
                        // such as 2500 fails and prints 00:00.
                        if (!DateTime.TryParseExact(inputValue, inputFormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, out dtValue))
                        {
                            dtValue = DateTime.MinValue;
                        }
                    }
                    else
                    {
                        dtValue = DateTime.MinValue;
                    }

                    returnValue = string.Format("{0:HH:mm}", dtValue);
                    break;
                case EdiOutputFormat.Currency:
                    inputFormatString = GetInputFormatString(inputFormat);
                    doubleInputValue = 0.0;

                    // Parsing uses the current culture, and an unparsable or null value becomes 0,
                    // so the result is the culture's zero currency amount rather than an error.
                    if (double.TryParse(value, out doubleOutputValue))
                    {
                        doubleInputValue = doubleOutputValue;
                    }

                    // The c specifier applies the current culture's currency symbol and its
                    // default number of decimal places.
                    returnValue = string.Format("{0:c}", doubleInputValue);
                    break;
                case EdiOutputFormat.Percent:
                    inputFormatString = GetInputFormatString(inputFormat);
                    doublePercValue = 0.0;

                    if (double.TryParse(value, out doubleOutputValue))
                    {
                        // Negative inputs are clamped to 0; values above 1 are kept, so 1.5 prints
                        // as 150%.
                        if (doubleOutputValue >= 0)
                        {
                            doublePercValue = doubleOutputValue;
                        }
                        else
                        {
                            doublePercValue = 0;
                        }
                    }

                    // The 0% pattern multiplies by 100 and rounds to a whole number: 0.256 gives
                    // 26%.
                    returnValue = string.Format("{0:0%}", doublePercValue);
                    break;
                case EdiOutputFormat.PercentAvailable:
                    inputFormatString = GetInputFormatString(inputFormat);
                    doublePercValue = 0.0;

                    if (double.TryParse(value, out doubleOutputValue))
                    {
                        // One minus the value is shown: 0.25 gives 75%. Values above 1 give 0%,
                        // while negatives are not clamped, so -0.5 gives 150%.
                        if (doubleOutputValue <= 1)
                        {
                            doublePercValue = (1.0 - doubleOutputValue);
                        }
                        else
                        {
                            doublePercValue = 0;
                        }
                    }

                    returnValue = string.Format("{0:0%}", doublePercValue);
                    break;
                case EdiOutputFormat.TelephoneNumber:
                    inputFormatString = GetInputFormatString(inputFormat);

                    string phoneNumber = string.Empty;
                    string phoneWithoutSpaces = string.Empty;
                    string trimmedValue = string.Empty;

                    // Lengths are checked on the raw value, so leading or trailing spaces count
                    // toward the 10 or 7 characters and end up inside the formatted groups.
                    if (value.Length >= 10)
                    {
                        phoneWithoutSpaces = value.Substring(0, 10);
                        // For 5551234567 the result is (555) 123-4567; anything past the tenth
                        // character is dropped.
                        phoneNumber = string.Format("({0}) {1}-{2}", phoneWithoutSpaces.Substring(0, 3), phoneWithoutSpaces.Substring(3, 3), phoneWithoutSpaces.Substring(6, 4));
                    }
                    else if (value.Length >= 7)
                    {
                        phoneWithoutSpaces = value.Substring(0, 7);
                        // Seven to nine characters give a local number such as 123-4567, dropping
                        // characters past the seventh.
                        phoneNumber = string.Format("{0}-{1}", phoneWithoutSpaces.Substring(0, 3), phoneWithoutSpaces.Substring(3, 4));
                    }
                    else
                    {
                        // Values shorter than seven characters are only trimmed, not formatted.
                        phoneNumber = value.Trim();
                    }

                    returnValue = phoneNumber;
                    break;
                case EdiOutputFormat.ZipCode:
                    inputFormatString = GetInputFormatString(inputFormat);

                    string zipCodePlusFour = string.Empty;
                    string zipWithoutSpaces = string.Empty;

                    if (value.Length >= 9)
                    {
                        zipWithoutSpaces = value.Substring(0, 9);
                        // For 123456789 the result is 12345-6789; a five-digit value falls to the
                        // else branch and is returned trimmed as it is.
                        zipCodePlusFour = string.Format("{0}-{1}", zipWithoutSpaces.Substring(0, 5), zipWithoutSpaces.Substring(5, 4));
                    }
                    else
                    {
                        zipCodePlusFour = value.Trim();
                    }

                    returnValue = zipCodePlusFour;
                    break;
                default:
                    break;
            }

            return returnValue;
        }
    }
}
