/*
 * Formats the data held in each VALUE of the request's XML template, in place. InitializeHandler
 * opens an editing navigator over whatever template the request holds at that moment. FormatValues
 * walks every ELEMENT, reads its MinLength and MaxLength, and passes each child VALUE's
 * MessageIdentifier first through FormatValue, which applies the ValueFormat date or time code,
 * then through FormatValueLengthAndPadding, which pads to the minimum or cuts to the maximum.
 * CalculateSpecialTagLength widens the maximum so embedded hex tags are not counted. The navigator
 * writes straight into the request's document, so the base handler receives the formatted
 * template.
 */
using System;
using System.Xml.XPath;
using System.Xml;
using System.Globalization;

namespace BelriBex.Edi.DataTransformation.Xml
{
    public class ValueFormattingHandler : EdiMessageTransformationHandler
    {
        /// <summary>
        /// Created from the request's XmlDocument, so edits made through it change that document
        /// directly.
        /// </summary>
        private XPathNavigator _docNavigator;
        private EdiXmlTransformationRequest _transformationRequest;

        public override void HandleRequest(IEdiMessageTransformationRequest request)
        {
            InitializeHandler(request);
            FormatValues();

            // Runs only after every VALUE has been rewritten, so the base handler gets the fully
            // formatted document.
            base.HandleRequest(request);
        }

        private void InitializeHandler(IEdiMessageTransformationRequest request)
        {
            _transformationRequest = (EdiXmlTransformationRequest)request;
            _docNavigator = _transformationRequest.TokenTemplate.XmlTemplate.CreateNavigator();
        }

        private void FormatValues()
        {
            string getSegmentsXPath = "//ELEMENT";
            // Matches every ELEMENT at any depth, so elements in all segments and loops are
            // formatted in one pass.
            XPathNodeIterator segments = _docNavigator.Select(getSegmentsXPath);

            foreach (XPathNavigator segment in segments)
            {
                // Extract minLength & maxLength from element attributes so that we can check if the value matches req't's.
                string itemValueMinLength = segment.GetAttribute("MinLength",string.Empty);
                string itemValueMaxLength = segment.GetAttribute("MaxLength",string.Empty);

                // Get items
                string getItemDataXPath = "VALUE";
                // Only this element's own VALUEs: a nested ELEMENT formats its VALUEs with its
                // own limits.
                XPathNodeIterator items = segment.Select(getItemDataXPath);

                foreach (XPathNavigator item in items)
                {
                    // The MessageIdentifier attribute carries the VALUE's data here. ValueFormat,
                    // when present, says how to format it, and an empty ValueFormat leaves the
                    // data unchanged.
                    string itemID = item.GetAttribute("MessageIdentifier",string.Empty);
                    string valueFormat = item.GetAttribute("ValueFormat", string.Empty);

                    string itemValue = FormatValue(itemID, valueFormat);
                    // Length rules run after format conversion, so a date rewritten to six digits
                    // is measured at its new length.
                    itemValue = FormatValueLengthAndPadding(itemValue, itemValueMinLength, itemValueMaxLength);
                    item.MoveToAttribute("MessageIdentifier", string.Empty);
                    // The navigator stands on the MessageIdentifier attribute, so the formatted text
                    // replaces its value, which the 270 writer reads.
                    item.InnerXml = itemValue;


                }
            }
        }

