namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// A TA1 segment: interchange control number, date, time, acknowledgement code (A, E or R)
	/// and note code.
	/// </summary>
	public class InterchangeAcknowledgement
	{
		private string _controlNumber = string.Empty;
		private string _date = string.Empty;
		private string _time = string.Empty;
		private string _code = string.Empty;
		private string _noteCode = string.Empty;

		public string ControlNumber
		{
			get { return _controlNumber; }
			set { _controlNumber = value; }
		}

		public string Date
		{
			get { return _date; }
			set { _date = value; }
		}

		public string Time
		{
			get { return _time; }
			set { _time = value; }
		}

		public string Code
		{
			get { return _code; }
			set { _code = value; }
		}

		public string NoteCode
		{
			get { return _noteCode; }
			set { _noteCode = value; }
		}
	}
}
