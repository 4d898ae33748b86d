using System.Collections.Generic;

namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// The interchange acknowledgement (TA1) of an interchange: its elements, or none when the
	/// text has no TA1. Of several TA1 segments the first is kept.
	/// </summary>
	public class EdiInterchangeAcknowledgement
	{
		private string _content;
		private List<EdiElement> _elements;

		public EdiInterchangeAcknowledgement()
		{
			_content = string.Empty;
			_elements = new List<EdiElement>();
		}

		public List<EdiElement> Elements
		{
			get { return _elements; }
		}

		public string Content
		{
			get { return _content; }
			set
			{
				_content = value;
				_elements.Clear();

				foreach (EdiSegment segment in EdiSegment.ReadSegments(value))
				{
					if (segment.Header == "TA1")
					{
						_elements.AddRange(segment.Elements);
						break;
					}
				}
			}
		}
	}
}
