namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The information source loop (2000A, the payer) of a 271: the AAA that rejects the level
	/// itself and the AAA that follows the payer's NM1. Both are empty when the loop has none.
	/// </summary>
	public class InformationSource
	{
		private RequestValidation _sourceLevelValidation = new RequestValidation();
		private RequestValidation _sourceNameValidation = new RequestValidation();

		public RequestValidation SourceLevelValidation
		{
			get { return _sourceLevelValidation; }
			set { _sourceLevelValidation = value; }
		}

		public RequestValidation SourceNameValidation
		{
			get { return _sourceNameValidation; }
			set { _sourceNameValidation = value; }
		}
	}
}
