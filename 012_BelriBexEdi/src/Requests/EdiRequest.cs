using System;
using System.Runtime.InteropServices;
using BelriBex.Common;
using BelriBex.Edi.Edi271.DataTransformation;
using BelriBex.Edi.Initializers;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Requests
{
	/// <summary>
	/// One 270 eligibility request for a COM caller: fill Edi270Initializer (the appointment, or
	/// the patient and case, or an earlier transaction), call Send, then read the 271 reply through
	/// Result (the eligibility details as text) or GetResponse. Errors are kept in Error.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("1EA4696A-31E0-4D4E-84B7-49C252E459BF")]
	[ProgId("BelriBex.Edi.Requests.EdiRequest")]
	public class EdiRequest : BelriBexComBase, IEdiRequest
	{
		private IBelriBexInitializer _initializer;
		private Edi270EligibilityRequestInitializer _edi270Initializer;
		private DataAccessInitializer _dataAccessInitializer;
		private IEdiMessage _request;
		private IEdiMessage _response;
		private bool _hasBeenSent;
		private int _batchID;

		/// <summary>
		/// For COM: a request of the shared initializer's application and practice.
		/// </summary>
		public EdiRequest()
			: this(BelriBexInitializer.GetInitializer())
		{
		}

		/// <summary>
		/// A request of the given initializer's application and practice (their databases).
		/// </summary>
		public EdiRequest(IBelriBexInitializer initializer)
		{
			ModuleName = "EdiRequest";
			MethodName = string.Empty;
			_initializer = initializer;
			_edi270Initializer = new Edi270EligibilityRequestInitializer();
		}

		public bool HasBeenSent
		{
			get { return _hasBeenSent; }
		}

		/// <summary>
		/// The request's settings. Setting it keeps a copy; the one returned is the request's own.
		/// </summary>
		public Edi270EligibilityRequestInitializer Edi270Initializer
		{
			get { return _edi270Initializer; }
			set
			{
				_edi270Initializer = null;
				if (value != null)
					value.CopyTo(ref _edi270Initializer);
			}
		}

		/// <summary>
		/// The batch the request is sent in; 0 starts a new one, whose ID Send puts here.
		/// </summary>
		public int BatchID
		{
			get { return _batchID; }
			set { _batchID = value; }
		}

		/// <summary>
		/// Builds the 270 from the practice data, posts it to the payer's receiver and keeps the
		/// reply. A request that fails is kept in Error, and HasBeenSent stays false.
		/// </summary>
		public void Send()
		{
			MethodName = "Send";
			ClearError();
			_hasBeenSent = false;
			_request = null;
			_response = null;

			try
			{
				if (!_edi270Initializer.IsValid())
				{
					HandleException("The EDI 270 request cannot be sent. " + _edi270Initializer.Error.ErrorMessage);
					return;
				}

				EdiProcessorInitializerFactory factory = new EdiProcessorInitializerFactory();
				_dataAccessInitializer = factory.CreateDataAccessInitializer(_initializer);
				EdiTransactionManager manager = new EdiTransactionManager(factory.CreateEdiMessageInitializer(_edi270Initializer), _dataAccessInitializer);
				manager.BatchID = _batchID;
				manager.SendMessage();

				_batchID = manager.BatchID;
				_request = manager.Request;
				_response = manager.Response;
				_hasBeenSent = true;
			}
			catch (Exception ex)
			{
				HandleException("Error occurred while sending the EDI 270 request. " + ex.Message, ex);
			}
		}

		/// <summary>
		/// The eligibility details of the 271 reply as text; empty before a successful Send.
		/// </summary>
		public string Result
		{
			get
			{
				string result = string.Empty;
				if (_response != null)
				{
					MethodName = "Result";
					try
					{
						Edi271AsciiToParsedResponse parsedResponse = new Edi271AsciiToParsedResponse(_response.ToString());
						parsedResponse.ParseMessage();
						result = new EligibilityDetailFormatter(_dataAccessInitializer).FormatOutput(parsedResponse);
					}
					catch (Exception ex)
					{
						HandleException("Error occurred while reading the EDI 271 response. " + ex.Message, ex);
					}
				}
				return result;
			}
		}

		/// <summary>The 270 sent: its X12 text, or its XML for the format "XML".</summary>
		public string GetRequest(string format)
		{
			MethodName = "GetRequest";
			return FormatMessage(_request, format);
		}

		/// <summary>The 271 reply: its X12 text, or its XML for the format "XML".</summary>
		public string GetResponse(string format)
		{
			MethodName = "GetResponse";
			return FormatMessage(_response, format);
		}

		private string FormatMessage(IEdiMessage message, string format)
		{
			string text = string.Empty;
			if (message != null)
			{
				try
				{
					text = "XML".Equals(format, StringComparison.OrdinalIgnoreCase) ? message.ToXml().OuterXml : message.ToString();
				}
				catch (Exception ex)
				{
					HandleException("Error occurred while formatting the EDI message as " + format + ". " + ex.Message, ex);
				}
			}
			return text;
		}

		protected override void Dispose(bool disposing)
		{
			if (!_isDisposed)
			{
				if (disposing)
				{
					if (_edi270Initializer != null)
						_edi270Initializer.Dispose();
					_edi270Initializer = null;
					_request = null;
					_response = null;
				}

				base.Dispose(disposing);
			}
			_isDisposed = true;
		}

		~EdiRequest()
		{
			this.Dispose(false);
		}
	}
}
