namespace BelriBex.Edi.Edi271
{
	/// <summary>
	/// The data of a 271 eligibility reply: the X12 text of the message.
	/// </summary>
	public class Edi271MessageData
	{
		private string _messageContents = string.Empty;

		public string MessageContents
		{
			get { return _messageContents; }
			set { _messageContents = value; }
		}
	}
}
