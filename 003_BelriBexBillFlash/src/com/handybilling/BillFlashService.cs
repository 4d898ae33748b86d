// The SOAP proxy of the BillFlash service at its new development site (web reference
// com.handybilling, the same contract as com.billflash), written by hand: its WSDL and generated
// Reference.cs body are not in the tree. It holds the operations BillFlash calls; the
// completed-event handlers are declared in Reference.cs.
namespace BelriBex.BillFlash.com.handybilling {
    using System.ComponentModel;
    using System.Threading;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <summary>
    /// The service (document/literal SOAP 1.1, namespace http://tempuri.org/). BillFlash sets Url
    /// from its settings before each call.
    /// </summary>
    [WebServiceBinding(Name = "BillFlashServiceSoap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public partial class BillFlashService : SoapHttpClientProtocol {

        private SendOrPostCallback CheckEpayTokenStatusOperationCompleted;

        public event CheckEpayTokenStatusCompletedEventHandler CheckEpayTokenStatusCompleted;

        /// <summary>Signs in; the session ID, or empty when the user is not enrolled or the password is wrong.</summary>
        [SoapDocumentMethod("http://tempuri.org/GetSid", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetSid(string userID, string password) {
            object[] results = this.Invoke("GetSid", new object[] { userID, password });
            return ((string)(results[0]));
        }

        /// <summary>Sends a statement file; the ID of the upload, which Process takes.</summary>
        [SoapDocumentMethod("http://tempuri.org/Upload", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string Upload(string sid, string fileName, [XmlElement(DataType = "base64Binary")] byte[] fileData) {
            object[] results = this.Invoke("Upload", new object[] { sid, fileName, fileData });
            return ((string)(results[0]));
        }

        /// <summary>Has the service process an upload.</summary>
        [SoapDocumentMethod("http://tempuri.org/Process", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void Process(string sid, string uploadID) {
            this.Invoke("Process", new object[] { sid, uploadID });
        }

        /// <summary>Opens an ePay payment of an account's statement (or a credit); its token.</summary>
        [SoapDocumentMethod("http://tempuri.org/GetEpayToken", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetEpayToken(string sid, string accountNo, string amount, string statementDate, bool isCredit, string retName, string retAddress, string retCity, string retState, string retZip) {
            object[] results = this.Invoke("GetEpayToken", new object[] { sid, accountNo, amount, statementDate, isCredit, retName, retAddress, retCity, retState, retZip });
            return ((string)(results[0]));
        }

        /// <summary>
        /// The state of a token's payment; with no token, the signed-in account's payments between
        /// the two dates (empty for no limit).
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/CheckEpayTokenStatus", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public PaymentAPIReturnObject CheckEpayTokenStatus(string sid, string token, string fromDate, string toDate) {
            object[] results = this.Invoke("CheckEpayTokenStatus", new object[] { sid, token, fromDate, toDate });
            return ((PaymentAPIReturnObject)(results[0]));
        }

        public void CheckEpayTokenStatusAsync(string sid, string token, string fromDate, string toDate) {
            if ((this.CheckEpayTokenStatusOperationCompleted == null)) {
                this.CheckEpayTokenStatusOperationCompleted = new SendOrPostCallback(this.OnCheckEpayTokenStatusOperationCompleted);
            }
            this.InvokeAsync("CheckEpayTokenStatus", new object[] { sid, token, fromDate, toDate }, this.CheckEpayTokenStatusOperationCompleted, null);
        }

        private void OnCheckEpayTokenStatusOperationCompleted(object arg) {
            if ((this.CheckEpayTokenStatusCompleted != null)) {
                InvokeCompletedEventArgs invokeArgs = ((InvokeCompletedEventArgs)(arg));
                this.CheckEpayTokenStatusCompleted(this, new CheckEpayTokenStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    /// <summary>A payment reply: Status, Description and the payments it names.</summary>
    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class PaymentAPIReturnObject {
        public int Status { get; set; }
        public string Description { get; set; }
        public PaymentAPIRetValue[] Data { get; set; }
    }

    /// <summary>One payment, its values as the service writes them.</summary>
    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class PaymentAPIRetValue {
        public string Amount { get; set; }
        public string Date { get; set; }
        public string ConfirmationId { get; set; }
        public string AccountNo { get; set; }
        public string InternalMemo { get; set; }
        public string CustomerMessage { get; set; }
        public string ccType { get; set; }
        public string ePayMethod { get; set; }
    }

    public partial class GetSidCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetSidCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    public partial class UploadCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal UploadCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    public partial class GetEpayTokenCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetEpayTokenCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    public partial class CheckEpayTokenStatusCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal CheckEpayTokenStatusCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public PaymentAPIReturnObject Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((PaymentAPIReturnObject)(this.results[0]));
            }
        }
    }
}
