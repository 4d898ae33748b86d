/*
 * Casts the incoming transformation request to an ASCII request and keeps it, runs the output
 * step, then passes the request on to the base handler. The held 271 message data is exposed as
 * text through ToString and as an object through ToObject.
 */
using BelriBex.Edi.DataTransformation;
using BelriBex.Edi.DataTransformation.Ascii;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    // Converts Eligibility flat file into InternalData object for eligibility
    public class Edi271FlatAsciiToInternalDataHandler : EdiMessageTransformationHandler
    {
        private EdiAsciiTransformationRequest _transformationRequest;
        private Edi271MessageData _edi271Data;
        public override void HandleRequest(IEdiMessageTransformationRequest request)
        {
            InitializeHandler(request);
            GenerateOutput();
            base.HandleRequest(request);                        
        }
        public override string ToString()
        {
            return _edi271Data.MessageContents;
        }
        public override object ToObject()
        {
            return _edi271Data;
        }
        private void InitializeHandler(IEdiMessageTransformationRequest request)
        {
            // The cast throws InvalidCastException for any other request type, so HandleRequest
            // stops before the base handler runs.
            _transformationRequest = (EdiAsciiTransformationRequest)request;
        }
        private void GenerateOutput()
        {
        }
    }    
}
