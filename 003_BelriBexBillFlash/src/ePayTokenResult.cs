/*
 * Holds one payment result and exposes it to COM only through IPayTokenResult. The constructor
 * sets defaults, then one of three internal FillInResults overloads copies data in. Two take the
 * PaymentAPIReturnObject proxy type from either the billflash or the handybilling namespace, and
 * the third reads a PaymentAPIRetValue element from an XmlDocument. Each overload sets status and
 * description unconditionally and uses only the first return value. It overwrites a field only
 * when the source text is non-empty and, for amount and date, parses, so defaults or earlier
 * values survive missing data.
 */
using System;
using System.Runtime.InteropServices;
using BelriBex.BillFlash.com.billflash;
using BelriBex.BillFlash.com.handybilling;
using System.Xml;

namespace BelriBex.BillFlash
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients see only IPayTokenResult. ccType and ePayMethod
    /// are not in that interface, so COM callers cannot reach them through it.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("28C1DDCC-C8CF-4c01-9381-AD0E26734608")]
    [ComVisible(true)]
    public class ePayTokenResult : IPayTokenResult
    {
        public int status { get; set; }
        public string description { get; set; }
        public string confirmation_id { get; set; }
        public string account_no { get; set; }
        public DateTime date { get; set; }
        public float amount { get; set; }
        public string internal_memo { get; set; }
        public string customer_message { get; set; }
        public string ccType { get; set; }
        public string ePayMethod { get; set; }
        public string TransactionType { get; set; }
        public string MaskedActNum { get; set; }
        public string AccountNumber { get; set; }
        public string CheckNumber { get; set; }
        public string token { get; set; }

        /// <summary>
        /// TransactionType, MaskedActNum, AccountNumber, CheckNumber, ccType and ePayMethod are not
        /// set here and stay null until a FillInResults overload finds a non-empty value for them.
        /// date starts at DateTime.MinValue, so a result with no parsable date can be told apart.
        /// </summary>
        public ePayTokenResult()
        {
            status = 0;
            description = string.Empty;
            confirmation_id = string.Empty;
            account_no = string.Empty;
            date = DateTime.MinValue;
            amount = 0;
            internal_memo = string.Empty;
            customer_message = string.Empty;
            token = string.Empty;
        }

        /// <summary>
        /// Fills from the billflash proxy return object. result must be non-null, because its
        /// Status is read at once.
        /// </summary>
        [ComVisible(false)]
        internal void FillInResults(BelriBex.BillFlash.com.billflash.PaymentAPIReturnObject result)
        {
            status = result.Status;
            description = result.Description;
            // A null or empty Data array leaves every field except status and description at its
            // current value.
            if (result.Data != null && result.Data.Length > 0)
            {
                com.billflash.PaymentAPIRetValue data = result.Data[0];

                float newAmount = 0;
                // TryParse writes 0 to newAmount on failure, so the assignment is guarded to keep
                // the prior amount. For example, "12.50" gives 12.5 and "abc" leaves amount
                // unchanged. The parse uses the current culture's number format.
                if (!string.IsNullOrEmpty(data.Amount) && float.TryParse(data.Amount, out newAmount))
                {
                    amount = newAmount;
                }
                DateTime newDate = DateTime.MinValue;
                // On failure TryParse yields DateTime.MinValue, and the guard keeps the existing
                // date instead.
                if (!string.IsNullOrEmpty(data.Date) && DateTime.TryParse(data.Date, out newDate))
                {
                    date = newDate;
                }
                if (!string.IsNullOrEmpty(data.ConfirmationId))
                {
                    confirmation_id = data.ConfirmationId;
                }
                if (!string.IsNullOrEmpty(data.AccountNo))
                {
                    account_no = data.AccountNo;
                }
                if (!string.IsNullOrEmpty(data.InternalMemo))
                {
                    internal_memo = data.InternalMemo;
                }
                if (!string.IsNullOrEmpty(data.CustomerMessage))
                {
                    customer_message = data.CustomerMessage;
                }
                if (!string.IsNullOrEmpty(data.ccType))
                {
                    ccType = data.ccType;
                }
                if (!string.IsNullOrEmpty(data.ePayMethod))
                {
                    ePayMethod = data.ePayMethod;
                }
            }
        }

        /// <summary>
        /// Same steps as the billflash overload, applied to the separate handybilling proxy types,
        /// so any change to one overload needs the same change in the other.
        /// </summary>
        [ComVisible(false)]
        internal void FillInResults(BelriBex.BillFlash.com.handybilling.PaymentAPIReturnObject result)
        {
            status = result.Status;
            description = result.Description;
            if (result.Data != null && result.Data.Length > 0)
            {
                com.handybilling.PaymentAPIRetValue data = result.Data[0];

                float newAmount = 0;
                if (!string.IsNullOrEmpty(data.Amount) && float.TryParse(data.Amount, out newAmount))
                {
                    amount = newAmount;
                }
                DateTime newDate = DateTime.MinValue;
                if (!string.IsNullOrEmpty(data.Date) && DateTime.TryParse(data.Date, out newDate))
                {
                    date = newDate;
                }
                if (!string.IsNullOrEmpty(data.ConfirmationId))
                {
                    confirmation_id = data.ConfirmationId;
                }
                if (!string.IsNullOrEmpty(data.AccountNo))
                {
                    account_no = data.AccountNo;
                }
                if (!string.IsNullOrEmpty(data.InternalMemo))
                {
                    internal_memo = data.InternalMemo;
                }
                if (!string.IsNullOrEmpty(data.CustomerMessage))
                {
                    customer_message = data.CustomerMessage;
                }
                if (!string.IsNullOrEmpty(data.ccType))
                {
                    ccType = data.ccType;
                }
                if (!string.IsNullOrEmpty(data.ePayMethod))
                {
                    ePayMethod = data.ePayMethod;
                }
            }
        }



        /// <summary>
        /// XML variant. status and description come from the parameters, not the document. If doc
        /// is null or bContainsRetValue is false, only those two fields change. billFlashObj must
        /// be non-null once a PaymentAPIRetValue element is found, since every child lookup goes
        /// through it.
        /// </summary>
        [ComVisible(false)]
        internal void FillInResults(System.Xml.XmlDocument doc, int status, string description, bool bContainsRetValue, BillFlash billFlashObj)
        {
            // this. is required because the parameters status and description shadow the
            // properties of the same names.
            this.status = status;
            this.description = description;
            if (doc != null)
            {
                if (bContainsRetValue)
                {
                    // GetElementsByTagName searches all descendants of the document by exact,
                    // case-sensitive name in document order, so a nested PaymentAPIRetValue
                    // anywhere in the document can be the one chosen.
                    XmlNodeList retListNoticeDetails = doc.GetElementsByTagName("PaymentAPIRetValue");
                    if (retListNoticeDetails != null && retListNoticeDetails.Count > 0)
                    {
                        XmlNode paymentValue = retListNoticeDetails[0];
                        // Each field is read by child element name from that first
                        // PaymentAPIRetValue node, and sTmp is reused for every lookup.
                        string sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "Amount");

                        float newAmount = 0;
                        // Same guarded parse as the proxy overloads: an empty or unparsable Amount
                        // keeps the prior amount.
                        if (!string.IsNullOrEmpty(sTmp) && float.TryParse(sTmp, out newAmount))
                        {
                            amount = newAmount;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "Date");
                        DateTime newDate = DateTime.MinValue;
                        if (!string.IsNullOrEmpty(sTmp) && DateTime.TryParse(sTmp, out newDate))
                        {
                            date = newDate;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "ConfirmationId");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            confirmation_id = sTmp;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "AccountNo");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            account_no = sTmp;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "InternalMemo");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            internal_memo = sTmp;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "CustomerMessage");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            customer_message = sTmp;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "ccType");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            ccType = sTmp;
                        }
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "ePayMethod");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            ePayMethod = sTmp;
                        }
                        // TransactionType
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "TransactionType");
                        // Only this overload fills TransactionType, MaskedActNum, AccountNumber
                        // and CheckNumber, so results built from the proxy overloads leave these
                        // four null.
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            TransactionType = sTmp;
                        }
                        // MaskedActNum
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "MaskedActNum");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            MaskedActNum = sTmp;
                        }
                        // AccountNumber
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "AccountNumber");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            AccountNumber = sTmp;
                        }
                        // CheckNumber
                        sTmp = billFlashObj.GetInnerTextOfSpecificChildNode(paymentValue, "CheckNumber");
                        if (!string.IsNullOrEmpty(sTmp))
                        {
                            CheckNumber = sTmp;
                        }
                    }
                }
            }
        }
    }
}
