using System.Collections.Generic;

namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// The functional acknowledgement segments (997 or 999) of an interchange: AK1, AK2, AK3,
	/// AK4, AK5 and AK9, in order. A 999's IK3, IK4 and IK5 have the elements of a 997's AK3,
	/// AK4 and AK5 and are kept under those names.
	/// </summary>
	public class EdiFunctionalAcknowledgement
	{
		private string _content;
		private List<EdiSegment> _segments;

		public EdiFunctionalAcknowledgement()
		{
			_content = string.Empty;
			_segments = new List<EdiSegment>();
		}

		public List<EdiSegment> Segments
		{
			get { return _segments; }
		}

		public string Content
		{
			get { return _content; }
			set
			{
				_content = value;
				_segments.Clear();

				foreach (EdiSegment segment in EdiSegment.ReadSegments(value))
				{
					switch (segment.Header)
					{
						case "AK1":
						case "AK2":
						case "AK3":
						case "AK4":
						case "AK5":
						case "AK9":
							_segments.Add(segment);
							break;
						case "IK3":
						case "IK4":
						case "IK5":
							segment.Header = "AK" + segment.Header.Substring(2);
							_segments.Add(segment);
							break;
					}
				}
			}
		}
	}
}
