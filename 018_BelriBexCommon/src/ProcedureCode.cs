using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// A procedure code of the libraries synchronized with the EMR.
    /// </summary>
    [ComVisible(false)]
    public class ProcedureCode
    {
        public string Code = "";
        public string Description = "";
    }
}
