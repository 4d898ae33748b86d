// The integration entry points (missing from the tree; written from the caller, 019 MainForm.cs
// btEligTest_ItemClick, which sends the eligibility request "test001").
using System;
using System.Globalization;
using CMLibrary;

namespace RCMIntegration
{
    public static class Integrator
    {
        /// <summary>
        /// Sends an eligibility request for the current practice through the PMS back end's
        /// EVHandler: the appointment, patient, case and insurance code go into a CMLibrary.EVRequest;
        /// quiet runs it with nobody to answer questions. The last four say whom to ask about:
        /// policy or tax id, NPI, payer id and the first date of service (yyyyMMdd). True when the
        /// handler reports the request completed ("Request Completed"); False when the practice is not
        /// the current one, a detail is missing or the date is not a date, no back end is loaded, or
        /// the handler answers with the reason the request stopped or the request throws.
        /// </summary>
        public static bool EV_SendRequest(string practicePMSID, int apptID, string patientID, int caseID, string insuranceCode,
            bool quiet, string policyID, string npi, string payerID, string firstServiceDate)
        {
            if (Declares.practice == null || !string.Equals(Declares.practice.PMSID, practicePMSID, StringComparison.OrdinalIgnoreCase))
                return false;
            if (string.IsNullOrWhiteSpace(policyID) || string.IsNullOrWhiteSpace(npi) || string.IsNullOrWhiteSpace(payerID))
                return false;
            DateTime dos;
            if (!DateTime.TryParseExact(firstServiceDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dos))
                return false;
            if (Declares.myPMS == null || Declares.myPMS.EVHandler == null)
                return false;

            var request = new EVRequest
            {
                ApptID = apptID,
                PatientID = patientID ?? "",
                CaseID = caseID,
                InsuranceCode = insuranceCode ?? ""
            };
            try
            {
                return Declares.myPMS.EVHandler.RunRequest(request, quiet) == "Request Completed";
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
