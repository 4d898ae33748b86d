using System.Text;
using System.Xml;

namespace BelriBex.Edi.DataTransformation
{
	/// <summary>
	/// One link of a chain of responsibility that transforms an EDI message: a handler does its
	/// work on the request and then calls base.HandleRequest, which passes the request on to the
	/// next handler. The chain's output is that of its last handler: ToString and ToObject pass on
	/// to the next handler until one that has output answers.
	/// </summary>
	public abstract class EdiMessageTransformationHandler
	{
		/// <summary>The handler the request is passed on to; null for the last one.</summary>
		public EdiMessageTransformationHandler Successor { get; set; }

		public virtual void HandleRequest(IEdiMessageTransformationRequest request)
		{
			if (Successor != null)
				Successor.HandleRequest(request);
		}

		public virtual object ToObject()
		{
			return Successor != null ? Successor.ToObject() : null;
		}

		public override string ToString()
		{
			return Successor != null ? Successor.ToString() : string.Empty;
		}

		/// <summary>
		/// Makes a value fit to be put into XML text: drops the characters XML cannot hold and
		/// escapes the markup characters. A null value gives an empty string.
		/// </summary>
		protected string ReplaceInvalidXmlValueCharacters(string value)
		{
			StringBuilder replaced = new StringBuilder();
			foreach (char c in value ?? string.Empty)
			{
				switch (c)
				{
					case '&': replaced.Append("&amp;"); break;
					case '<': replaced.Append("&lt;"); break;
					case '>': replaced.Append("&gt;"); break;
					case '"': replaced.Append("&quot;"); break;
					case '\'': replaced.Append("&apos;"); break;
					default:
						if (XmlConvert.IsXmlChar(c))
							replaced.Append(c);
						break;
				}
			}
			return replaced.ToString();
		}
	}
}
