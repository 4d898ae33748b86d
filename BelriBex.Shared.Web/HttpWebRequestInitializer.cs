namespace BelriBex.Shared.Web
{
	/// <summary>
	/// What one HTTP post carries: the receiver's address, the login it is made with and the body.
	/// 012 EdiTransactionManager.PrepareWebRequestInitializer fills it from an EDI message.
	/// </summary>
	public class HttpWebRequestInitializer
	{
		public string LoginID { get; set; }

		public string Password { get; set; }

		/// <summary>The domain of the login (the receiver's host name).</summary>
		public string Domain { get; set; }

		public string Url { get; set; }

		/// <summary>The body that is posted.</summary>
		public string Content { get; set; }
	}
}
