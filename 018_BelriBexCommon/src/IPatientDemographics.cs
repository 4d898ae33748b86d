/*
 * Reads patient demographics into a typed Patient dataset, toggles caching and lists patient
 * identifiers.
 */
using System;
using System.Collections.Specialized;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads patient demographics from the practice database.
    /// </summary>
    [ComVisible(false)]
    public interface IPatientDemographics
    {
        void GetPatient(String PatientID, int CaseID, DataSets.Patient Patientds);

        void CachePatientData(bool bOn);

        void GetPatientList(StringCollection PatientList);

        /// <summary>
        /// Overload that only lists patients from the given start date.
        /// </summary>
        void GetPatientList(StringCollection PatientList, DateTime dtStartFromDate);
    }
}
