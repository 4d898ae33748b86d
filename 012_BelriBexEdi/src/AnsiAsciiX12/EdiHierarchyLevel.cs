using System.Collections.Generic;

namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// The segments of one HL loop of a 271, from its HL segment up to the next HL or the SE.
	/// </summary>
	public class EdiHierarchyLevel
	{
		private List<EdiSegment> _segments;
		private string _description;

		public EdiHierarchyLevel()
		{
			_segments = new List<EdiSegment>();
			_description = string.Empty;
		}

		public List<EdiSegment> Segments
		{
			get { return _segments; }
		}

		public string Description
		{
			get { return _description; }
			set { _description = value; }
		}
	}
}
