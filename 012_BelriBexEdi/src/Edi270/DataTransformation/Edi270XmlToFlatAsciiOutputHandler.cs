/*
 * Walks an XML template of LOOP, SEGMENT, ELEMENT and VALUE nodes depth-first and writes flat
 * segment text. Each kept SEGMENT becomes its MessageIdentifier, then '*'-separated element
 * values, then a '~' terminator. HandleRequest casts the request, builds an XPath navigator over
 * the template and starts the walk. ProcessNode dispatches each node by name: Prepare methods
 * reset per-segment state, and Generate methods append text to a shared segment buffer.
 * FinishSegment decides whether the buffered segment is kept, puts the transaction segment count
 * into SE and appends the segment to the output that ToString returns. Nodes whose Qualifier
 * compares unequal are skipped, and blank required values are collected as error text.
 */
using System;
using System.Collections.Generic;
using System.Text;
using BelriBex.Edi;
using BelriBex.Edi.DataTransformation;
using BelriBex.Edi.DataTransformation.Xml;


namespace BelriBex.Edi.Edi270.DataTransformation
{
    /// <summary>
    /// Converts an EDI 270 XML template into flat ASCII segment output.
    /// </summary>
    public class Edi270XmlToFlatAsciiOutputHandler : EdiMessageTransformationHandler 
    {
        /// <summary>
        /// Set on each HandleRequest from the cast incoming request.
        /// </summary>
        private EdiXmlTransformationRequest request;
        /// <summary>
        /// ProcessXmlDocument moves this navigator once onto the template's first child; the rest
        /// of the walk uses the child navigators from SelectChildren.
        /// </summary>
        private System.Xml.XPath.XPathNavigator docNavigator;
        private const string loopNode = "LOOP";
        private const string segmentNode = "SEGMENT";
        private const string elementNode = "ELEMENT";
        private const string valueNode = "VALUE";

        /// <summary>
        /// Set once in the constructor; when trailing empty elements are stripped, only the first
        /// character of ElementSeparator is used.
        /// </summary>
        private readonly string SegmentTerminator, ElementSeparator, DetailDataSeparator, DetailDataListSeparator;
        private readonly string NameAttribute, MessageIdentifierAttribute, MessageValueAttribute,
                                SuppressAttribute, RequiredAttribute, QualifierAttribute, ItemIDAttribute;

        public Edi270XmlToFlatAsciiOutputHandler()
        {
            this.SegmentTerminator = "~";
            this.ElementSeparator = "*";
            this.DetailDataSeparator = "|";
            this.DetailDataListSeparator = DetailDataSeparator + DetailDataSeparator;

            this.MessageIdentifierAttribute = "MessageIdentifier";
            this.MessageValueAttribute = "MessageValue";
            this.SuppressAttribute = "Suppress";
            this.RequiredAttribute = "Required";
            this.QualifierAttribute = "Qualifier";
            this.NameAttribute = "Name";
            this.ItemIDAttribute = "ItemID";
        }

        private StringBuilder _EdiMessageOutput;
        /// <summary>
        /// Buffer for the segment being built; FinishSegment clears it after every segment, whether
        /// the segment was kept or not.
        /// </summary>
        private StringBuilder _SegmentData = new StringBuilder(string.Empty);
        private string _SegmentIdentifier = string.Empty;
        private bool _segmentElementIsRequired;
        /// <summary>
        /// Per-segment flags reset in PrepareSegment: forced suppression, whether any value was
        /// blank, and whether the segment is still optional. IncludeSegmentInRecord combines them.
        /// </summary>
        private bool _segmentSuppressForced = false;
        private bool _segmentIncomplete = false;
        private bool _segmentSuppress;
        private string _elementDescription;
        /// <summary>
        /// True from PrepareSegment until the segment is written, so a flush triggered by a LOOP
        /// start only acts on a segment that is still pending.
        /// </summary>
        private bool _processingSegment = false;
        /// <summary>
        /// Segments written since the last ST or SE; used to fill the &lt;TSC&gt; placeholder in
        /// SE.
        /// </summary>
        private int _SegmentCount = 0;
        private string _LoopIdentifier = string.Empty;
        /// <summary>
        /// Accumulated output; InitializeHandler does not clear it, so repeated HandleRequest calls
        /// on one instance append to it.
        /// </summary>
        private StringBuilder _edi270Output = new StringBuilder(string.Empty);
        /// <summary>
        /// Error messages joined by newlines through UpdateErrorInfo.
        /// </summary>
        private StringBuilder _errorText = new StringBuilder(string.Empty);
        private readonly string TransactionSetHeader = "ST";
        private readonly string TransactionSetFooter = "SE";



