namespace BelriBex.Edi.DataTransformation
{
	/// <summary>
	/// What a chain of transformation handlers works on; each handler casts it to the request type
	/// it knows (EdiXmlTransformationRequest for the 270).
	/// </summary>
	public interface IEdiMessageTransformationRequest
	{
	}
}
