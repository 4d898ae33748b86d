namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// An AAA segment of a 271: whether the request was valid (Y/N), the reject reason code and
	/// the follow-up action code. Empty until a segment fills it.
	/// </summary>
	public class RequestValidation
	{
		private string _validRequest = string.Empty;
		private string _rejectionCode = string.Empty;
		private string _followUpCode = string.Empty;

		public string ValidRequest
		{
			get { return _validRequest; }
			set { _validRequest = value; }
		}

		public string RejectionCode
		{
			get { return _rejectionCode; }
			set { _rejectionCode = value; }
		}

		public string FollowUpCode
		{
			get { return _followUpCode; }
			set { _followUpCode = value; }
		}
	}
}
