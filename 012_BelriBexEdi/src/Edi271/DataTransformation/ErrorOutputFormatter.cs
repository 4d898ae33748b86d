/*
 * Formats error details from a 271 response as text, turning each code into its description
 * through GetCodeDescription inherited from OutputFormatter, which relies on the
 * EdiCodeDescriptions property the caller sets first. Each method pairs a field with a fixed code
 * list number and adds text only when the acknowledgement codes call for it.
 */
using System;
using System.Text;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    /// <summary>
    /// Responsibilties:
    /// 1) Show certain specific errors from a 271 response along with code mapped descriptions.
    /// </summary>
    public class ErrorOutputFormatter : OutputFormatter
    {
        #region Public Methods

        /// <summary>
        /// Always returns one line made of the rejection code's list 3 description and the
        /// follow-up code's list 4 description joined by a space, even when both are empty; the
        /// callers decide whether to call it.
        /// </summary>
        public string FormatRequestValidationError(RequestValidation validation)
        {
            string text = string.Empty;

            text = string.Format("{0} {1}\n", GetCodeDescription(3, validation.RejectionCode), GetCodeDescription(4, validation.FollowUpCode));

            return text;
        }

        /// <summary>
        /// Returns the list 2 description of NoteCode only when Code, after trimming, is "R"; any
        /// other code gives an empty string.
        /// </summary>
        public string FormatAcknowledgementError(InterchangeAcknowledgement acknowledgement)
        {
            string text = string.Empty;

            if (acknowledgement.Code.Trim().Equals("R"))
            {
                text = string.Format("{0}", GetCodeDescription(2, acknowledgement.NoteCode));
            }

            return text;
        }

        /// <summary>
        /// For each transaction writes a "Segment Notes" block per notes set with indented element
        /// note blocks under it, then a possible trailer line; after all transactions the group
        /// trailer may add one more line.
        /// </summary>
        public string FormatAcknowledgementError(FunctionalAcknowledgement acknowledgement)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            string header;
            string indentation;

            foreach (FunctionalAcknowledgementTransaction item in acknowledgement.Transactions)
            {
                foreach (FunctionalAcknowledgementTransactionNotes set in item.Notes)
                {
                    header = "Segment Notes";
                    indentation = string.Empty;

                    text.AppendFormat("{0}\n", header);
                    // Underline of 13 macrons, one per character of "Segment Notes".
                    text.Append('\u00af', header.Length);

                    text.AppendFormat("\nSegment Syntax Error: {0}\n", GetCodeDescription(12, set.SegmentNote.SyntaxErrorCode));
                    text.AppendFormat("Loop ID: {0}\nSegment ID: {1}\nSegment Position: {2}\n", set.SegmentNote.LoopIdCode, set.SegmentNote.IdCode, set.SegmentNote.SegmentPosition);

                    foreach (FunctionalAcknowledgementElementNote eItem in set.ElementNotes)
                    {
                        header = "Element Notes";
                        // Element note lines are indented five spaces, and each starts with a
                        // newline rather than ending with one.
                        indentation = "     ";

                        text.AppendFormat("\n{0}{1}", indentation, header);
                        text.AppendFormat("\n{0}", indentation);
                        text.Append('\u00af', header.Length);
                        text.AppendFormat("\n{0}Error Code: {1}", indentation, GetCodeDescription(13, eItem.ErrorCode));
                        text.AppendFormat("\n{0}Reference Number: {1}", indentation, eItem.ReferenceNumber);
                        text.AppendFormat("\n{0}Segment Position: {1}", indentation, eItem.SegmentPosition);
                        text.AppendFormat("\n{0}Bad Data Element: {1}", indentation, eItem.BadDataElement);
                    }
                }

                // Trailer codes "M", "R", "W" and "X" add the list 14 description of
                // SyntaxErrorCode1; any other code adds nothing.
                if (item.Trailer.AcknowledgementCode.Equals("M") ||
                    item.Trailer.AcknowledgementCode.Equals("R") ||
                    item.Trailer.AcknowledgementCode.Equals("W") ||
                    item.Trailer.AcknowledgementCode.Equals("X"))
                {
                    text.AppendFormat("{0}\n", GetCodeDescription(14, item.Trailer.SyntaxErrorCode1));
                }


            }

            // Group codes "M", "P", "R", "W" and "X" add the list 15 description of ErrorCode1;
            // unlike the transaction trailer check, "P" is included here.
            if (acknowledgement.GroupTrailer.GroupAcknowledgementCode.Equals("M") ||
                acknowledgement.GroupTrailer.GroupAcknowledgementCode.Equals("P") ||
                acknowledgement.GroupTrailer.GroupAcknowledgementCode.Equals("R") ||
                acknowledgement.GroupTrailer.GroupAcknowledgementCode.Equals("W") ||
                acknowledgement.GroupTrailer.GroupAcknowledgementCode.Equals("X"))
            {
                text.AppendFormat("{0}\n", GetCodeDescription(15, acknowledgement.GroupTrailer.ErrorCode1));
            }

            return text.ToString();
        }
        #endregion
    }
}
