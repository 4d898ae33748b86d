using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// A diagnosis code of the libraries synchronized with the EMR.
    /// </summary>
    [ComVisible(false)]
    public class DiagnosisCode
    {
        public string Code = "";
        public string Description = "";
    }
}
