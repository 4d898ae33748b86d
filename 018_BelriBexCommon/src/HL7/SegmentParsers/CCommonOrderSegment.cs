/*
 * Parses an HL7 ORC segment: field 1 becomes OrderControl and field 2, when it is a number,
 * becomes PlacerOrderNumber. The result is reported through ParsedSuccessfully or ParseError.
 */
namespace BelriBex.Common.HL7.SegmentParsers
{
	public class CCommonOrderSegment :	CHL7Segment
	{
		#region CHL7Segment Members
		public string	OrderControl = "";
		public int		PlacerOrderNumber = -1;
		
		public CCommonOrderSegment(string[] Fields, CSegmentDelimiters Delimiters) {
			SegmentType = eSegmentType.ORC;
			
			// At least three fields are needed (header, control, number), so Fields.Length must be
			// above 2.
			if (Fields.Length > (int)eFieldPositions.PlacerOrderNumber)
			{
				OrderControl = Fields[(int)eFieldPositions.OrderControl];

				try
				{// try and get the order number, but is optional
					// A blank or non-numeric number leaves -1, and the segment still counts as
					// parsed.
					PlacerOrderNumber = int.Parse(Fields[(int)eFieldPositions.PlacerOrderNumber]); 
				}
				catch {}

				ParsedSuccessfully = true;
			} 
			else 
			{
				ParseError = "Insuffient fields in ORC segment";
			}
		}

		enum eFieldPositions: int {
			Header = 0,
			OrderControl,
			PlacerOrderNumber
		}
		#endregion
	}
}
