using System;
using System.Collections.Generic;
using BelriBex.Common.HL7.SegmentParsers;

namespace BelriBex.Common.HL7
{
	/// <summary>
	/// An HL7 message split into its segments (one per line) and parsed. The delimiters of the
	/// MSH segment apply to the segments after it.
	/// </summary>
	public class CParsedMessage
	{
		public List<CHL7Segment> Segments = new List<CHL7Segment>();

		public CParsedMessage()
		{
		}

		public CParsedMessage(string message)
		{
			CSegmentDelimiters delimiters = new CSegmentDelimiters();
			foreach (string line in message.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
			{
				CHL7Segment segment = CSegmentParser.Parse(line, delimiters);
				CMessageSegment header = segment as CMessageSegment;
				if (header != null)
				{
					delimiters.ComponentDelimiter = header.ComponentDelimiter;
					delimiters.RepetitionDelimiter = header.RepetitionDelimiter;
					delimiters.EscapeDelimiter = header.EscapeDelimiter;
					delimiters.SubcomponentDelimiter = header.SubcomponentDelimiter;
				}
				Segments.Add(segment);
			}
		}
	}
}