        #region Handle Request
        public override void HandleRequest(IEdiMessageTransformationRequest request)
        {
            // Initialization must come first, because GenerateOutput reads the navigator and
            // request set here.
            InitializeHandler(request);
            GenerateOutput();

            base.HandleRequest(request);


        }

        private void InitializeHandler(IEdiMessageTransformationRequest request)
        {
            // Throws InvalidCastException if the request is not an EdiXmlTransformationRequest.
            this.request = (EdiXmlTransformationRequest)request;
            this.docNavigator = this.request.TokenTemplate.XmlTemplate.CreateNavigator();
            this._EdiMessageOutput = new StringBuilder(string.Empty);
        }

        private void GenerateOutput()
        {
            ProcessXmlDocument();
        }

        private void ProcessXmlDocument()
        {

            // Move to the outer (LOOP) or parent Node.
            if (this.docNavigator.MoveToFirstChild())
            {
                // MoveToFirstChild moves docNavigator itself, so the walk starts at the children
                // of that top node; the top node's own name and Qualifier are never examined.
                ProcessChildrenNodes(this.docNavigator);
            }
        }

        private void ProcessChildrenNodes(System.Xml.XPath.XPathNavigator node)
        {
            if (node.HasChildren)
            {
                System.Xml.XPath.XPathNodeIterator navIterator;
                // All includes text and comment nodes; their names match no case in ProcessNode,
                // so they produce no output.
                navIterator = node.SelectChildren(System.Xml.XPath.XPathNodeType.All);
                foreach (System.Xml.XPath.XPathNavigator childNode in navIterator)
                {
                    ProcessNode(childNode);
                }
            }
        }

        private void ProcessNode(System.Xml.XPath.XPathNavigator node)
        {
            // Determine if the node is to be Processed.
            if (ShouldProcessTheNode(node))
            {

                // Unknown names are ignored together with their whole subtree.
                switch (node.Name)
                {
                    case loopNode:
                        ProcessLoopNode(node);
                        break;

                    case segmentNode:
                        ProcessSegmentNode(node);
                        break;

                    case elementNode:
                        ProcessElementNode(node);
                        break;

                    case valueNode:
                        ProcessValueNode(node);
                        break;

                    default:
                        break;
                }
            }
            else
            {
                // A skipped VALUE is replaced by the first sibling whose qualifier passes, so the
                // element can still get a value. Any other skipped node drops its whole subtree.
                switch (node.Name)
                {
                    case valueNode:
                        GenerateValue(node, Common.ProcessValueNodeType.RulesOnly);
                        break;
                    default:
                        break;
                }
            }
        }
        #endregion

        #region Process Sections
        private void ProcessLoopNode(System.Xml.XPath.XPathNavigator node)
        {
            // Preparing the loop flushes any pending segment before the loop's children run.
            PrepareLoop(node);
            GenerateLoop(node);
        }

        private void ProcessSegmentNode(System.Xml.XPath.XPathNavigator node)
        {
            PrepareSegment(node);
            GenerateSegment(node);

        }

        private void ProcessElementNode(System.Xml.XPath.XPathNavigator node)
        {
            PrepareElement(node);
            GenerateElement(node);
        }

        private void ProcessValueNode(System.Xml.XPath.XPathNavigator node)
        {
            GenerateValue(node);
        }
        #endregion

