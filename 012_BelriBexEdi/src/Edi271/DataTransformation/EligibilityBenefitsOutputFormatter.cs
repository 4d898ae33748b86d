using System;
using System.Collections.Generic;
using System.IO;       // StreamWriter
using System.Text;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    // This class is used to format the parsed benefits into an existing logic.
    // This logic allows the user to filter the benefits and formatting based
    // on the type of benefit defined in the grouping like "Medical Copayments", 
    // "Medical Co-insurance", "Medical Out-of-Pocket Maximums", and
    // "Medical Benefit Limitations".
    public class EligibilityBenefitsOutputFormatter : OutputFormatter
    {
        #region MEMBER VARIABLES
        private GroupedEligibilityBenefits _groupedBenefits;
        #endregion

        ////////////////////////////////////////////////////////
        #region PROPERTIES
        public GroupedEligibilityBenefits GroupedBenefits
        {
            get { return _groupedBenefits; }
            set { _groupedBenefits = value; }
        }
        #endregion

        #region PUBLIC METHODS
        /// <summary>
        /// Returns an empty string for a group that has no case below, and for a group whose
        /// benefit list is empty, since each formatter then writes no rows.
        /// </summary>
        public string OutputGroupAsText(EligibilityBenefitGroup group)
        {
            List<ParsedEligibilityBenefit> benefits = _groupedBenefits.GetBenefitGroup(group);
            string formattedText = string.Empty;
            switch (group)
            {
                case EligibilityBenefitGroup.EligibilityStatus:
                    formattedText = FormatEligibilityStatus(benefits);
                    break;
                case EligibilityBenefitGroup.MedicalBenefitLimitations:
                    formattedText = FormatMedicalBenefitLimitations(benefits);
                    break;
                case EligibilityBenefitGroup.MedicalCoInsurance:
                    formattedText = FormatMedicalCoInsurance(benefits);
                    break;
                case EligibilityBenefitGroup.MedicalCoPayments:
                    formattedText = FormatMedicalCoPayments(benefits);
                    break;
                case EligibilityBenefitGroup.MedicalOutOfPocketMaximums:
                    formattedText = FormatMedicalOutOfPocketMaximums(benefits);
                    break;
            }
            return formattedText;
        }
        #endregion

        #region PRIVATE METHODS
        /// <summary>
        /// Builds the eligibility status table. Each row is written with a placeholder marker after
        /// the note, and once all rows are known the markers are swapped for padding, so the second
        /// column lines up at the widest note.
        /// </summary>
        private string FormatEligibilityStatus(List<ParsedEligibilityBenefit> benefits)
        {
            StringBuilder sb = new StringBuilder();
            string columnHeader = string.Empty;
            string columnDivider = string.Empty;
            string header = string.Empty;
            string note = string.Empty;
            int noteWidth = 60;  // Minimum width for the "Note" column.
            DateTime asOf;
            // The marker carries the column number and the text length before it, so a row whose
            // note has 40 characters gets "<COLUMNSEPARATOR COLUMN=1 LENGTH=40>". Rows with the
            // same note length share one marker and therefore receive the same padding.
            string columnSeparator = "<COLUMNSEPARATOR COLUMN={0} LENGTH={1}>";
            string columnSeparatorReplacement = string.Empty;
            Dictionary<string, string> columnSeparators = new Dictionary<string, string>();
            int columnID = 1;

            if (benefits.Count > 0)
            {
                // Create the Header.
                columnHeader = "Eligibility Status";
                columnDivider = "Plan Coverage Description";
                columnSeparatorReplacement = string.Format(columnSeparator, columnID, columnHeader.Length);
                // Registered with an empty value for now; the real padding is worked out only
                // after every row has been measured.
                UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                header = columnHeader + columnSeparatorReplacement + columnDivider;
                sb.Append(string.Format("\n{0}\n", header));

                // Create the underline for the Header.
                sb.Append(HeaderUnderlineCharacter, columnHeader.Length);
                sb.Append(columnSeparatorReplacement);
                sb.Append(HeaderUnderlineCharacter, columnDivider.Length);
                sb.Append("\n");

                // Create the Details.
                foreach (ParsedEligibilityBenefit benefit in benefits)
                {
                    // Identify if the benefit has expired.
                    if (benefit.DateQualifier == "357")
                    {
                        // Only a DatePeriod of exactly eight digits in yyyyMMdd form is checked
                        // for expiry; any other form leaves the information code as it is.
                        DateTime expirationDate;
                        if (DateTime.TryParseExact(benefit.DatePeriod, "yyyyMMdd", new System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None, out expirationDate)
                            && DateTime.Now.Date > expirationDate)
                        {
                            benefit.InformationCode = "6";  // Inactive
                        }
                    }

                    // Write the note section.
                    note = GetCodeDescription(7, benefit.InformationCode);
                    // Throws if DatePeriod is null; only an empty string skips the "as of" part.
                    if (!benefit.DatePeriod.Equals(string.Empty))
                    {                        
                        if (DateTime.TryParse(benefit.DatePeriodAsSingleDate, out asOf))
                        {
                            note += " (as of " + EdiFormatter.FormatValue(benefit.DatePeriod, EdiInputFormat.Date_CCYYMMDD, EdiOutputFormat.Date_MMDDCCYY) + ")";
                        }
                    }
                    sb.Append(string.Format("{0}", note));
                    // Once a note is wider than 60, the column moves to its length plus 3. For
                    // example, a 70-character note sets the width to 73, leaving a gap of 3 spaces
                    // after that note.
                    if (note.Length > noteWidth)
                    {
                        noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                    }

                    // Replace the column separator with the appropriate number of spaces
                    // to format the column correctly on save (regardless of the font).
                    columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                    UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                    sb.Append(columnSeparatorReplacement);

                    // Write the plan's coverage description.
                    sb.Append(benefit.CoverageDescription);
                    sb.Append("\n");
                }
            }

            // Replace the "column separators" with the appropriate number of spaces
            // to format the output correctly on save (regardless of the font).
            UpdateColumnSeparatorCollection(columnSeparators, columnID, noteWidth);
            // Markers are plain text inside the string, so a benefit value containing marker-like
            // text would also be replaced.
            return ReplaceColumnSeparators(columnSeparators, sb.ToString());
        }

        /// <summary>
        /// Only benefits marked UsingServiceType or UsingCoverageDescription produce a row;
        /// benefits with any other criteria are silently skipped.
        /// </summary>
        private string FormatMedicalBenefitLimitations(List<ParsedEligibilityBenefit> benefits)
        {
            StringBuilder sb = new StringBuilder();
            string columnHeader = string.Empty;
            string columnDivider = string.Empty;
            string header = string.Empty;
            string note = string.Empty;
            int noteWidth = 60;  // Minimum width for the "Note" column.
            string columnSeparator = "<COLUMNSEPARATOR COLUMN={0} LENGTH={1}>";
            string columnSeparatorReplacement = string.Empty;
            Dictionary<string, string> columnSeparators = new Dictionary<string, string>();
            int columnID = 1;

            if (benefits.Count > 0)
            {
                // Create the Header.
                columnHeader = "Medical Benefit Limitations";
                columnDivider = "Amount";
                columnSeparatorReplacement = string.Format(columnSeparator, columnID, columnHeader.Length);
                UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                header = columnHeader + columnSeparatorReplacement + columnDivider;
                sb.Append(string.Format("\n{0}\n", header));

                // Create the underline for the Header.
                sb.Append(HeaderUnderlineCharacter, columnHeader.Length);
                sb.Append(columnSeparatorReplacement);
                sb.Append(HeaderUnderlineCharacter, columnDivider.Length);
                sb.Append("\n");

                // Create the Details.
                foreach (ParsedEligibilityBenefit benefit in benefits)
                {
                    if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingServiceType)
                    {
                        // The note comes from code list 6 using the service type, so rows in this
                        // branch are labelled by service.
                        note = GetCodeDescription(6, benefit.ServiceType);
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        if (!benefit.Quantity.Equals(string.Empty))
                        {
                            // Quantity, its qualifier and the time period are appended with no
                            // separator between the first two. For example, a quantity of "10"
                            // followed by a qualifier description is written as one run of text,
                            // with " per " placed before the period.
                            sb.Append(benefit.Quantity);
                        }
                        if (!benefit.QuantityQualifier.Equals(string.Empty))
                        {
                            sb.Append(GetCodeDescription(10, benefit.QuantityQualifier));
                        }
                        if (!benefit.TimePeriodQualifier.Equals(string.Empty))
                        {
                            sb.Append(" per ");
                            sb.Append(GetCodeDescription(9, benefit.TimePeriodQualifier));
                        }
                        sb.Append("\n");
                    }
                    else if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingCoverageDescription)
                    {
                        // In this branch the note is the free-text coverage description rather
                        // than a looked-up code.
                        note = benefit.CoverageDescription;
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        if (!benefit.Quantity.Equals(string.Empty))
                        {
                            sb.Append(benefit.Quantity);
                        }
                        if (!benefit.QuantityQualifier.Equals(string.Empty))
                        {
                            sb.Append(GetCodeDescription(10, benefit.QuantityQualifier));
                        }
                        if (!benefit.TimePeriodQualifier.Equals(string.Empty))
                        {
                            sb.Append(" per ");
                            sb.Append(GetCodeDescription(9, benefit.TimePeriodQualifier));
                        }
                        sb.Append("\n");
                    }
                }
            }

            // Replace the "column separators" with the appropriate number of spaces
            // to format the output correctly on save (regardless of the font).
            UpdateColumnSeparatorCollection(columnSeparators, columnID, noteWidth);
            return ReplaceColumnSeparators(columnSeparators, sb.ToString());
        }

        /// <summary>
        /// Rows are built from either the service type or the message, depending on the criteria
        /// set when the benefit was grouped; any other criteria produces no row.
        /// </summary>
        private string FormatMedicalCoInsurance(List<ParsedEligibilityBenefit> benefits)
        {
            StringBuilder sb = new StringBuilder();
            string columnHeader = string.Empty;
            string columnDivider = string.Empty;
            string header = string.Empty;
            string note = string.Empty;
            int noteWidth = 60;  // Minimum width for the "Note" column.
            string columnSeparator = "<COLUMNSEPARATOR COLUMN={0} LENGTH={1}>";
            string columnSeparatorReplacement = string.Empty;
            Dictionary<string, string> columnSeparators = new Dictionary<string, string>();
            int columnID = 1;

            if (benefits.Count > 0)
            {
                // Create the Header.
                columnHeader = "Medical Coinsurance";
                columnDivider = "Amount";
                columnSeparatorReplacement = string.Format(columnSeparator, columnID, columnHeader.Length);
                UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                header = columnHeader + columnSeparatorReplacement + columnDivider;
                sb.Append(string.Format("\n{0}\n", header));

                // Create the underline for the Header.
                sb.Append(HeaderUnderlineCharacter, columnHeader.Length);
                sb.Append(columnSeparatorReplacement);
                sb.Append(HeaderUnderlineCharacter, columnDivider.Length);
                sb.Append("\n");

                // Create the Details.
                foreach (ParsedEligibilityBenefit benefit in benefits)
                {
                    if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingServiceType)
                    {
                        note = GetCodeDescription(6, benefit.ServiceType);
                        if (!benefit.CoverageDescription.Equals(string.Empty))
                        {
                            // The coverage description and the network code are appended in
                            // brackets, and both count toward the note length used for alignment.
                            note += " (" + benefit.CoverageDescription + ")";
                        }
                        if (!benefit.InNetwork.Equals(string.Empty))
                        {
                            note += " (" + GetCodeDescription(16, benefit.InNetwork) + ")";
                        }
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        sb.Append(EdiFormatter.FormatValue(benefit.Percent, EdiOutputFormat.PercentAvailable));
                        sb.Append("\n");
                    }
                    else if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingMessage)
                    {
                        note = benefit.Message;
                        if (!benefit.CoverageDescription.Equals(string.Empty))
                        {
                            note += " (" + benefit.CoverageDescription + ")";
                        }
                        if (!benefit.InNetwork.Equals(string.Empty))
                        {
                            note += " (" + GetCodeDescription(16, benefit.InNetwork) + ")";
                        }
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        sb.Append(EdiFormatter.FormatValue(benefit.Percent, EdiOutputFormat.PercentAvailable));
                        sb.Append("\n");
                    }
                }
            }

            // Replace the "column separators" with the appropriate number of spaces
            // to format the output correctly on save (regardless of the font).
            UpdateColumnSeparatorCollection(columnSeparators, columnID, noteWidth);
            return ReplaceColumnSeparators(columnSeparators, sb.ToString());
        }

        /// <summary>
        /// This follows the same layout as coinsurance, but the amount column shows MonetaryAmount
        /// formatted as currency.
        /// </summary>
        private string FormatMedicalCoPayments(List<ParsedEligibilityBenefit> benefits)
        {
            StringBuilder sb = new StringBuilder();
            string columnHeader = string.Empty;
            string columnDivider = string.Empty;
            string header = string.Empty;
            string note = string.Empty;
            int noteWidth = 60;  // Minimum width for the "Note" column.
            string columnSeparator = "<COLUMNSEPARATOR COLUMN={0} LENGTH={1}>";
            string columnSeparatorReplacement = string.Empty;
            Dictionary<string, string> columnSeparators = new Dictionary<string, string>();
            int columnID = 1;

            if (benefits.Count > 0)
            {
                // Create the Header.
                columnHeader = "Medical Copayments";
                columnDivider = "Amount";
                columnSeparatorReplacement = string.Format(columnSeparator, columnID, columnHeader.Length);
                UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                header = columnHeader + columnSeparatorReplacement + columnDivider;
                sb.Append(string.Format("\n{0}\n", header));

                // Create the underline for the Header.
                sb.Append(HeaderUnderlineCharacter, columnHeader.Length);
                sb.Append(columnSeparatorReplacement);
                sb.Append(HeaderUnderlineCharacter, columnDivider.Length);
                sb.Append("\n");

                // Create the Details.
                foreach (ParsedEligibilityBenefit benefit in benefits)
                {
                    if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingServiceType)
                    {
                        note = GetCodeDescription(6, benefit.ServiceType);
                        if (!benefit.CoverageDescription.Equals(string.Empty))
                        {
                            note += " (" + benefit.CoverageDescription + ")";
                        }
                        if (!benefit.InNetwork.Equals(string.Empty))
                        {
                            note += " (" + GetCodeDescription(16, benefit.InNetwork) + ")";
                        }
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        sb.Append(EdiFormatter.FormatValue(benefit.MonetaryAmount, EdiOutputFormat.Currency));
                        sb.Append("\n");
                    }
                    else if (benefit.FormattingCriteria == EligibilityBenefitCriteria.UsingMessage)
                    {
                        note = benefit.Message;
                        if (!benefit.CoverageDescription.Equals(string.Empty))
                        {
                            note += " (" + benefit.CoverageDescription + ")";
                        }
                        if (!benefit.InNetwork.Equals(string.Empty))
                        {
                            note += " (" + GetCodeDescription(16, benefit.InNetwork) + ")";
                        }
                        sb.Append(note);
                        if (note.Length > noteWidth)
                        {
                            noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                        }

                        // Replace the column separator with the appropriate number of spaces
                        // to format the column correctly on save (regardless of the font).
                        columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                        UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                        sb.Append(columnSeparatorReplacement);

                        // Write the amount.
                        sb.Append(EdiFormatter.FormatValue(benefit.MonetaryAmount, EdiOutputFormat.Currency));
                        sb.Append("\n");
                    }
                }
            }

            // Replace the "column separators" with the appropriate number of spaces
            // to format the output correctly on save (regardless of the font).
            UpdateColumnSeparatorCollection(columnSeparators, columnID, noteWidth);
            return ReplaceColumnSeparators(columnSeparators, sb.ToString());
        }

        /// <summary>
        /// Each row is labelled by its coverage level, using code list 5; the amount can be
        /// followed by " per " and a time period.
        /// </summary>
        private string FormatMedicalOutOfPocketMaximums(List<ParsedEligibilityBenefit> benefits)
        {
            StringBuilder sb = new StringBuilder();
            string columnHeader = string.Empty;
            string columnDivider = string.Empty;
            string header = string.Empty;
            string note = string.Empty;
            int noteWidth = 60;  // Minimum width for the "Note" column.
            string columnSeparator = "<COLUMNSEPARATOR COLUMN={0} LENGTH={1}>";
            string columnSeparatorReplacement = string.Empty;
            Dictionary<string, string> columnSeparators = new Dictionary<string, string>();
            int columnID = 1;

            if (benefits.Count > 0)
            {
                // Create the Header.
                columnHeader = "Medical Out-of-Pocket Maximums";
                columnDivider = "Amount";
                columnSeparatorReplacement = string.Format(columnSeparator, columnID, columnHeader.Length);
                UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                header = columnHeader + columnSeparatorReplacement + columnDivider;
                sb.Append(string.Format("\n{0}\n", header));

                // Create the underline for the Header.
                sb.Append(HeaderUnderlineCharacter, columnHeader.Length);
                sb.Append(columnSeparatorReplacement);
                sb.Append(HeaderUnderlineCharacter, columnDivider.Length);
                sb.Append("\n");

                // Create the Details.
                foreach (ParsedEligibilityBenefit benefit in benefits)
                {
                    note = GetCodeDescription(5, benefit.CoverageLevel);
                    if (!benefit.InNetwork.Equals(string.Empty))
                    {
                        note += " (" + GetCodeDescription(16, benefit.InNetwork) + ")";
                    }
                    sb.Append(note);
                    if (note.Length > noteWidth)
                    {
                        noteWidth = note.Length + 3;  // Move the column divider 3 places to the right.
                    }

                    // Replace the column separator with the appropriate number of spaces
                    // to format the column correctly on save (regardless of the font).
                    columnSeparatorReplacement = string.Format(columnSeparator, columnID, note.Length);
                    UpdateColumnSeparatorCollection(columnSeparators, columnSeparatorReplacement, string.Empty);
                    sb.Append(columnSeparatorReplacement);

                    // Write the amount.
                    sb.Append(EdiFormatter.FormatValue(benefit.MonetaryAmount, EdiOutputFormat.Currency));
                    if (!benefit.TimePeriodQualifier.Equals(string.Empty))
                    {
                        sb.Append(" per ");
                        sb.Append(GetCodeDescription(9, benefit.TimePeriodQualifier));
                    }
                    sb.Append("\n");
                }
            }

            // Replace the "column separators" with the appropriate number of spaces
            // to format the output correctly on save (regardless of the font).
            UpdateColumnSeparatorCollection(columnSeparators, columnID, noteWidth);
            return ReplaceColumnSeparators(columnSeparators, sb.ToString());
        }

        /// <summary>
        /// Adds the key, or overwrites it if it already exists, so that repeated note lengths do
        /// not throw on duplicate keys.
        /// </summary>
        private void UpdateColumnSeparatorCollection(Dictionary<string, string> colSeparators, string key, string value)
        {
            if (colSeparators.ContainsKey(key))
            {
                colSeparators[key] = value;
            }
            else
            {
                colSeparators.Add(key, value);
            }
        }

        /// <summary>
        /// Reads the column number and length back out of each marker key and sets its padding to
        /// maxWidth minus that length. The columnID argument is not used to filter which markers
        /// are updated.
        /// </summary>
        private void UpdateColumnSeparatorCollection(Dictionary<string, string> colSeparators, int columnID, int maxWidth)
        {
            string[] colSeparatorsAsArray = new string[colSeparators.Keys.Count];
            colSeparators.Keys.CopyTo(colSeparatorsAsArray, 0);
            for (int i = 0; i < colSeparatorsAsArray.Length; i++)
            {
                int colIndex = colSeparatorsAsArray[i].IndexOf("COLUMN=");
                int colStart = colSeparatorsAsArray[i].IndexOf("=", colIndex) + 1;
                // The column number ends at the space before "LENGTH=", so this parsing depends on
                // the exact marker layout.
                int colEnd = colSeparatorsAsArray[i].IndexOf(" ", colStart);
                int column;
                if (int.TryParse(colSeparatorsAsArray[i].Substring(colStart, colEnd - colStart), out column))
                {
                    int lenIndex = colSeparatorsAsArray[i].IndexOf("LENGTH=");
                    int lenStart = colSeparatorsAsArray[i].IndexOf("=", lenIndex) + 1;
                    // The length stops one character before the end, which drops the closing '>'.
                    int lenEnd = colSeparatorsAsArray[i].Length - 1;
                    int len;
                    if (int.TryParse(colSeparatorsAsArray[i].Substring(lenStart, lenEnd - lenStart), out len))
                    {
                        int numSpaces = maxWidth - len;
                        string spaces = string.Empty;
                        // A text longer than maxWidth gets an empty replacement instead of a
                        // negative pad. This can happen with a header longer than the note column.
                        if (numSpaces > 0)
                        {
                            spaces = "".PadRight(numSpaces);
                        }
                        colSeparators[colSeparatorsAsArray[i]] = spaces;
                    }
                }
            }
        }

        /// <summary>
        /// Replaces every marker in the string with its padding; the order does not matter because
        /// each key is a distinct full marker.
        /// </summary>
        private string ReplaceColumnSeparators(Dictionary<string, string> columnSeparators, string formattedString)
        {
            StringBuilder sb = new StringBuilder(formattedString);
            foreach (KeyValuePair<string, string> kvp in columnSeparators)
            {
                string oldValue = kvp.Key;
                string newValue = kvp.Value;
                sb.Replace(oldValue, newValue);
            }
            return sb.ToString();
        }
        #endregion
    }
}
