namespace BelriBex.Edi.DataTransformation.Ascii
{
	/// <summary>
	/// The request handed along the handler chain when a flat ASCII X12 message is transformed
	/// (Edi271FlatAsciiToInternalDataHandler).
	/// </summary>
	public class EdiAsciiTransformationRequest : IEdiMessageTransformationRequest
	{
	}
}
