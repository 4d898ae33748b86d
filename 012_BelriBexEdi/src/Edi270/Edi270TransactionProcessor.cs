using System;
using System.Xml;
using BelriBex.Shared.DataAccess;
using BelriBex.Shared.Web;

namespace BelriBex.Edi.Edi270
{
	/// <summary>
	/// Carries out one 270 eligibility transaction: builds the request from the practice data,
	/// posts it to the payer's receiver and keeps the 271 reply, then records the transaction in
	/// its batch. A processor given batch 0 starts a new batch, whose ID it hands back.
	/// </summary>
	public class Edi270TransactionProcessor : EdiTransactionManager, IEdiTransactionProcessor
	{
		private readonly Edi270DataInitializer _ediDataInitializer;

		public Edi270TransactionProcessor(Edi270DataInitializer ediDataInitializer, DataAccessInitializer dataAccessInitializer)
			: base(ediDataInitializer, dataAccessInitializer)
		{
			_ediDataInitializer = ediDataInitializer;
		}

		/// <summary>The 270 sent (an Edi270Message).</summary>
		public new IEdiMessage Request { get; set; }

		/// <summary>The receiver's reply to it.</summary>
		public new IEdiMessage Response { get; set; }

		public void ProcessTransaction()
		{
			Edi270Message request = Edi270Message.BuildMessage(_ediDataInitializer, DataAccessInitializer);
			Request = request;

			string reply = HttpWebRequestTasks.Post(PrepareWebRequestInitializer(request));
			Response = new ReplyMessage(request, reply);

			KeepTransaction((Edi270MessageData)request.ToObject(), request.ToString(), reply);
		}

		/// <summary>
		/// Records the transaction in the batch, first taking the next batch ID when there is none.
		/// </summary>
		private void KeepTransaction(Edi270MessageData messageData, string request, string response)
		{
			Edi270DataAccess dataAccess = new Edi270DataAccess(DataAccessInitializer);

			if (BatchID == 0)
			{
				NullableDataReader reader = dataAccess.ExecuteReader("SELECT ISNULL(MAX(BatchID), 0) + 1 AS BatchID FROM EdiTransaction");
				try
				{
					reader.Read();
					BatchID = reader.GetInt32("BatchID");
				}
				finally
				{
					reader.Close();
				}
			}

			EdiTransaction transaction = new EdiTransaction();
			transaction.BatchID = BatchID;
			transaction.PatientID = messageData.PatientID;
			transaction.PayerID = messageData.PayerID;
			transaction.ProviderCode = messageData.ProviderCode;
			transaction.AppointmentID = messageData.AppointmentID;
			transaction.CaseID = messageData.CaseID;
			transaction.TransactionType = "270";
			transaction.Request = request;
			transaction.Response = response;
			transaction.TransactionDate = DateTime.Now;

			dataAccess.ExecuteReader(
				"INSERT INTO EdiTransaction (BatchID, PatientID, PayerID, ProviderCode, AppointmentID, CaseID, TransactionType, Request, Response, TransactionDate) " +
				"VALUES (@batchID, @patientID, @payerID, @providerCode, @appointmentID, @caseID, @transactionType, @request, @response, @transactionDate)",
				"@batchID", transaction.BatchID.Value, "@patientID", transaction.PatientID, "@payerID", transaction.PayerID,
				"@providerCode", transaction.ProviderCode, "@appointmentID", transaction.AppointmentID.Value, "@caseID", transaction.CaseID.Value,
				"@transactionType", transaction.TransactionType, "@request", transaction.Request, "@response", transaction.Response,
				"@transactionDate", transaction.TransactionDate.Value).Close();
		}

		/// <summary>
		/// The receiver's reply as a message: its text, with the receiver of the request it answers.
		/// </summary>
		private class ReplyMessage : IEdiMessage
		{
			private readonly IEdiMessage _request;
			private readonly string _text;

			public ReplyMessage(IEdiMessage request, string text)
			{
				_request = request;
				_text = text;
			}

			public string ReceiverLoginID { get { return _request.ReceiverLoginID; } }
			public string ReceiverLoginPassword { get { return _request.ReceiverLoginPassword; } }
			public string ReceiverCode { get { return _request.ReceiverCode; } }
			public string ReceiverServerUrl { get { return _request.ReceiverServerUrl; } }
			public string ReceiverCertificateFile { get { return _request.ReceiverCertificateFile; } }
			public string ReceiverHostName { get { return _request.ReceiverHostName; } }
			public int ReceiverID { get { return _request.ReceiverID; } }

			public override string ToString()
			{
				return _text;
			}

			public XmlDocument ToXml()
			{
				throw new Exception("The method or operation is not implemented.");
			}

			public object ToObject()
			{
				return _text;
			}
		}
	}
}
