/*
 * Fills an XML EDI template with field data and then reshapes it from rule results. HandleRequest
 * casts the request, and ReplaceDataTokensWithData serializes the template, swaps each escaped
 * data token for its mapped value as plain text, and reparses the result. It then runs the rules
 * manager with provider, insurance and enrollment inputs for the 270 ID usage rule set.
 * UpdateXmlWithRulesData applies the returned key/value pairs by deleting segments, setting VALUE
 * identifiers by XPath, or collecting REF parts in _dict_REFS, which become new REF segments once
 * every rule has been seen. The rebuilt document replaces the request's template before the base
 * handler is called.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using BelriBex.Common;
using BelriBex.Common.Configuration;
using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;
using BelriBex.Edi.Rules;

namespace BelriBex.Edi.DataTransformation.Xml
{
    public class TokenReplacementHandler : EdiMessageTransformationHandler
    {
        /// <summary>
        /// Set by InitializeHandler on every HandleRequest call and read by the token and rule
        /// steps, so those steps only work after initialization.
        /// </summary>
        private EdiXmlTransformationRequest _transformationRequest;

        public override void HandleRequest(IEdiMessageTransformationRequest request)
        {
            // The cast throws InvalidCastException for any request that is not an
            // EdiXmlTransformationRequest, before the template is touched.
            InitializeHandler(request);

            System.Xml.XmlDocument tokenReplacedXMLDoc = ReplaceDataTokensWithData(_transformationRequest.FieldMappings, _transformationRequest.TokenTemplate);

            // The template is swapped for the rebuilt document before the base call, so whatever
            // the base handler does sees the replaced tokens and rule edits.
            _transformationRequest.TokenTemplate.XmlTemplate = tokenReplacedXMLDoc;
            base.HandleRequest(request);
        }

        private void InitializeHandler(IEdiMessageTransformationRequest request)
        {
            _transformationRequest = (EdiXmlTransformationRequest)request;
        }

        /// <summary>
        /// Returns a new document and only reads the template's own XmlDocument; HandleRequest is
        /// what stores the result back on the request.
        /// </summary>
        private System.Xml.XmlDocument ReplaceDataTokensWithData(EdiMessageTemplateFieldMappings fieldMappings, EdiMessageXmlTemplate xmlTokenTemplate)
        {
            if (ApplicationSettings.appSettings().LogEvents)
            {
                BelriBexLogging.WriteEventLogFile("Replacing Tokens with Data.");
            }
            if (ApplicationSettings.appSettings().LogMessages)
            {
                BelriBexLogging.WriteMessageLogFile("xmlTemplate we are changing: ");
                BelriBexLogging.WriteMessageLogFile(xmlTokenTemplate.XmlTemplate.OuterXml.ToString());
            }
            // Create a string builder that will hold the template xml
            System.Text.StringBuilder xmlTemplateWithTokensReplacedStringBldr = new System.Text.StringBuilder(xmlTokenTemplate.XmlTemplate.CreateNavigator().OuterXml);

            foreach (EdiMessageTemplateFieldMap fieldMapping in fieldMappings)
            {
                // Replacement works on the serialized text, so the token is matched in its escaped
                // form; every occurrence of a token is replaced, and a mapping whose token never
                // occurs changes nothing. Values pass through ReplaceInvalidXmlValueCharacters
                // first because they are spliced into raw markup.
                xmlTemplateWithTokensReplacedStringBldr.Replace("&lt;DataToken:" + fieldMapping.TemplateField + "&gt;", ReplaceInvalidXmlValueCharacters(fieldMapping.FieldValue));
            }

            // Load updated xml template document into an xml document
            System.Xml.XmlDocument xmlTemplateWithTokensReplaced = new System.Xml.XmlDocument();
            // Parsing the edited text throws XmlException if a substituted value has left it
            // malformed, which ends the whole request.
            xmlTemplateWithTokensReplaced.Load(new System.IO.StringReader(xmlTemplateWithTokensReplacedStringBldr.ToString()));
            // Serialized again so that the logged text matches the parsed document.
            xmlTemplateWithTokensReplacedStringBldr = new StringBuilder(xmlTemplateWithTokensReplaced.CreateNavigator().OuterXml);

            if (ApplicationSettings.appSettings().LogMessages)
            {
                BelriBexLogging.WriteMessageLogFile("xml with tokens replaced: ");
                BelriBexLogging.WriteMessageLogFile(xmlTemplateWithTokensReplacedStringBldr.ToString());
            }

            // A fresh document is loaded from that text; this instance is the one the rule steps
            // edit and return.
            xmlTemplateWithTokensReplaced = new System.Xml.XmlDocument();
            xmlTemplateWithTokensReplaced.Load(new System.IO.StringReader(xmlTemplateWithTokensReplacedStringBldr.ToString()));

            #region RULE PROCESSING

            // Stays null when the rules report an error; UpdateXmlWithRulesData treats null as an
            // empty result set.
            Dictionary<string, string> ruleMap = null;

            //Setup Rule Inputs

            RuleInputData input = new RuleInputData();
            input.Provider = _transformationRequest.ProviderCode;
            input.Insurance = _transformationRequest.InsuranceCode;
            input.InsuranceCategory = _transformationRequest.InsuranceCategory;
            // Transaction type and rule set name are fixed, so this handler always evaluates the
            // same rule set.
            input.TransactionType = "270";
            input.ApplicationID = BelriBexInitializer.GetInitializer().ApplicationID;
            input.RulesToExecute = "EDIRules_270_ID_Usage";
            // Any value other than exactly "N" counts as required, so "n" or an empty value yields
            // true.
            input.IsPayerEligibilityEnrollmentPasswordRequired = (fieldMappings["IsPayerEligibilityEnrollmentPasswordRequired"].FieldValue == "N" ? false : true);
            input.IsPayerEligibilityEnrollmentUserNameRequired = (fieldMappings["IsPayerEligibilityEnrollmentUserNameRequired"].FieldValue == "N" ? false : true);
            // The user ID mapping feeds the UserName input.
            input.ProviderEligibilityEnrollmentUserName = fieldMappings["ProviderEligibilityEnrollmentUserID"].FieldValue;
            input.ProviderEligibilityEnrollmentPassword = fieldMappings["ProviderEligibilityEnrollmentPassword"].FieldValue;

            if (ApplicationSettings.appSettings().LogMessages)
            {
                // The password is logged only as asterisks, or as an empty string when none is
                // set, so its text never reaches the message log.
                BelriBexLogging.WriteMessageLogFile(Environment.NewLine +
                                                        "input.Provider:                                     " + input.Provider + Environment.NewLine +
                                                        "input.TransactionType:                              " + input.TransactionType + Environment.NewLine +
                                                        "input.ApplicationID:                                " + input.ApplicationID + Environment.NewLine +
                                                        "input.RulesToExecute:                               " + input.RulesToExecute + Environment.NewLine +
                                                        "input.Insurance:                                    " + input.Insurance + Environment.NewLine +
                                                        "input.InsuranceCategory:                            " + input.InsuranceCategory + Environment.NewLine +
                                                        "input.IsPayerEligibilityEnrollmentPasswordRequired: " + input.IsPayerEligibilityEnrollmentPasswordRequired + Environment.NewLine +
                                                        "input.IsPayerEligibilityEnrollmentUserNameRequired: " + input.IsPayerEligibilityEnrollmentUserNameRequired + Environment.NewLine +
                                                        "input.ProviderEligibilityEnrollmentUserName:        " + input.ProviderEligibilityEnrollmentUserName + Environment.NewLine +
                                                        "input.ProviderEligibilityEnrollmentPassword:        " + (String.IsNullOrEmpty(input.ProviderEligibilityEnrollmentPassword) ? String.Empty : "********") + Environment.NewLine);
            }

            //Execute Rule
            RulesManager rules = new RulesManager();
            rules.Initializer = input;
            // ProcessRules fills RuleErrorCode, RuleErrorMessage and
            // ProcessedRuleResultsDictionary, which are read next.
            rules.ProcessRules();

            // A non-negative code counts as success. A negative one is logged and the run
            // continues with no rule map, so the template still goes through
            // UpdateXmlWithRulesData and its REF post-processing.
            if (rules.RuleErrorCode >= 0)
            {
                // Get the Rule Map
                ruleMap = rules.ProcessedRuleResultsDictionary;

                if (ApplicationSettings.appSettings().LogMessages)
                {
                    if (ruleMap != null)
                    {
                        foreach (KeyValuePair<string, string> rule in ruleMap)
                        {
                            BelriBexLogging.WriteMessageLogFile("Rule Key: " + rule.Key + " Rule.Value: " + rule.Value);
                        }
                    }
                }
            }
            else
            {
                BelriBexLogging.WriteErrorLogFile("Error replacing tokens in template: " + rules.RuleErrorMessage +". Error code: "+rules.RuleErrorCode);
            }


            // Runs even after a rule error, so REF entries already held in _dict_REFS are still
            // appended.
            xmlTemplateWithTokensReplaced = UpdateXmlWithRulesData(xmlTemplateWithTokensReplaced, ruleMap);

 
#endregion

            if (ApplicationSettings.appSettings().LogEvents)
            {
                BelriBexLogging.WriteEventLogFile("Finished Replacing Tokens with Data.");
            }
            if (ApplicationSettings.appSettings().LogMessages)
            {
                BelriBexLogging.WriteMessageLogFile("xml template after replacement: ");
                BelriBexLogging.WriteMessageLogFile(xmlTemplateWithTokensReplaced.InnerXml);
            }

            return xmlTemplateWithTokensReplaced;
        }
  
        /// <summary>
        /// Each rule is tested in order: a value starting with DELETE_SEGMENT removes segments;
        /// otherwise a key containing _REF is buffered; otherwise the key becomes an XPath whose
        /// VALUE node receives the rule value. Because the value test comes first, a _REF key whose
        /// value is DELETE_SEGMENT deletes rather than buffers.
        /// </summary>
        private System.Xml.XmlDocument UpdateXmlWithRulesData(System.Xml.XmlDocument xmlTemplateWithTokensReplaced, Dictionary<string, string> ruleResults)
        {
            System.Xml.XmlNode xmlNode;

            if (ruleResults == null) ruleResults = new Dictionary<string, string>();

            foreach (KeyValuePair<string, string> rule in ruleResults)
            {
                string ruleValue = rule.Value;
                if (ruleValue == null) ruleValue = String.Empty;

                #region RULES

                // A null value has been turned into an empty string, so it never matches
                // DELETE_SEGMENT.
                if (ruleValue.StartsWith("DELETE_SEGMENT"))
                {
                    // Example: key L1_NM1 with value DELETE_SEGMENT removes every NM1 segment
                    // directly under any L1 loop; the key needs at least two underscore-separated
                    // parts.
                    string[] keyParts = rule.Key.Split('_');
                    string Loop = keyParts[0];
                    string Segment = keyParts[1];

                    xmlTemplateWithTokensReplaced = Rules_RemoveSegments(xmlTemplateWithTokensReplaced, Loop, Segment);
                }
                else if (rule.Key.Contains("_REF"))
                {
                    Rules_Add_REF_Result(rule.Key, ruleValue);
                }
                else
                {
                    string sXPath = GetXPath(rule.Key);

                    if (sXPath.Length > 0)
                    {
                        // SelectSingleNode takes only the first match in document order, so in a
                        // repeated loop only its first occurrence is updated.
                        xmlNode = xmlTemplateWithTokensReplaced.SelectSingleNode(sXPath);
                        if (xmlNode != null) //handles loops where the criteria are not there and the loop does not exist
                        {
                            // A VALUE's data lives in its MessageIdentifier attribute, which is
                            // why the rule value is written there rather than into element text.
                            xmlNode.Attributes["MessageIdentifier"].Value = rule.Value;
                        }
                    }
                }


                #endregion
            }

            #region post processing of rules that require final processing

            // Runs after every rule has been read, because a REF segment needs its qualifier,
            // value and description, which can come from three separate rules.
            foreach (KeyValuePair<string, string[]> rule in _dict_REFS)
            {
                string[] keyParts = rule.Key.Split('_');
                string Loop = keyParts[0];
                // The loop name is the part before the first underscore of the grouped key, so
                // L1_A gives //LOOP[@MessageIdentifier='L1'].
                string xpath = String.Format("//LOOP[@MessageIdentifier='{0}']", Loop);

                XmlNode oNode = xmlTemplateWithTokensReplaced.SelectSingleNode(xpath);
                System.Xml.XmlDocumentFragment xFrag = xmlTemplateWithTokensReplaced.CreateDocumentFragment();
                // InnerXml parses the generated markup into the fragment; appending it moves the
                // fragment's nodes under the loop.
                xFrag.InnerXml = GetXMLTemplate_REF(rule.Value[0], rule.Value[1], rule.Value[2]);
                // Each REF segment goes at the end of the first matching loop. If that loop is
                // missing, the segment is skipped.
                if (oNode != null) oNode.AppendChild(xFrag);
            }

            #endregion

            return xmlTemplateWithTokensReplaced;
        }


        private string GetXPath(string key)
        {
            string[] aKeyParts = key.Split('_');
            if (aKeyParts.Length > 0)
            {
                string sLoop = aKeyParts[0];
                string sSegment = aKeyParts[1];
                string sElement = aKeyParts[1] + aKeyParts[2];
                string sXPath = String.Format("//LOOP[@MessageIdentifier='{0}']/SEGMENT[@MessageIdentifier='{1}']/ELEMENT[@MessageIdentifier='{2}']/VALUE", sLoop, sSegment, sElement);
                return sXPath;
            }
            else return String.Empty;
        }
       
        #region Rules

        /// <summary>
        /// Maps loop name plus attribute key to the three REF values (qualifier, reference,
        /// description) as they arrive from separate rules. Rules_Add_REF_Result fills it, and
        /// UpdateXmlWithRulesData consumes it. Entries are never removed in this class.
        /// </summary>
        private Dictionary<string, string[]> _dict_REFS = new Dictionary<string, string[]>();

        /// <summary>
        /// Expects keys of the form loop_segment_element|attrKey, where element is 1 to 3. Example:
        /// L1_REF_2|A stores the value in slot 1 under L1_A, and later L1_REF_1|A and L1_REF_3|A
        /// fill slots 0 and 2 of the same array. A second rule for the same slot overwrites the
        /// first, and element numbers outside 1 to 3 throw IndexOutOfRangeException.
        /// </summary>
        private void Rules_Add_REF_Result(string sKey, string sValue)
        {
            string[] aKeyParts = sKey.Split('_');
            string sLoop = aKeyParts[0];
            string sSegment = aKeyParts[1];
            string sAttributes = aKeyParts[2];
            string[] aAllAttributes = sAttributes.Split('|');

            string sDataElement = aAllAttributes[0];
            string sAttrKey = aAllAttributes[1];

            int iElement = Convert.ToInt32(sDataElement) - 1;
            string sKeyNew = sLoop + "_" + sAttrKey;


            if (_dict_REFS.ContainsKey(sKeyNew))
            {
                _dict_REFS[sKeyNew][iElement] = sValue;
            }
            else
            {
                string[] sAllAttrValues = new string[3];
                sAllAttrValues[iElement] = sValue;
                _dict_REFS.Add(sKeyNew, sAllAttrValues);
            }

        }

        /// <summary>
        /// Removes every matching segment under every matching loop, not just the first, and
        /// returns the same document it was given.
        /// </summary>
        private System.Xml.XmlDocument Rules_RemoveSegments(System.Xml.XmlDocument xml, string sLoop, string sSegmentType)
        {
            string xpath = String.Format("//LOOP[@MessageIdentifier='{0}']/SEGMENT[@MessageIdentifier='{1}']", sLoop, sSegmentType);
            System.Xml.XmlNodeList oNodes = xml.SelectNodes(xpath);
            foreach (XmlNode oNode in oNodes)
            {
                oNode.ParentNode.RemoveChild(oNode);
            }
            return xml;
        }


        /// <summary>
        /// Arguments are escaped before they are inserted into attribute values.
        /// </summary>
        private string GetXMLTemplate_REF(string sQualifier, string sValue, string sDesc)
        {
            // The markup is a fixed REF segment with REF01, REF02 and REF03 elements; only the
            // three VALUE MessageIdentifier attributes vary. A slot that was never filled is null,
            // SecurityElement.Escape returns null for it, and AppendFormat writes that as an empty
            // attribute value.
            StringBuilder sbXML = new StringBuilder();
            sbXML.AppendLine("<SEGMENT ImageIndex=\"6\" ItemID=\"287\" Name=\"Information Receiver Additional Identification\" MessageIdentifier=\"REF\" Suppress=\"-1\">");

            sbXML.AppendLine("<ELEMENT ImageIndex=\"10\" ItemID=\"288\" Name=\"Reference Identification Qualifier\" MessageIdentifier=\"REF01\" MinLength=\"2/0\" MaxLength=\"3\" Required=\"-1\" DefaultMessageValue=\"289\" MessageValue=\"289\" DefaultRequired=\"-1\" DefaultMinLength=\"2/0\" DefaultMaxLength=\"3\">");
            sbXML.AppendFormat("<VALUE ImageIndex=\"2\" ItemID=\"289\" Name=\"Federal Taxpayer's Identification Number\" MessageIdentifier=\"{0}\" />", System.Security.SecurityElement.Escape(sQualifier));
            sbXML.AppendLine("");
            sbXML.AppendLine("</ELEMENT>");

            sbXML.AppendLine("<ELEMENT ImageIndex=\"10\" ItemID=\"290\" Name=\"Reference Identification\" MessageIdentifier=\"REF02\" MinLength=\"1/0\" MaxLength=\"30\" Required=\"-1\" DefaultMessageValue=\"291\" MessageValue=\"291\" DefaultRequired=\"-1\" DefaultMinLength=\"1/0\" DefaultMaxLength=\"30\">");
            sbXML.AppendFormat("<VALUE ImageIndex=\"2\" ItemID=\"291\" Name=\"\" MessageIdentifier=\"{0}\" />", System.Security.SecurityElement.Escape(sValue));
            sbXML.AppendLine("</ELEMENT>");

            sbXML.AppendLine("");
            sbXML.AppendLine("<ELEMENT ImageIndex=\"10\" ItemID=\"292\" Name=\"Description\" MessageIdentifier=\"REF03\" MinLength=\"1/0\" MaxLength=\"80\" DefaultMessageValue=\"293\" MessageValue=\"293\" DefaultMinLength=\"1/0\" DefaultMaxLength=\"80\">");
            sbXML.AppendFormat("<VALUE ImageIndex=\"2\" ItemID=\"293\" Name=\"\" MessageIdentifier=\"{0}\" />", System.Security.SecurityElement.Escape(sDesc));
            sbXML.AppendLine("</ELEMENT>");
            sbXML.AppendLine("</SEGMENT>");

            return sbXML.ToString();
        }

    #endregion


    }
}
