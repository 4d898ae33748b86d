using System.Xml;

namespace BelriBex.Edi.DataTransformation.Xml
{
	/// <summary>
	/// An XML message template (LOOP / SEGMENT / ELEMENT / VALUE) as loaded for a payer.
	/// </summary>
	public class EdiMessageXmlTemplate
	{
		public XmlDocument XmlTemplate { get; set; }
	}
}
