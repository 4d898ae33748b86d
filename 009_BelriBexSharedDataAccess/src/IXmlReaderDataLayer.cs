using System.Data;
using System.Xml;

namespace BelriBex.Shared.DataAccess
{
	//This is "hidden" because it's not supported by every database provider
	interface IXmlReaderDataLayer
	{
		/// <summary>
		/// Internal so that only DataAccessTasks can probe for XML support.
		/// </summary>
		XmlReader CreateXmlReader(IDbCommand cmd);
	}

}
