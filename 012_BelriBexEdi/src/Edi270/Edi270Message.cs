/*
 * Produces an EDI 270 eligibility request as flat ASCII text by combining payer-specific templates
 * and field mappings with the message data, then running them through an XML-to-flat-ASCII
 * transformer. BuildMessage is the only way to create an instance: the private constructor sets up
 * the entity factory and the message data, and BuildMessage then transforms at once.
 * TransformMessage has InitializeMessageTransformer assemble the request, runs the transformer,
 * and writes the resulting text back into the message data. The receiver properties and ToObject
 * read from that same data object.
 */
using System;
using System.Xml;
using System.Data.SqlClient;

using BelriBex.Common;
using BelriBex.Shared.DataAccess;
using BelriBex.Edi.DataTransformation;
using BelriBex.Edi.Edi270;
using BelriBex.Edi.Edi270.DataTransformation;
using BelriBex.Edi.DataTransformation.Xml;


namespace BelriBex.Edi.Edi270
{
    /// <summary>
    /// Builds an EDI 270 eligibility request message.
    /// </summary>
    public class Edi270Message : IEdiMessage
    {
        /// <summary>
        /// Message type passed to every factory lookup; the two template types below choose between
        /// the token template and the output template for the same payer.
        /// </summary>
        private readonly string EdiMessageType = "EDI270";
        private readonly string EdiDataTemplateType = "DATA";
        private readonly string EdiOutputTemplateType = "OUTPUT";

        private Edi270EntityFactory _dataFactory;
        private Edi270MessageData _edi270Data;
        /// <summary>
        /// Assigned only in InitializeMessageTransformer; BuildMessage ensures this and the
        /// transformer are set before any caller receives the instance.
        /// </summary>
        private IEdiMessageTransformationRequest _transformationRequest;
        private EdiMessageTransformer _messageTransformer;
        
        public static Edi270Message BuildMessage(Edi270DataInitializer ediDataInitializer, DataAccessInitializer dataAccessInitializer)
        {
            Edi270Message edi270Message = new Edi270Message(ediDataInitializer, dataAccessInitializer);
            // AsciiFlat is the only transformation type InitializeMessageTransformer accepts.
            edi270Message.TransformMessage(EdiTransformationType.AsciiFlat);
            return edi270Message;
        }

        private Edi270Message(Edi270DataInitializer ediDataInitializer, DataAccessInitializer dataAccessInitializer)
        {
            _dataFactory = new Edi270EntityFactory(dataAccessInitializer);
            _edi270Data = new Edi270MessageData(ediDataInitializer, dataAccessInitializer);
        }

        public void TransformMessage(EdiTransformationType transformationType)
        {
            InitializeMessageTransformer(transformationType);
            _messageTransformer.TransformMessage(_transformationRequest);
            // Copies the transformed text into the message data, so ToObject exposes it alongside
            // the receiver details.
            _edi270Data.MessageContents = _messageTransformer.ToString();
        }

        private void InitializeMessageTransformer(EdiTransformationType transformationType)
        {
            switch (transformationType)
            {
                case EdiTransformationType.AsciiFlat:
                    {
                        // An empty payer id is rejected with error -607 before any template
                        // lookup, since every template below is keyed by payer.
                        if (_edi270Data.PayerID.Equals(string.Empty))
                        {
                            throw new Exception("while Building EDI 270 Request message.\nError [-607]: Payer has no template to build an Eligibility EDI Transaction Request with.");
                        }

                        _messageTransformer = new EdiMessageXmlToFlatAsciiTransformer();

                        EdiXmlTransformationRequest transformationRequest = new EdiXmlTransformationRequest();
                        // Field mappings are looked up from the whole message data, whereas both
                        // templates are looked up by payer id alone.
                        transformationRequest.FieldMappings = _dataFactory.GetEdi270MessageTemplateFieldMappings(_edi270Data, EdiMessageType);
                        transformationRequest.TokenTemplate = _dataFactory.GetEdi270MessageTemplate(_edi270Data.PayerID, EdiMessageType, EdiDataTemplateType);
                        // The factory reports a missing data template as a "<notemplate />"
                        // document, which is detected here by an exact InnerXml comparison and
                        // reported with the payer id.
                        if (transformationRequest.TokenTemplate.XmlTemplate.InnerXml.Equals("<notemplate />"))
                        {
                            throw new Exception("Error while building EDI 270 Request message.\nError [-607]: " +
                                                "Payer (" + _edi270Data.PayerID + ") has no template to build an Eligibility EDI Transaction request with. " + Environment.NewLine + "Make sure the Payer is defined in the Insurance Eligibility tab.");
                        }
                        // Unlike the data template, the output template is not checked for the
                        // placeholder.
                        transformationRequest.OutputTemplate = _dataFactory.GetEdi270MessageTemplate(_edi270Data.PayerID, EdiMessageType, EdiOutputTemplateType);
                        transformationRequest.OutputTransformationHandler = new Edi270XmlToFlatAsciiOutputHandler();

                        // These codes are copied onto the request so the transformer receives them
                        // together with the templates.
                        transformationRequest.ProviderCode = _edi270Data.ProviderCode;
                        transformationRequest.InsuranceCode = _edi270Data.InsuranceCode;
                        transformationRequest.InsuranceCategory = _edi270Data.InsuranceCategory;
                        
                        _transformationRequest = transformationRequest;
                        break;
                    }
                default:
                    // Any other enum value throws ArgumentException, and the previously assigned
                    // transformer and request are left unchanged.
                    throw new ArgumentException(string.Format("Unsupported TransformationType {0}", transformationType.ToString()));
            }
        }

        #region IEdiMessage Members

        public string ReceiverLoginID
        {
            get { return _edi270Data.ReceiverLoginID; }
        }

        public string ReceiverLoginPassword
        {
            get { return _edi270Data.ReceiverLoginPassword; }
        }

        public string ReceiverCode
        {
            get { return _edi270Data.ReceiverCode; }
        }

        public string ReceiverServerUrl
        {
            get { return _edi270Data.ReceiverServerUrl; }
        }

        public string ReceiverCertificateFile
        {
            get { return _edi270Data.ReceiverCertificateFile; }
        }

        public string ReceiverHostName
        {
            get { return _edi270Data.ReceiverHostName; }
        }

        public int ReceiverID
        {
            get { return _edi270Data.ReceiverID; }
        }

        public override string ToString()
        {
            // Returns the same text that TransformMessage stored in MessageContents.
            return _messageTransformer.ToString();
        }


		public XmlDocument ToXml()
		{
			throw new Exception("The method or operation is not implemented.");
		}

        public object ToObject()
        {
            // Hands back the live message data object, including the MessageContents set during
            // transformation.
            return _edi270Data;
        }

        #endregion
    }
}
