using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// A provider of the libraries synchronized with the EMR.
    /// </summary>
    [ComVisible(false)]
    public class ProviderInfo
    {
        public string Code = "";
        public string FirstName = "";
        public string MiddleName = "";
        public string LastName = "";
    }
}
