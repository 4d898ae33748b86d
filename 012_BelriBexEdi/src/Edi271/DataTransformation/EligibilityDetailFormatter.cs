/*
 * Turns a parsed 271 eligibility response into one plain-text report. FormatOutput first loads
 * code descriptions from the database into the single EdiCodeDescriptions instance the constructor
 * creates. It then calls each private builder in a fixed order: dependent and subscriber entities,
 * subscriber then dependent benefits, and last the acknowledgement, source, receiver and patient
 * validation errors. Every builder makes its own short-lived formatter and hands it that shared
 * descriptions object, so code-to-text lookups in all sections read from what was loaded at the
 * start of the call. Builders given a null part return an empty string, so absent parts simply
 * drop out of the report.
 */
using System;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    ///<summary>
    /// Leveraging from preparsed EDI 271 message.
    /// </summary>
    public class EligibilityDetailFormatter
    {
        /// <summary>
        /// Source of the code description rows; only GetEdiCodeDescriptions queries it.
        /// </summary>
        private Edi271DataAccess mDataAccess;
        /// <summary>
        /// Kept after being handed to mDataAccess in the constructor; no other member in this class
        /// reads it.
        /// </summary>
        private DataAccessInitializer mDbInitializer;
        /// <summary>
        /// Shared lookup filled by GetEdiCodeDescriptions and given to every formatter this class
        /// creates; nothing here clears it between FormatOutput calls, so it lives as long as this
        /// instance.
        /// </summary>
        private EdiCodeDescriptions mEdiCodeDescriptions;

        public EligibilityDetailFormatter(DataAccessInitializer dbInitializer)
        {
            mDataAccess = new Edi271DataAccess();

            mDbInitializer = dbInitializer;
            // The data access object is given the initializer here, before any query runs through
            // it.
            mDataAccess.DataAccessInitializer = mDbInitializer;

            mEdiCodeDescriptions = new EdiCodeDescriptions();
        }

        /// <summary>
        /// Builds the whole report; messageParser itself is dereferenced directly, while each of
        /// its parts may be null and then contributes nothing.
        /// </summary>
        public string FormatOutput(Edi271AsciiToParsedResponse messageParser)
        {
            System.Text.StringBuilder detailText = new System.Text.StringBuilder();
            string fileText = string.Empty;

            // Must run before the builders, because every formatter resolves codes through
            // mEdiCodeDescriptions; the database is queried again on each FormatOutput call.
            GetEdiCodeDescriptions();

            // Entity blocks come first, so the name and address sections head the report before
            // any benefits.
            detailText.Append(BuildPatientDependentOutput(messageParser.Dependent));
            detailText.Append(BuildPatientSubscriberOutput(messageParser.Subscriber));

            // Benefits are listed subscriber first, the reverse of the entity order above.
            detailText.Append(BuildPatientSubscriberEligibilityBenefitsOutput(messageParser.Subscriber));
            detailText.Append(BuildPatientDependentEligibilityBenefitsOutput(messageParser.Dependent));

            // Error sections follow all normal output, each in its own builder with its own null
            // check.
            detailText.Append(BuildInterchangeAcknowledgementError(messageParser.InterchangeAcknowledgement));
            detailText.Append(BuildFunctionalAcknowledgementError(messageParser.FunctionalAcknowledgement));
            detailText.Append(BuildInformationSourceError(messageParser.InformationSource));
            detailText.Append(BuildInformationReceiverError(messageParser.InformationReceiver));
            detailText.Append(BuildPatientSubscriberValidationError(messageParser.Subscriber));
            detailText.Append(BuildPatientDependentValidationError(messageParser.Dependent));
            
            // Trim strips the leading newline each section header starts with and any trailing
            // whitespace, then the result is framed with exactly one leading and two trailing
            // newlines; with every section empty the result is "\n\n\n".
            fileText = "\n" + detailText.ToString().Trim() + "\n\n";

            return fileText;
        }

        #region Private Methods
        
        /// <summary>
        /// Delegates to ErrorOutputFormatter, which returns text only when the interchange
        /// acknowledgement code is "R"; a null acknowledgement gives an empty string.
        /// </summary>
        private string BuildInterchangeAcknowledgementError(InterchangeAcknowledgement acknowledgement)
        {
            string errors = string.Empty;

            if (acknowledgement != null)
            {
                ErrorOutputFormatter formatter = new ErrorOutputFormatter();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                errors = formatter.FormatAcknowledgementError(acknowledgement);
            }

            return errors;
        }

        /// <summary>
        /// A null acknowledgement gives an empty string; otherwise the formatter walks every
        /// transaction with its segment and element notes, then the group trailer.
        /// </summary>
        private string BuildFunctionalAcknowledgementError(FunctionalAcknowledgement acknowledgement)
        {
            string errors = string.Empty;

            if (acknowledgement != null)
            {
                ErrorOutputFormatter formatter = new ErrorOutputFormatter();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                errors = formatter.FormatAcknowledgementError(acknowledgement);
            }

            return errors;
        }

        /// <summary>
        /// Each of the two validations is reported only when its ValidRequest is exactly "Y" or
        /// "N"; any other value, such as an empty string, adds nothing. Level validation is written
        /// before name validation.
        /// </summary>
        private string BuildInformationSourceError(InformationSource source)
        {
            System.Text.StringBuilder errors = new System.Text.StringBuilder();
            ErrorOutputFormatter formatter = new ErrorOutputFormatter();

            formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

            if (source != null)
            {
                if (source.SourceLevelValidation.ValidRequest.Equals("Y") || source.SourceLevelValidation.ValidRequest.Equals("N"))
                {
                    errors.Append(formatter.FormatRequestValidationError(source.SourceLevelValidation));
                }

                if(source.SourceNameValidation.ValidRequest.Equals("Y") || source.SourceNameValidation.ValidRequest.Equals("N"))
                {
                    errors.Append(formatter.FormatRequestValidationError(source.SourceNameValidation));
                }
            }

            return errors.ToString();
        }

        /// <summary>
        /// Same "Y" or "N" rule as the source builder, applied to the single receiver name
        /// validation.
        /// </summary>
        private string BuildInformationReceiverError(InformationReceiver receiver)
        {
            System.Text.StringBuilder errors = new System.Text.StringBuilder();
            ErrorOutputFormatter formatter = new ErrorOutputFormatter();

            formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

            if (receiver != null)
            {
                if (receiver.ReceiverNameValidation.ValidRequest.Equals("Y") || receiver.ReceiverNameValidation.ValidRequest.Equals("N"))
                {
                    errors.Append(formatter.FormatRequestValidationError(receiver.ReceiverNameValidation));
                }
            }

            return errors.ToString();
        }

        /// <summary>
        /// Writes an underlined header and the dependent's own validation error only when
        /// ValidRequest is "Y" or "N", then formats the validation of every eligibility benefit
        /// without that check, so each benefit adds a line even when the header was skipped.
        /// </summary>
        private string BuildPatientDependentValidationError(Dependent dependent)
        {
            System.Text.StringBuilder errors = new System.Text.StringBuilder();
            ErrorOutputFormatter formatter = new ErrorOutputFormatter();

            formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

            if (dependent != null)
            {
                if (dependent.RequestValidation.ValidRequest.Equals("Y") || dependent.RequestValidation.ValidRequest.Equals("N"))
                {
                    string header = "Patient - Dependent [Validation Error]";

                    errors.Append(string.Format("\n{0}\n", header));
                    errors.Append('\u00af', header.Length);
                    errors.Append("\n");
                    
                    errors.Append(formatter.FormatRequestValidationError(dependent.RequestValidation));
                    
                }

                // Runs whether or not the header above was written; EligibilityBenefits has to be
                // non-null here because foreach over null throws.
                foreach (EligibilityBenefit benefit in dependent.EligibilityBenefits)
                {
                    errors.Append(formatter.FormatRequestValidationError(benefit.RequestValidation));
                }
            }

            return errors.ToString();
        }

        /// <summary>
        /// Mirrors BuildPatientDependentValidationError for the subscriber; its header is 39
        /// characters long, so the underline has 39 macrons.
        /// </summary>
        private string BuildPatientSubscriberValidationError(Subscriber subscriber)
        {
            System.Text.StringBuilder errors = new System.Text.StringBuilder();
            ErrorOutputFormatter formatter = new ErrorOutputFormatter();

            formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

            if (subscriber != null)
            {

                if (subscriber.RequestValidation.ValidRequest.Equals("Y") || subscriber.RequestValidation.ValidRequest.Equals("N"))
                {
                    string header = "Patient - Subscriber [Validation Error]";
                    
                    errors.Append(string.Format("\n{0}\n", header));
                    errors.Append('\u00af', header.Length);
                    errors.Append("\n");
                    
                    errors.Append(formatter.FormatRequestValidationError(subscriber.RequestValidation));

                }

                foreach (EligibilityBenefit benefit in subscriber.EligibilityBenefits)
                {
                    errors.Append(formatter.FormatRequestValidationError(benefit.RequestValidation));
                }
            }

            return errors.ToString();
        }

        /// <summary>
        /// Renders the dependent as a titled name, address and telephone block; the Dependent is
        /// passed where a LocationEntity is expected.
        /// </summary>
        private string BuildPatientDependentOutput(Dependent dependent)
        {
            string text = string.Empty;

            if (dependent != null)
            {
                LocationEntityOutputFormatter formatter = new LocationEntityOutputFormatter();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;
                text = formatter.OutputEntityAsText(dependent, "Patient - Dependent");
            }

            return text;
        }

        /// <summary>
        /// Groups the dependent's benefits with EligibilityBenefitsParser and prints five groups in
        /// a fixed order, then prints an entity block for every benefit whose first indexed entry
        /// has EntityIDCode "P3".
        /// </summary>
        private string BuildPatientDependentEligibilityBenefitsOutput(Dependent dependent)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            if (dependent != null)
            {
                GroupedEligibilityBenefits groupedBenefits = null;
                EligibilityBenefitsOutputFormatter formatter = new EligibilityBenefitsOutputFormatter();
                EligibilityBenefitsParser parser = new EligibilityBenefitsParser();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                parser.Benefits = dependent.EligibilityBenefits;
                groupedBenefits = parser.Parse();

                // The formatter reads its groups from this object, so it has to be set before any
                // OutputGroupAsText call.
                formatter.GroupedBenefits = groupedBenefits;

                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.EligibilityStatus));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalCoPayments));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalCoInsurance));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalOutOfPocketMaximums));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalBenefitLimitations));


                LocationEntityOutputFormatter entityFormatter = new LocationEntityOutputFormatter();

                entityFormatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                foreach (EligibilityBenefit item in dependent.EligibilityBenefits)
                {
                    // Benefits without a first entry are skipped; item[0] is what gets printed as
                    // the entity below.
                    if (item[0] != null)
                    {
                        // Only the exact code "P3" is printed for dependents, unlike the
                        // subscriber builder, which prints any non-empty code.
                        if (item[0].EntityIDCode.Equals("P3"))
                        {
                            // The block's title is the entity code's description from code list 17
                            // in the shared lookup.
                            text.Append(entityFormatter.OutputEntityAsText(item[0], GetCodeDescription(17, item[0].EntityIDCode)));
                        }
                    }
                }
            }

            return text.ToString();
        }

        private string BuildPatientSubscriberOutput(Subscriber subscriber)
        {
            string text = string.Empty;

            if (subscriber != null)
            {
                LocationEntityOutputFormatter formatter = new LocationEntityOutputFormatter();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;
                text = formatter.OutputEntityAsText(subscriber, "Patient - Subscriber");
            }

            return text;
        }

        /// <summary>
        /// Same grouping and group order as the dependent builder; it differs only in which entity
        /// codes get a block of their own.
        /// </summary>
        private string BuildPatientSubscriberEligibilityBenefitsOutput(Subscriber subscriber)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            if (subscriber != null)
            {
                GroupedEligibilityBenefits groupedBenefits = null;
                EligibilityBenefitsOutputFormatter formatter = new EligibilityBenefitsOutputFormatter();
                EligibilityBenefitsParser parser = new EligibilityBenefitsParser();

                formatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                parser.Benefits = subscriber.EligibilityBenefits;
                groupedBenefits = parser.Parse();

                formatter.GroupedBenefits = groupedBenefits;

                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.EligibilityStatus));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalCoPayments));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalCoInsurance));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalOutOfPocketMaximums));
                text.Append(formatter.OutputGroupAsText(EligibilityBenefitGroup.MedicalBenefitLimitations));


                LocationEntityOutputFormatter entityFormatter = new LocationEntityOutputFormatter();

                entityFormatter.EdiCodeDescriptions = mEdiCodeDescriptions;

                foreach (EligibilityBenefit item in subscriber.EligibilityBenefits)
                {
                    if (item[0] != null)
                    {
                        // Any non-empty entity code qualifies here, so a benefit whose first entry
                        // carries "P3" or any other code adds a block titled by its list 17
                        // description.
                        if (!item[0].EntityIDCode.Equals(string.Empty))
                        {
                            text.Append(entityFormatter.OutputEntityAsText(item[0], GetCodeDescription(17, item[0].EntityIDCode)));
                        }
                    }
                }
            }

            return text.ToString();
        }

        /// <summary>
        /// Reads every code description row and adds it to mEdiCodeDescriptions keyed by code list
        /// ID and code; a null reader leaves the lookup unchanged.
        /// </summary>
        private void GetEdiCodeDescriptions()
        {
            NullableDataReader edr = mDataAccess.SelectEdiCodeDescriptions();

            if (edr != null)
            {
                try
                {
                    while (edr.Read())
                    {
                        // CodeListID is read as a plain int while Code and Description go through
                        // the nullable getter.
                        int codeListID = edr.GetInt32("CodeListID");
                        string code = edr.GetNullableString("Code");
                        string description = edr.GetNullableString("Description");

                        mEdiCodeDescriptions.AddCodeDescription(codeListID, code, description);
                    }
                }
                finally
                {
                    // Closes the reader even when a read or an add throws; the exception still
                    // propagates to FormatOutput.
                    edr.Close();
                }
            }
        }

        /// <summary>
        /// Thin wrapper over the shared lookup, used for the list 17 entity titles.
        /// </summary>
        private string GetCodeDescription(int listID, string code)
        {
            string description = string.Empty;

            description = mEdiCodeDescriptions.GetCodeDescription(listID, code);

            return description;
        }
        
        #endregion

    }
}