        /// <summary>
        /// MinLength has the form N or N/P, where N is the minimum length and a nonzero P asks for
        /// zero padding. An empty limit means no limit, and any part that is not an integer throws
        /// ArgumentException. Only one rule applies: padding when the value is shorter than the
        /// minimum, otherwise truncation when it is longer than the maximum.
        /// </summary>
        private string FormatValueLengthAndPadding(string itemValue, string itemValueMinLength, string itemValueMaxLength)
        {
            int paddingFlag = 0;
            int tryParseTemp = 0;
            string itemValueFormatted = itemValue;

            int IndexOfFwdSlash = itemValueMinLength.IndexOf("/");

            // A slash at position 0 fails this test, so the whole text, slash included, is parsed
            // as the minimum and throws.
            if (IndexOfFwdSlash > 0)
            {
                if (int.TryParse(itemValueMinLength.Substring(IndexOfFwdSlash + 1, itemValueMinLength.Length - (IndexOfFwdSlash + 1)), out tryParseTemp))
                {
                    //This requiring pad with leading zeroes for right justification
                    paddingFlag = tryParseTemp;
                }
                else
                {
                    throw new ArgumentException("Padding Option Indicator = '" + itemValueMinLength.Substring(IndexOfFwdSlash + 1, itemValueMinLength.Length - (IndexOfFwdSlash + 1)) + "' passed in with bad format.");
                }
            }
            else
            {
                IndexOfFwdSlash = itemValueMinLength.Length; // end of string is like end of fwd slash for this logic's purposes
            }

            int formatItemValueMinLength = -1;
            int formatItemValueMaxLength = -1;


            if (itemValueMinLength.Length > 0)
            {
                if (int.TryParse(itemValueMinLength.Substring(0, IndexOfFwdSlash), out tryParseTemp))
                {
                    formatItemValueMinLength = tryParseTemp;
                }
                else
                {
                    throw new ArgumentException("MinLength = '" + itemValueMinLength.Substring(0, IndexOfFwdSlash) + "' passed in with bad format.");
                }


            }

            if (itemValueMaxLength.Length > 0)
            {
                if (int.TryParse(itemValueMaxLength, out tryParseTemp))
                {
                    formatItemValueMaxLength = tryParseTemp;
                }

                else
                {
                    throw new ArgumentException("MaxLength = '" + itemValueMaxLength + "' passed in with bad format.");

                }
            }

            if (formatItemValueMinLength >= 0 && itemValue.Length < formatItemValueMinLength)
            {
                if (paddingFlag == 0)
                {
                    // Pads with spaces on the right; for example, a minimum of 5 turns "AB" into
                    // "AB   ".
                    itemValueFormatted = String.Format("{0," + "-" + formatItemValueMinLength + "}", itemValue);
                }
                else
                {
                    // The value is read as an integer and written with leading zeros, so a minimum
                    // of 5 turns "42" into "00042". Text that is not an integer parses as 0 and
                    // becomes "00000".
                    int.TryParse(itemValue, out tryParseTemp);
                    itemValueFormatted = String.Format("{0:d" + formatItemValueMinLength + "}", tryParseTemp);
                }
            }
            else if (formatItemValueMaxLength >= 0 && itemValue.Length > formatItemValueMaxLength)
            {
               // The length of each "<ASCIIVALUEFORHEX:...>" tag is added back so that tags do not
               // count against MaxLength. If the widened limit exceeds the value's length,
               // the whole value is kept.
               formatItemValueMaxLength = formatItemValueMaxLength + CalculateSpecialTagLength(itemValue);    

                // Example: MaxLength 3 and a value "ABCDE" with no tags gives "ABC".
                itemValueFormatted = itemValue.Substring(0, Math.Min(formatItemValueMaxLength, itemValue.Length));
            }
            return itemValueFormatted;

        }

        /// <summary>
        /// Finds each "&lt;ASCIIVALUEFORHEX:" tag, searching on from the previous one, and adds the
        /// distance from its '&lt;' to the next '&gt;'. Example: a value holding one tag
        /// "&lt;ASCIIVALUEFORHEX:XX&gt;" adds 20, so a MaxLength of 3 is widened to 23. Returns 0
        /// when no tag is present.
        /// </summary>
        private int CalculateSpecialTagLength(string itemValue)
        {

            string ttFieldStart = string.Empty;
            string ttFieldEnd = string.Empty;

            int ttFieldLn = 0;

            int currOpenTokenIdx = 0;
            int currCloseTokenIdx = 0;

            int totalTagLen = 0;

            ttFieldStart = "<ASCIIVALUEFORHEX:";
            ttFieldEnd = ">";
            ttFieldLn = 0;


            // Validate if TokenString Exists
            if (itemValue.Contains(ttFieldStart))
            {
                bool endOfItemValue = false;

                while (!endOfItemValue)
                {
                    // Searching from the last '>' found keeps each tag from being counted twice.
                    currOpenTokenIdx = itemValue.IndexOf(ttFieldStart,currCloseTokenIdx);

                    if (currOpenTokenIdx >= 0)
                    {
                        currCloseTokenIdx = itemValue.IndexOf(ttFieldEnd, currOpenTokenIdx);

                        totalTagLen = totalTagLen + (currCloseTokenIdx - currOpenTokenIdx) + ttFieldLn;

                        if (totalTagLen < 1)
                        {
                            totalTagLen = 1;
                        }

                    }
                    else
                    {
                        endOfItemValue = true;
                    }
                }
            }

            return totalTagLen;
        }

