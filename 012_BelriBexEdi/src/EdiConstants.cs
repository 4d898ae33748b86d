/*
 * Declares two format enums, one for output values and one for input values.
 */
namespace BelriBex.Edi
{
	public enum EdiOutputFormat
	{
		Date_MMDDYY = 0,
		Date_MMDDCCYY = 1,
		Date_MMDDCCYYWithDashes = 2,
		DateRange_MMDDCCYY = 3,
		Time_HHMM = 4,
		Currency = 5,
		Percent = 6,
		PercentAvailable = 7,
		TelephoneNumber = 8,
		ZipCode = 9,
	}

	public enum EdiInputFormat
	{
		/// <summary>
		/// Input values are implicit, so None is 0 and Date_CCYYMMDD is 3.
		/// </summary>
		None,
		Time_HHMM,
		Date_YYMMDD,
		Date_CCYYMMDD,
	}
}
