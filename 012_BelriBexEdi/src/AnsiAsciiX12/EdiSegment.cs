using System;
using System.Collections.Generic;

namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// One X12 segment: the segment ID (Header, e.g. "NM1") and its data elements in order.
	/// </summary>
	public class EdiSegment
	{
		private string _header;
		private List<EdiElement> _elements;

		public EdiSegment(string header)
		{
			_header = header;
			_elements = new List<EdiElement>();
		}

		public string Header
		{
			get { return _header; }
			set { _header = value; }
		}

		public List<EdiElement> Elements
		{
			get { return _elements; }
		}

		/// <summary>
		/// Splits an interchange into its segments. The ISA segment gives the separators: the
		/// element separator is the character after "ISA", the segment terminator the character
		/// after ISA16. Text without an ISA is read with "*" and "~". Line breaks around segments
		/// are dropped, and empty segments are skipped.
		/// </summary>
		internal static List<EdiSegment> ReadSegments(string content)
		{
			List<EdiSegment> segments = new List<EdiSegment>();
			string text = content.TrimStart();
			char elementSeparator = '*';
			char segmentTerminator = '~';

			if (text.StartsWith("ISA") && text.Length > 3)
			{
				elementSeparator = text[3];
				// ISA16 (the component separator) follows the 16th element separator; the
				// segment terminator comes right after it.
				int position = 0;
				for (int i = 0; i < 16 && position >= 0; i++)
				{
					position = text.IndexOf(elementSeparator, position + 1);
				}
				if (position >= 0 && position + 2 < text.Length)
				{
					segmentTerminator = text[position + 2];
				}
			}

			foreach (string segmentText in text.Split(segmentTerminator))
			{
				string trimmed = segmentText.Trim('\r', '\n');
				if (trimmed.Trim().Length == 0)
				{
					continue;
				}

				string[] parts = trimmed.Split(elementSeparator);
				EdiSegment segment = new EdiSegment(parts[0].Trim());
				for (int i = 1; i < parts.Length; i++)
				{
					segment.Elements.Add(new EdiElement(i, parts[i]));
				}
				segments.Add(segment);
			}

			return segments;
		}
	}
}
