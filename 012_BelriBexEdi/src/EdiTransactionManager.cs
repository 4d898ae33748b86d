using System.Data.SqlClient;
using System.Xml.Serialization;
using BelriBex.Common;
using BelriBex.Common.Utilities;
using BelriBex.Edi.Edi270;
using BelriBex.Shared.DataAccess;
using BelriBex.Shared.Web;

namespace BelriBex.Edi
{
    /// <summary>
    /// The EdiTransactionManager is responsible for managing the processing and execution 
    /// of EDI transactions. It contains properties and methods that are necessary to carry 
    /// out EDI transactions.
    /// </summary>
    public class EdiTransactionManager
    {
        private DataAccessInitializer _dataAccessInitializer;
        private IEdiMessageInitializer _ediMessageInitializer;
        private IEdiTransactionProcessor _transactionProcessor;
        private int _batchID;

        /// <summary>
        /// The DataAccessInitializer to use when accessing the database
        /// </summary>
        public DataAccessInitializer DataAccessInitializer
        {
            get { return _dataAccessInitializer; }
            set { _dataAccessInitializer = value; }
        }

        /// <summary>
        /// The EdiMessageInitializer that is to be used
        /// </summary>
        public IEdiMessageInitializer EdiMessageInitializer
        {
            get { return _ediMessageInitializer; }
            set { _ediMessageInitializer = value; }
        }

        /// <summary>
        /// The response received from the payer
        /// </summary>
        public IEdiMessage Response
        {
            // Null until SendMessage has obtained a transaction processor. After that it reflects
            // the most recent send.
            get
            {
                IEdiMessage response = null;

                if (_transactionProcessor != null)
                {
                    response = _transactionProcessor.Response;
                }

                return response;
            }
        }

        /// <summary>
        /// The request that was set to the payer
        /// </summary>
        public IEdiMessage Request
        {
            get
            {
                IEdiMessage request = null;

                if (_transactionProcessor != null)
                {
                    request = _transactionProcessor.Request;
                }

                return request;
            }
        }

        /// <summary>
        /// The batchID managed by the DataAccessManager
        /// </summary>
        public int BatchID
        {
            get { return _batchID; }
            set { _batchID = value; }
        }

        /// <summary>
        /// Leaves both initializers null, so SendMessage does nothing until EdiMessageInitializer
        /// is set.
        /// </summary>
        public EdiTransactionManager() : this(null, null)
        {
            
        }

        public EdiTransactionManager(IEdiMessageInitializer msgInitializer, DataAccessInitializer dataAccessInitializer)
        {
            _ediMessageInitializer = msgInitializer;
            _dataAccessInitializer = dataAccessInitializer;
        }

        /// <summary>
        /// Sends the message to the payer based on the IEdiMessageInitializer that is coded.
        /// </summary>
        public void SendMessage()
        {
            // With no message initializer the send does nothing. If GetTransactionProcessor
            // returns null, the earlier processor is discarded, and Request and Response become
            // null.
            if (_ediMessageInitializer != null)
            {
                _transactionProcessor = _ediMessageInitializer.GetTransactionProcessor(_dataAccessInitializer);

                if (_transactionProcessor != null)
                {
                    // The batch is handed to the processor before processing and read back
                    // afterwards, so the manager carries the processor's batch into the next send.
                    _transactionProcessor.BatchID = this._batchID;

                    // Process the transaction
                    _transactionProcessor.ProcessTransaction();

                    // Sync up the batch
                    this._batchID = _transactionProcessor.BatchID;
                }
            }
        }

        /// <summary>
        /// Builds the web request settings used to post the message to its receiver
        /// </summary>
        /// <returns>The HttpWebRequestInitializer for the message</returns>
        protected HttpWebRequestInitializer PrepareWebRequestInitializer(IEdiMessage message)
        {
            // message must not be null. Content is the message's ToString() output, so that
            // override defines the posted body.
            HttpWebRequestInitializer webRequestInit = new HttpWebRequestInitializer();

            webRequestInit.LoginID = message.ReceiverLoginID;
            webRequestInit.Password = message.ReceiverLoginPassword;
            webRequestInit.Domain = message.ReceiverHostName;
            webRequestInit.Url = message.ReceiverServerUrl;
            webRequestInit.Content = message.ToString();

            return webRequestInit;
        }
    }
}
