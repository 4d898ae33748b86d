using System;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using BelriBex.BillFlash.Properties;

namespace BelriBex.BillFlash
{
    /// <summary>The handler of IBillFlashEvents.OnEPayTokenOperationCompleted.</summary>
    [ComVisible(false)]
    public delegate void OnEPayTokenOperationCompletedEventHandler(ePayTokenResult result);

    /// <summary>The handler of IBillFlashEvents.OnShowInBrowserRequested: true when it showed the page.</summary>
    [ComVisible(false)]
    public delegate bool OnShowInBrowserRequestedEventHandler(string url);

    /// <summary>The handler of IBillFlashEvents.RemoveToken_UserCancelled.</summary>
    [ComVisible(false)]
    public delegate void RemoveToken_UserCancelledEventHandler(string token);

    /// <summary>
    /// The desktop caller's client of the BillFlash billing service. Each member signs in with the
    /// caller's user ID and password (GetSid), then calls the service or asks the caller to show one
    /// of the site's pages (OnShowInBrowserRequested; when no handler shows it, the system's browser
    /// opens it). A member that fails returns false (or an empty string) and leaves the reason in
    /// BFError. UseNewDevBillFlashSite (the com.handybilling proxy) and UseLiveBillFlashSite choose
    /// the site; its address is a setting (Properties.Settings).
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(IBillFlashEvents))]
    [Guid("18B18029-7753-449F-AF26-5453A900312B")]
    [ProgId("BelriBex.BillFlash.BillFlash")]
    public class BillFlash : IBillFlash
    {
        /// <summary>PaymentAPIReturnObject.Status of a payment the user cancelled on the payment page.</summary>
        private const int EPayStatusUserCancelled = 2;

        /// <summary>ePayTokenResult.status when the service could not be asked.</summary>
        private const int EPayStatusCheckFailed = -1;

        public event OnEPayTokenOperationCompletedEventHandler OnEPayTokenOperationCompleted;
        public event OnShowInBrowserRequestedEventHandler OnShowInBrowserRequested;
        public event RemoveToken_UserCancelledEventHandler RemoveToken_UserCancelled;

        /// <summary>
        /// COM activation by ProgId needs this public parameterless constructor. Calls go to the
        /// live site until the caller chooses another.
        /// </summary>
        public BillFlash()
        {
            BFError = string.Empty;
            UseLiveBillFlashSite = true;
        }

        public string BFError { get; set; }

        public bool UseLiveBillFlashSite { get; set; }

        public bool UseNewDevBillFlashSite { get; set; }

        /// <summary>True when the service takes the user ID and password.</summary>
        public bool SignInToBillFlash(string UserID, string Password)
        {
            try
            {
                return SignIn(UserID, Password) != null;
            }
            catch (Exception ex)
            {
                return Failed(ex);
            }
        }

        /// <summary>Shows the site's enrolment page.</summary>
        public bool EnrollInBillFlash()
        {
            try
            {
                return ShowPage("Enroll.aspx");
            }
            catch (Exception ex)
            {
                return Failed(ex);
            }
        }

        public bool eApproveInBillFlash(string UserID, string Password)
        {
            return ShowSignedInPage(UserID, Password, "eApprove.aspx");
        }

        public bool eViewBillFlash(string UserID, string Password)
        {
            return ShowSignedInPage(UserID, Password, "eView.aspx");
        }

        public bool DownloadReportsFromBillFlash(string UserID, string Password)
        {
            return ShowSignedInPage(UserID, Password, "Reports.aspx");
        }

        /// <summary>Sends a statement file to the service and has it processed.</summary>
        public bool AutoUploadFileToBillFlash(string UserID, string Password, string UploadFile)
        {
            try
            {
                byte[] content = File.ReadAllBytes(UploadFile);
                string sid = SignIn(UserID, Password);
                if (sid == null)
                    return false;
                string fileName = Path.GetFileName(UploadFile);
                if (UseNewDevBillFlashSite)
                    using (com.handybilling.BillFlashService service = NewDevSite())
                        service.Process(sid, service.Upload(sid, fileName, content));
                else
                    using (com.billflash.BillFlashService service = Site())
                        service.Process(sid, service.Upload(sid, fileName, content));
                return true;
            }
            catch (Exception ex)
            {
                return Failed(ex);
            }
        }

        /// <summary>Shows one account's statements.</summary>
        public bool AutoeViewInBillFlash(string UserID, string Password, string sAcctNo)
        {
            return ShowSignedInPage(UserID, Password, "eView.aspx", "account", sAcctNo);
        }

        /// <summary>
        /// Opens the payment page of an account's statement. The payment's state comes later through
        /// OnEPayTokenOperationCompleted, whose result carries the token for ePayBillFlash2_Result.
        /// </summary>
        public bool ePayBillFlash(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip, string sAcctNo, float fAmount, string dStmtDate)
        {
            try
            {
                string token = OpenEPay(UserID, Password, Retname, Retadd1, Retcity, Retstate, Retzip, sAcctNo, fAmount, dStmtDate, false);
                if (token == null)
                    return false;
                CheckEPayTokenAsync(token);
                return true;
            }
            catch (Exception ex)
            {
                return Failed(ex);
            }
        }

        public bool eReportBillFlash(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip)
        {
            return ShowSignedInPage(UserID, Password, "eReport.aspx",
                "name", Retname, "address", Retadd1, "city", Retcity, "state", Retstate, "zip", Retzip);
        }

        /// <summary>Opens the payment page; the token of the payment, empty when it could not be opened.</summary>
        public string ePayBillFlash2(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip,
            string sAcctNo, float fAmount, string dStmtDate, bool bIsCredit)
        {
            try
            {
                return OpenEPay(UserID, Password, Retname, Retadd1, Retcity, Retstate, Retzip, sAcctNo, fAmount, dStmtDate, bIsCredit) ?? string.Empty;
            }
            catch (Exception ex)
            {
                Failed(ex);
                return string.Empty;
            }
        }

        /// <summary>
        /// The state of a token's payment. When the service cannot be asked, status is -1 and
        /// description the reason; a payment the user cancelled raises RemoveToken_UserCancelled.
        /// </summary>
        public IPayTokenResult ePayBillFlash2_Result(string token)
        {
            ePayTokenResult result = new ePayTokenResult { token = token };
            try
            {
                if (UseNewDevBillFlashSite)
                    using (com.handybilling.BillFlashService service = NewDevSite())
                        result.FillInResults(service.CheckEpayTokenStatus(string.Empty, token, string.Empty, string.Empty));
                else
                    using (com.billflash.BillFlashService service = Site())
                        result.FillInResults(service.CheckEpayTokenStatus(string.Empty, token, string.Empty, string.Empty));
            }
            catch (Exception ex)
            {
                Failed(ex);
                result.FillInResults(null, EPayStatusCheckFailed, ex.Message, false, this);
            }
            if (result.status == EPayStatusUserCancelled && RemoveToken_UserCancelled != null)
                RemoveToken_UserCancelled(token);
            return result;
        }

        public string ePayRemittanceList(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip)
        {
            return RemittanceList(UserID, Password, string.Empty, string.Empty);
        }

        public string ePayRemittanceListWithDate(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip, string dFromDate, string dToDate)
        {
            return RemittanceList(UserID, Password, dFromDate, dToDate);
        }

        /// <summary>Shows the statements of a return address.</summary>
        public bool eViewBillFlash2(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip)
        {
            return ShowSignedInPage(UserID, Password, "eView.aspx",
                "name", Retname, "address", Retadd1, "city", Retcity, "state", Retstate, "zip", Retzip);
        }

        /// <summary>
        /// The text of the node's first child element of that exact (case-sensitive) name; empty
        /// when it has none.
        /// </summary>
        [ComVisible(false)]
        public string GetInnerTextOfSpecificChildNode(XmlNode node, string childName)
        {
            foreach (XmlNode child in node.ChildNodes)
            {
                if (child.NodeType == XmlNodeType.Element && child.LocalName == childName)
                    return child.InnerText;
            }
            return string.Empty;
        }

        /// <summary>The service address of the chosen site.</summary>
        private string ServiceUrl
        {
            get
            {
                if (UseNewDevBillFlashSite)
                    return Settings.Default.NewDevBillFlashUrl;
                return UseLiveBillFlashSite ? Settings.Default.LiveBillFlashUrl : Settings.Default.DevBillFlashUrl;
            }
        }

        private com.billflash.BillFlashService Site()
        {
            return new com.billflash.BillFlashService { Url = ServiceUrl };
        }

        private com.handybilling.BillFlashService NewDevSite()
        {
            return new com.handybilling.BillFlashService { Url = ServiceUrl };
        }

        /// <summary>The session ID of a sign-in, or null (with the reason in BFError) when the service refuses it.</summary>
        private string SignIn(string userID, string password)
        {
            string sid;
            if (UseNewDevBillFlashSite)
                using (com.handybilling.BillFlashService service = NewDevSite())
                    sid = service.GetSid(userID, password);
            else
                using (com.billflash.BillFlashService service = Site())
                    sid = service.GetSid(userID, password);
            if (string.IsNullOrEmpty(sid))
            {
                BFError = "BillFlash refused the sign-in of " + userID + ": the user is not enrolled or the password is wrong.";
                return null;
            }
            BFError = string.Empty;
            return sid;
        }

        /// <summary>Signs in, gets a payment token and shows its payment page; the token, or null when the sign-in fails.</summary>
        private string OpenEPay(string userID, string password, string retName, string retAddress, string retCity, string retState, string retZip,
            string accountNo, float amount, string statementDate, bool isCredit)
        {
            string sid = SignIn(userID, password);
            if (sid == null)
                return null;
            string amountText = amount.ToString(CultureInfo.InvariantCulture);
            string token;
            if (UseNewDevBillFlashSite)
                using (com.handybilling.BillFlashService service = NewDevSite())
                    token = service.GetEpayToken(sid, accountNo, amountText, statementDate, isCredit, retName, retAddress, retCity, retState, retZip);
            else
                using (com.billflash.BillFlashService service = Site())
                    token = service.GetEpayToken(sid, accountNo, amountText, statementDate, isCredit, retName, retAddress, retCity, retState, retZip);
            ShowPage("ePay.aspx", "token", token);
            return token;
        }

        /// <summary>
        /// Asks for the token's state in the background and hands it to OnEPayTokenOperationCompleted
        /// (after RemoveToken_UserCancelled when the user cancelled the payment).
        /// </summary>
        private void CheckEPayTokenAsync(string token)
        {
            if (UseNewDevBillFlashSite)
            {
                com.handybilling.BillFlashService service = NewDevSite();
                service.CheckEpayTokenStatusCompleted += (sender, e) =>
                {
                    ePayTokenResult result = new ePayTokenResult { token = token };
                    if (e.Error != null)
                        result.FillInResults(null, EPayStatusCheckFailed, e.Error.Message, false, this);
                    else
                        result.FillInResults(e.Result);
                    service.Dispose();
                    EPayTokenChecked(result);
                };
                service.CheckEpayTokenStatusAsync(string.Empty, token, string.Empty, string.Empty);
            }
            else
            {
                com.billflash.BillFlashService service = Site();
                service.CheckEpayTokenStatusCompleted += (sender, e) =>
                {
                    ePayTokenResult result = new ePayTokenResult { token = token };
                    if (e.Error != null)
                        result.FillInResults(null, EPayStatusCheckFailed, e.Error.Message, false, this);
                    else
                        result.FillInResults(e.Result);
                    service.Dispose();
                    EPayTokenChecked(result);
                };
                service.CheckEpayTokenStatusAsync(string.Empty, token, string.Empty, string.Empty);
            }
        }

        private void EPayTokenChecked(ePayTokenResult result)
        {
            if (result.status == EPayStatusUserCancelled && RemoveToken_UserCancelled != null)
                RemoveToken_UserCancelled(result.token);
            if (OnEPayTokenOperationCompleted != null)
                OnEPayTokenOperationCompleted(result);
        }

        /// <summary>
        /// The account's payments as the XML of the service's reply (PaymentAPIReturnObject with a
        /// PaymentAPIRetValue for each payment); empty when the sign-in fails. The sign-in names the
        /// account, so the return address is not sent.
        /// </summary>
        private string RemittanceList(string userID, string password, string fromDate, string toDate)
        {
            try
            {
                string sid = SignIn(userID, password);
                if (sid == null)
                    return string.Empty;
                object reply;
                if (UseNewDevBillFlashSite)
                    using (com.handybilling.BillFlashService service = NewDevSite())
                        reply = service.CheckEpayTokenStatus(sid, string.Empty, fromDate, toDate);
                else
                    using (com.billflash.BillFlashService service = Site())
                        reply = service.CheckEpayTokenStatus(sid, string.Empty, fromDate, toDate);
                StringWriter text = new StringWriter(CultureInfo.InvariantCulture);
                new XmlSerializer(reply.GetType()).Serialize(text, reply);
                return text.ToString();
            }
            catch (Exception ex)
            {
                Failed(ex);
                return string.Empty;
            }
        }

        /// <summary>Signs in and shows a page of the site for the session (names and values of its query in pairs).</summary>
        private bool ShowSignedInPage(string userID, string password, string page, params string[] query)
        {
            try
            {
                string sid = SignIn(userID, password);
                if (sid == null)
                    return false;
                string[] sessionQuery = new string[query.Length + 2];
                sessionQuery[0] = "sid";
                sessionQuery[1] = sid;
                query.CopyTo(sessionQuery, 2);
                return ShowPage(page, sessionQuery);
            }
            catch (Exception ex)
            {
                return Failed(ex);
            }
        }

        /// <summary>
        /// Asks the caller to show a page of the chosen site (names and values of its query in
        /// pairs); when no handler shows it, the system's browser opens it.
        /// </summary>
        private bool ShowPage(string page, params string[] query)
        {
            StringBuilder url = new StringBuilder(new Uri(new Uri(ServiceUrl), page).AbsoluteUri);
            for (int i = 0; i < query.Length; i += 2)
                url.Append(i == 0 ? '?' : '&').Append(query[i]).Append('=').Append(Uri.EscapeDataString(query[i + 1] ?? string.Empty));
            OnShowInBrowserRequestedEventHandler handler = OnShowInBrowserRequested;
            if (handler == null || !handler(url.ToString()))
                System.Diagnostics.Process.Start(url.ToString());
            return true;
        }

        private bool Failed(Exception ex)
        {
            BFError = ex.Message;
            return false;
        }
    }
}
