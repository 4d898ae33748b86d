using BelriBex.Common.Configuration;

namespace BelriBex.Edi.DataTransformation.Xml
{
	/// <summary>
	/// The request an XML template goes through: the data template with its tokens and their
	/// values, the output template, the handler that writes the output, and the provider and
	/// insurance the payer rules are run for.
	/// </summary>
	public class EdiXmlTransformationRequest : IEdiMessageTransformationRequest
	{
		public EdiMessageTemplateFieldMappings FieldMappings { get; set; }

		public EdiMessageXmlTemplate TokenTemplate { get; set; }

		public EdiMessageXmlTemplate OutputTemplate { get; set; }

		public EdiMessageTransformationHandler OutputTransformationHandler { get; set; }

		public string ProviderCode { get; set; }

		public string InsuranceCode { get; set; }

		public string InsuranceCategory { get; set; }
	}
}
