/*
 * COM-visible, read-write view of a payment result. It holds a status code, description,
 * confirmation and account identifiers, date, float amount, memo and message texts, transaction
 * type, masked and full account numbers, check number and token. ePayTokenResult implements it.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.BillFlash
{
    [ComVisible(true)]
    [Guid("64D9AD67-5793-4160-BE91-4EA953D4F2EC")]
    public interface IPayTokenResult
    {
       int status { get; set; }
       string description { get; set; }
       string confirmation_id { get; set; }
       string account_no { get; set; }
       DateTime date { get; set; }
       float amount { get; set; }
       string internal_memo { get; set; }
       string customer_message { get; set; }
        string TransactionType { get; set; }
        string MaskedActNum { get; set; }
        string AccountNumber { get; set; }
        string CheckNumber { get; set; }
        string token { get; set; }
    }
}