        #region Section Preparednes and rule preprocessing
        private void PrepareLoop(System.Xml.XPath.XPathNavigator node)
        {
            // The loop identifier is stored, but the flush below uses the previous segment's
            // identifier.
            this._LoopIdentifier = GetAttribute(node, MessageIdentifierAttribute);
            FinishSegment(this._SegmentIdentifier);
        }

        private void PrepareSegment(System.Xml.XPath.XPathNavigator node)
        {
            this._SegmentIdentifier = GetAttribute(node, MessageIdentifierAttribute);
            // A missing or unrecognized Suppress value reads as false.
            this._segmentSuppressForced = GetBooleanAttribute(node, SuppressAttribute);

            // A segment starts as suppressed-if-incomplete; CheckForRequiredElement clears
            // _segmentSuppress once a required element is seen.
            this._segmentSuppress = true;
            this._segmentIncomplete = false;
            this._segmentElementIsRequired = false;
            this._processingSegment = true;
        }

        private void PrepareElement(System.Xml.XPath.XPathNavigator node)
        {
            bool elementIsRequired;

            elementIsRequired = GetBooleanAttribute(node, RequiredAttribute);
            // Built as "MessageIdentifier - Name"; used only in the missing-value error message.
            this._elementDescription = GetAttribute(node, MessageIdentifierAttribute) + " - " + GetAttribute(node, NameAttribute);

            CheckForRequiredElement(elementIsRequired);
        }
        #endregion

        #region Section Generation
        private void GenerateLoop(System.Xml.XPath.XPathNavigator node)
        {
            ProcessChildrenNodes(node);
        }

        private void GenerateSegment(System.Xml.XPath.XPathNavigator node)
        {
            // The identifier opens the buffer, and each element then appends '*' plus its value,
            // giving for example NM1*IL*1 before FinishSegment adds '~'.
            this._SegmentData.Append(this._SegmentIdentifier);
            ProcessChildrenNodes(node);
            FinishSegment(this._SegmentIdentifier);
        }

        private void IncrementSegmentCount( string segmentIdentifier )
        {
            // Both ST and SE take the reset branch; only SE writes the count first.
            bool isValidStartSegment = segmentIdentifier.Equals(this.TransactionSetHeader) || segmentIdentifier.Equals(this.TransactionSetFooter);
            bool isEndSegment = segmentIdentifier.Equals(this.TransactionSetFooter);

            if (isValidStartSegment)
            {
                if (isEndSegment)
                {
                    // The +2 counts ST and SE themselves. For ST, BHT, HL, SE the count is 0 after
                    // ST and 2 after HL, so SE writes 4 in place of <TSC>.
                    this._SegmentCount = this._SegmentCount + 2;
                    // This runs before the terminator is appended and before the segment is copied
                    // to output, so the placeholder must be among the SE segment's own values.
                    this._SegmentData.Replace("<TSC>", this._SegmentCount.ToString());
                }
                // Reset so counting restarts after ST; segments written before ST are counted but
                // the total is dropped here.
                this._SegmentCount = 0;
            }
            else
            {
                this._SegmentCount++;
            }
        }


        private void FinishSegment(string segmentIdentifier)
        {
            if (this._processingSegment)
            {
                if (IncludeSegmentInRecord())
                {
                    // Only kept segments are counted, so suppressed segments do not change the SE
                    // count.
                    IncrementSegmentCount(segmentIdentifier);
                    // Trailing '*' left by elements that produced no value are stripped. Empty
                    // elements in the middle keep their separators as positional placeholders.
                    RemoveTrailingEmptyElementsFromSegment();
                    this._SegmentData.Append(this.SegmentTerminator);
                    AddSegmentTo270Record();
                    this._processingSegment = false;
                }
            }
            ClearSegmentData();
        }
        #endregion

        #region Element Write
        private bool IncludeSegmentInRecord()
        {
            bool includeSegment = false;

            // A segment is kept when a required element was seen or every value was non-blank, and
            // never when Suppress is set. For example, a segment with no required elements and one
            // blank value is dropped, while one with a required element and a blank value is kept
            // and logs an error.
            if (this._segmentSuppress == false || this._segmentIncomplete == false)
            {
                if (this._segmentSuppressForced == false)
                {
                    includeSegment = true;
                }
            }
            return includeSegment;

        }