        /// <summary>
        /// Unparsable or empty dates fall back to the current time rather than failing. Times are
        /// written on the 24-hour clock, so 14:30 becomes "1430".
        /// </summary>
        private string FormatValue(string itemValue, string valueFormat)
        {
            string formatedItemValue = itemValue;

            // Formats containing a bar are TYPE|PATTERN, and only DATE with yyyyMMdd, yyMMdd or
            // hhmm changes the value; any other type or pattern passes it through unchanged.
            // Formats without a bar are single codes, and a code not listed below also passes
            // through.
            if (!valueFormat.Equals(string.Empty))
            {
                string[] formatArray = valueFormat.Split('|');

                if (formatArray.Length > 1)
                {
                    switch (formatArray[0])
                    {
                        case "DATE":
                            switch (formatArray[1])
                            {
                                case "yyyyMMdd":
                                    DateTime formatDateyMd;
                                    // General parsing in the current culture is tried first; a
                                    // compact eight-digit value it rejects is then read exactly as
                                    // yyyyMMdd with the invariant culture.
                                    if (!DateTime.TryParse(itemValue, out formatDateyMd) && !DateTime.TryParseExact(itemValue, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out formatDateyMd))
                                        formatDateyMd = DateTime.Now;
                                    formatedItemValue = String.Format("{0:yyyyMMdd}", formatDateyMd);
                                    break;
                                case "yyMMdd":
                                    DateTime formatDateyyMd;
                                    // Input is still accepted as a full yyyyMMdd value but written
                                    // with a two-digit year.
                                    if (!DateTime.TryParse(itemValue, out formatDateyyMd) && !DateTime.TryParseExact(itemValue, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out formatDateyyMd))
                                        formatDateyyMd = DateTime.Now;
                                    formatedItemValue = String.Format("{0:yyMMdd}", formatDateyyMd);
                                    break;
                                case "hhmm":
                                    DateTime formatDatehm;
                                    // Only general parsing is tried here; unlike the date cases,
                                    // there is no exact-format fallback.
                                    if (!DateTime.TryParse(itemValue, out formatDatehm))
                                        formatDatehm = DateTime.Now;
                                    formatedItemValue = String.Format("{0:HHmm}", formatDatehm);
                                    break;
                            }
                            break;
                    }
                }
                else
                {
                    // Codes 0, RD8, 3, 5, 6 and 7 keep the value as given. D6 or 1 and D8 or 2 act
                    // like the yyMMdd and yyyyMMdd patterns, and 4 or TM acts like hhmm.
                    switch (valueFormat)
                    {
                        case "0":                            
                            formatedItemValue = itemValue;
                            break;
                        case "D6":
                        case "1":
                            DateTime formatDateyyMd;
                            if (!DateTime.TryParse(itemValue, out formatDateyyMd) && !DateTime.TryParseExact(itemValue, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out formatDateyyMd))
                                formatDateyyMd = DateTime.Now;
                            formatedItemValue = String.Format("{0:yyMMdd}", formatDateyyMd);
                            break;
                        case "D8":
                        case "2":
                            DateTime formatDateyMd;
                            if (!DateTime.TryParse(itemValue, out formatDateyMd) && !DateTime.TryParseExact(itemValue, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out formatDateyMd))
                                formatDateyMd = DateTime.Now;
                            formatedItemValue = String.Format("{0:yyyyMMdd}", formatDateyMd);
                            break;
                        case "RD8":
                        case "3":
                        case "5":
                        case "6":
                        case "7":
                            formatedItemValue = itemValue;
                            break;
                        case "4":
                        case "TM":
                            DateTime formatDatehm;
                            if (!DateTime.TryParse(itemValue, out formatDatehm))
                                formatDatehm = DateTime.Now;
                            formatedItemValue = String.Format("{0:HHmm}", formatDatehm);
                            break;
                    }
                }
            }

            return formatedItemValue;
        }
    }
}
