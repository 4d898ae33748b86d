namespace BelriBex.Edi.DataTransformation
{
	/// <summary>
	/// Transforms a message by running a request through a chain of handlers; ToString gives the
	/// chain's output (empty before TransformMessage).
	/// </summary>
	public abstract class EdiMessageTransformer
	{
		private EdiMessageTransformationHandler _handlerChain;

		public void TransformMessage(IEdiMessageTransformationRequest request)
		{
			_handlerChain = CreateHandlerChain(request);
			_handlerChain.HandleRequest(request);
		}

		/// <summary>Links the handlers for the request and returns the first.</summary>
		protected abstract EdiMessageTransformationHandler CreateHandlerChain(IEdiMessageTransformationRequest request);

		public override string ToString()
		{
			return _handlerChain != null ? _handlerChain.ToString() : string.Empty;
		}
	}
}