        private void ClearSegmentData()
        {
            this._SegmentData.Remove(0, this._SegmentData.Length);
        }


        private void AddSegmentTo270Record()
        {
            this._edi270Output.Append(this._SegmentData);
        }

        private void CheckForRequiredElement(bool elementIsRequired)
        {

            // The flag is sticky within a segment: once any element is required, it stays set
            // until PrepareSegment, so blank values in later optional elements of that segment are
            // reported too.
            if (this._segmentElementIsRequired == false && elementIsRequired == true)
            {
                this._segmentElementIsRequired = elementIsRequired;
            }

            if (this._segmentElementIsRequired == true)
            {
                this._segmentSuppress = false;
            }
        }

        private void CheckForIncompleteSegment(string valueID, string value)
        {

            // Whitespace-only values count as blank, but GenerateValue still appends them
            // unchanged.
            if (value.Trim().Equals(string.Empty))
            {
                this._segmentIncomplete = true;
                if (this._segmentElementIsRequired == true)
                {
                    UpdateErrorInfo("Required Element [" + this._elementDescription + "] - ValueID [" + valueID + "] has no value.");
                }
            }
        }


        /// <summary>
        /// The separator is written before the value lookup, so an element with no MessageValue, or
        /// no matching child, still occupies its position. The ItemID match picks one child, e.g.
        /// MessageValue 2 selects the child with ItemID='2'.
        /// </summary>
        private void GenerateElement(System.Xml.XPath.XPathNavigator node)
        {
            string messageValue;
            System.Xml.XPath.XPathNavigator childNode;

            // Append the Element Separator
            this._SegmentData.Append(this.ElementSeparator);

            // Get Message Value  
            messageValue = GetAttribute(node, MessageValueAttribute);

            // Only process if the Message Value is not Empty
            if (!messageValue.Equals(string.Empty))
            {
                // Get Node with the ItemID = MessageValue
                childNode = node.SelectSingleNode("./*[@ItemID='" + messageValue + "']");

                if (childNode != null)
                {
                    // Routed through ProcessNode so the chosen child's Qualifier is honored, with
                    // the sibling fallback if that check fails.
                    ProcessNode(childNode);
                }
            }

        }

        /// <summary>
        /// Fallback for a VALUE whose qualifier failed. It scans the parent's children in document
        /// order, of any node type, and emits only the first whose qualifier passes, then stops.
        /// The failed node fails the same check again and is passed over; if no child passes,
        /// nothing is appended.
        /// </summary>
        private void GenerateValue(System.Xml.XPath.XPathNavigator node, Common.ProcessValueNodeType valueNodeType)
        {
            switch (valueNodeType)
            {
                case Common.ProcessValueNodeType.RulesOnly:
                    System.Xml.XPath.XPathNavigator parentNode;
                    System.Xml.XPath.XPathNodeIterator navIterator;

                    parentNode = node.SelectSingleNode("..");
                    if (parentNode.HasChildren)
                    {

                        navIterator = parentNode.SelectChildren(System.Xml.XPath.XPathNodeType.All);
                        foreach (System.Xml.XPath.XPathNavigator childNode in navIterator)
                        {
                            if (ShouldProcessTheNode(childNode))
                            {
                                GenerateValue(childNode);
                                break;
                            }
                        }
                    }


                    break;


                default:
                    break;

            }

        }

        private void GenerateValue(System.Xml.XPath.XPathNavigator node)
        {
            // The output text comes from MessageIdentifier; ItemID only labels the error message.
            string value = GetAttribute(node, MessageIdentifierAttribute);
            string valueId = GetAttribute(node, ItemIDAttribute);
            CheckForIncompleteSegment(valueId, value);
            this._SegmentData.Append(value);
        }

        #endregion


        #region node Qualifiers
        private bool ShouldProcessTheNode(System.Xml.XPath.XPathNavigator node)
        {
            bool shouldProcess = true;

            // Get node qualifier
            string qualifier = GetAttribute(node, QualifierAttribute).Trim();

            // Determine if the node qualifier is valid
            if (IsNodeQualifierValid(qualifier) == false)
            {
                shouldProcess = false;
            }
            return shouldProcess;
        }



