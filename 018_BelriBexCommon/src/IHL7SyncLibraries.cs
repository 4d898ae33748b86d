using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Reads the libraries that are synchronized between systems.
    /// </summary>
    [ComVisible(false)]
    public interface IHL7SyncLibraries
    {
        /// <summary>
        /// Reads every provider from the library.
        /// </summary>
        List<ProviderInfo> GetAllProviders();

        List<ProcedureCode> GetAllProcedureCodes();

        List<DiagnosisCode> GetAllDiagnosisCodes();

        List<Facility> GetAllFacilities();
    }
}
