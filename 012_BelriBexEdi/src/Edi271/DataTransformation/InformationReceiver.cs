namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The information receiver loop (2000B, the provider) of a 271: the AAA that follows the
	/// receiver's NM1, empty when the loop has none.
	/// </summary>
	public class InformationReceiver
	{
		private RequestValidation _receiverNameValidation = new RequestValidation();

		public RequestValidation ReceiverNameValidation
		{
			get { return _receiverNameValidation; }
			set { _receiverNameValidation = value; }
		}
	}
}
