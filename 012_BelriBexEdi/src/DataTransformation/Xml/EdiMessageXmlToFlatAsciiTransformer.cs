namespace BelriBex.Edi.DataTransformation.Xml
{
	/// <summary>
	/// Turns an XML template into a flat ASCII message: the data tokens are replaced (and the payer
	/// rules applied), the values formatted, then the request's own output handler writes the text.
	/// </summary>
	public class EdiMessageXmlToFlatAsciiTransformer : EdiMessageTransformer
	{
		protected override EdiMessageTransformationHandler CreateHandlerChain(IEdiMessageTransformationRequest request)
		{
			EdiXmlTransformationRequest xmlRequest = (EdiXmlTransformationRequest)request;

			TokenReplacementHandler tokenReplacement = new TokenReplacementHandler();
			ValueFormattingHandler valueFormatting = new ValueFormattingHandler();
			tokenReplacement.Successor = valueFormatting;
			valueFormatting.Successor = xmlRequest.OutputTransformationHandler;

			return tokenReplacement;
		}
	}
}
