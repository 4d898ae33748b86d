using System.Collections.Generic;
using System.Runtime.InteropServices;
using BelriBex.Common;

namespace BelriBex.Edi.Requests
{
	/// <summary>
	/// A queue of eligibility requests for a COM caller, with a cursor (MoveFirstRequest,
	/// MoveNextRequest, CurrentRequest). SendRequests sends them all in one batch. The error of a
	/// request that fails is kept in Error as well.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("F08E84F7-9163-4DF0-886B-FB02CF4DAEB3")]
	[ProgId("BelriBex.Edi.Requests.EdiRequestManager")]
	public class EdiRequestManager : BelriBexComBase, IEdiRequestManager
	{
		private readonly List<EdiRequest> _requests = new List<EdiRequest>();
		private int _currentIndex;

		public EdiRequestManager()
		{
			ModuleName = "EdiRequestManager";
			MethodName = string.Empty;
		}

		public void AddRequest(EdiRequest ediRequest)
		{
			_requests.Add(ediRequest);
		}

		/// <summary>
		/// Adds a new request of the initializer's application and practice; its Edi270Initializer
		/// is then filled through GetRequest or CurrentRequest.
		/// </summary>
		public void AddRequestUsingInitializer(BelriBexInitializer ediInitializer)
		{
			AddRequest(new EdiRequest(ediInitializer));
		}

		public int RequestCount
		{
			get { return _requests.Count; }
		}

		/// <summary>Takes the first request off the queue; null when it is empty.</summary>
		public EdiRequest RemoveRequest()
		{
			return _requests.Count > 0 ? RemoveRequest(0) : null;
		}

		public EdiRequest RemoveRequest(int requestIndex)
		{
			EdiRequest request = _requests[requestIndex];
			_requests.RemoveAt(requestIndex);
			return request;
		}

		/// <summary>Empties the queue and returns how many requests it held.</summary>
		public int ClearRequests()
		{
			int count = _requests.Count;
			_requests.Clear();
			_currentIndex = 0;
			return count;
		}

		public void MoveFirstRequest()
		{
			_currentIndex = 0;
		}

		public void MoveNextRequest()
		{
			_currentIndex++;
		}

		/// <summary>The request at the cursor; null once the cursor has passed the last.</summary>
		public EdiRequest CurrentRequest
		{
			get { return _currentIndex < _requests.Count ? _requests[_currentIndex] : null; }
		}

		public EdiRequest GetRequest(int requestIndex)
		{
			return _requests[requestIndex];
		}

		/// <summary>
		/// Sends every request in one batch: the first that goes through starts it, and the ones
		/// after it are sent in it.
		/// </summary>
		public void SendRequests()
		{
			MethodName = "SendRequests";
			ClearError();

			int batchID = 0;
			for (int i = 0; i < _requests.Count; i++)
			{
				EdiRequest request = _requests[i];
				request.BatchID = batchID;
				request.Send();
				if (request.HasError)
					HandleException("Request " + i + ": " + request.Error.ErrorMessage, request.Error);
				else
					batchID = request.BatchID;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (!_isDisposed)
			{
				if (disposing)
				{
					foreach (EdiRequest request in _requests)
						request.Dispose();
					_requests.Clear();
				}

				base.Dispose(disposing);
			}
			_isDisposed = true;
		}

		~EdiRequestManager()
		{
			this.Dispose(false);
		}
	}
}
