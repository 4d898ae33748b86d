namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// One data element of an X12 segment: its position after the segment ID (NM1*a*b gives
	/// a = 1, b = 2) and its text as sent. A composite element keeps its component separators.
	/// </summary>
	public class EdiElement
	{
		private int _segmentElementID;
		private string _content;

		public EdiElement(int segmentElementID, string content)
		{
			_segmentElementID = segmentElementID;
			_content = content;
		}

		public int SegmentElementID
		{
			get { return _segmentElementID; }
		}

		public string Content
		{
			get { return _content; }
		}
	}
}
