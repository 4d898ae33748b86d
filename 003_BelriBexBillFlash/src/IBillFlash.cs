/*
 * Declares the COM-visible contract for the BillFlash component. It has a read-write string
 * BFError, two bool site-selection flags, and operations that mostly take a user ID and password.
 * Some also take a retailer name and address, an account number, a float amount or date strings.
 * Most operations return bool. ePayBillFlash2 and the two remittance-list calls return string, and
 * ePayBillFlash2_Result takes a string token and returns an IPayTokenResult.
 */
using System.Runtime.InteropServices;

namespace BelriBex.BillFlash
{
    /// <summary>
    /// The fixed Guid gives COM clients a stable interface ID. This interface keeps the default
    /// dual layout, so reordering, inserting or removing members shifts the vtable and breaks
    /// clients that are already compiled.
    /// </summary>
    [ComVisible(true)]
    [Guid("8CFE0B50-F73B-4526-8DCD-BE156270D5BD")]
    public interface IBillFlash
    {
        string BFError { get;set;}

        bool SignInToBillFlash(string UserID, string Password);

        bool EnrollInBillFlash();

        bool eApproveInBillFlash(string UserID, string Password);
        bool eViewBillFlash(string UserID, string Password);
        bool DownloadReportsFromBillFlash(string UserID, string Password);

        bool AutoUploadFileToBillFlash(string UserID, string Password, string UploadFile);
        bool AutoeViewInBillFlash(string UserID, string Password, string sAcctNo);
        bool ePayBillFlash(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip, string sAcctNo, float fAmount, string dStmtDate);
        bool eReportBillFlash(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip);
        bool UseLiveBillFlashSite { get; set; }

        bool UseNewDevBillFlashSite { get; set; }

        string ePayBillFlash2(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip, 
            string sAcctNo, float fAmount, string dStmtDate, bool bIsCredit);

        IPayTokenResult ePayBillFlash2_Result(string token);

        string ePayRemittanceList(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip);

        string ePayRemittanceListWithDate(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip, string dFromDate, string dToDate);

        bool eViewBillFlash2(string UserID, string Password, string Retname,
            string Retadd1, string Retcity, string Retstate, string Retzip);
    }
}