        /// <summary>
        /// An empty qualifier, or one without '=', is valid. Otherwise the trimmed text on each
        /// side of the first '=' must match exactly and case-sensitively: 'A = A' passes and 'A=B'
        /// fails. Text after a second '=' is ignored.
        /// </summary>
        private bool IsNodeQualifierValid(string qualifier)
        {
            bool isValid = true;

            if (qualifier.Equals(string.Empty) == false)
            {
                char[] delimiter = new char[] { '=' };
                string[] qualifierItems = new string[2];

                qualifierItems = qualifier.Split(delimiter);

                if (qualifierItems.Length > 1)
                {
                    string left, right;

                    left = qualifierItems[0].Trim();
                    right = qualifierItems[1].Trim();

                    if (!left.Equals(right))
                    {
                        isValid = false;
                    }
                }
            }
            return isValid;
        }
        #endregion

        #region Character Manipulation
        private void RemoveTrailingEmptyElementsFromSegment()
        {
            char c = this.ElementSeparator.ToCharArray()[0];

            // Example: 'NM1*IL*1***' becomes 'NM1*IL*1'; the length check stops the loop on an
            // empty buffer.
            while (this._SegmentData.Length > 0 && this._SegmentData[this._SegmentData.Length - 1].Equals(c))
            {
                this._SegmentData.Remove(this._SegmentData.Length -1, 1);
            }
        }
        #endregion

        #region Retrieve Attributes
        private string GetAttribute(System.Xml.XPath.XPathNavigator node, string attribute)
        {
            string value;

            // XPathNavigator.GetAttribute returns an empty string for an absent attribute, so
            // callers receive an empty string rather than null.
            value = node.GetAttribute(attribute, string.Empty);
            return CleanAttributeValue(value);
        }

        /// <summary>
        /// Replaces only the first &lt;ASCIIVALUEFORHEX:n&gt; token, reading n as a decimal integer
        /// and substituting that character code, so 'A&lt;ASCIIVALUEFORHEX:58&gt;B' becomes 'A:B'.
        /// If n does not parse, the value is returned unchanged.
        /// </summary>
        private string CleanAttributeValue(string rawValue)
        {
            int asciiValue;
            string cleanValue = rawValue;

            if (rawValue.Contains("<ASCIIVALUEFORHEX:"))
            {
                int i = rawValue.IndexOf("<ASCIIVALUEFORHEX:");
                int x = rawValue.IndexOf(":", i) + 1;
                int y = rawValue.IndexOf(">", x);
                string substring = rawValue.Substring(x, y - x);

                if (int.TryParse(substring, out asciiValue))
                {
                    char c = (char)asciiValue;

                    cleanValue = cleanValue.Substring(0, i) + c + cleanValue.Substring(y + 1);
                }
                
            }

            return cleanValue;
        }

        private bool GetBooleanAttribute(System.Xml.XPath.XPathNavigator node, string attribute)
        {
            bool value = false;
            // Compared case-insensitively: 'true', 'y' and '-1' map to true, and anything else,
            // including an absent attribute, is false.
            string attributeValue = GetAttribute(node, attribute).ToLower();

            switch (attributeValue)
            {
                case "true":
                case "y":
                case "-1":
                    value = true;
                    break;

                case "false":
                case "n":
                case "0":
                    value = false;
                    break;
            }
            return value;

        }
        #endregion

        #region Update Error and Transaction Final
        private void UpdateErrorInfo(string errorInfo)
        {
            // Messages are separated by newlines, with none before the first.
            if (!this._errorText.ToString().Equals(string.Empty))
            {
                this._errorText.Append("\n");
            }

            this._errorText.Append(errorInfo);
        }
        #endregion

        /// <summary>
        /// Returns every segment kept so far, including segments from earlier requests on this
        /// instance.
        /// </summary>
        public override string ToString()
        {
            return this._edi270Output.ToString();
        }

    }
}
