using System.Xml;
using BelriBex.Common.Configuration;
using BelriBex.Edi.DataTransformation.Xml;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi270
{
	/// <summary>
	/// Loads what a payer's 270 is built from out of the practice database: its XML message
	/// templates and the values of their data tokens.
	/// </summary>
	public class Edi270EntityFactory
	{
		/// <summary>The template of a payer that has none for the message and template type.</summary>
		private const string NoTemplate = "<notemplate />";

		private readonly Edi270DataAccess _dataAccess;

		public Edi270EntityFactory(DataAccessInitializer dataAccessInitializer)
		{
			_dataAccess = new Edi270DataAccess(dataAccessInitializer);
		}

		/// <summary>
		/// The payer's field mappings for the message type: each template field (the X of
		/// &lt;DataToken:X&gt;) with the value of its data field in the message data.
		/// </summary>
		public EdiMessageTemplateFieldMappings GetEdi270MessageTemplateFieldMappings(Edi270MessageData messageData, string messageType)
		{
			EdiMessageTemplateFieldMappings fieldMappings = new EdiMessageTemplateFieldMappings();

			NullableDataReader reader = _dataAccess.ExecuteReader(
				"SELECT TemplateField, DataField FROM EdiTemplateFieldMapping WHERE PayerID = @payerID AND MessageType = @messageType",
				"@payerID", messageData.PayerID, "@messageType", messageType);
			try
			{
				while (reader.Read())
					fieldMappings.AddFieldMapping(new EdiMessageTemplateFieldMap(reader.GetString("TemplateField"), messageData[reader.GetString("DataField")]));
			}
			finally
			{
				reader.Close();
			}

			return fieldMappings;
		}

		/// <summary>
		/// The payer's template of the message type ("EDI270") and template type ("DATA" or
		/// "OUTPUT"); "&lt;notemplate /&gt;" when the payer has none.
		/// </summary>
		public EdiMessageXmlTemplate GetEdi270MessageTemplate(string payerID, string messageType, string templateType)
		{
			string template = NoTemplate;

			NullableDataReader reader = _dataAccess.ExecuteReader(
				"SELECT Template FROM EdiMessageTemplate WHERE PayerID = @payerID AND MessageType = @messageType AND TemplateType = @templateType",
				"@payerID", payerID, "@messageType", messageType, "@templateType", templateType);
			try
			{
				if (reader.Read() && reader.GetString("Template").Trim().Length > 0)
					template = reader.GetString("Template");
			}
			finally
			{
				reader.Close();
			}

			EdiMessageXmlTemplate xmlTemplate = new EdiMessageXmlTemplate();
			xmlTemplate.XmlTemplate = new XmlDocument();
			xmlTemplate.XmlTemplate.LoadXml(template);
			return xmlTemplate;
		}
	}
}
