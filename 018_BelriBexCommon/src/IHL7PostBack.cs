using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Posts a transaction received over HL7.
    /// </summary>
    [ComVisible(false)]
    public interface IHL7PostBack
    {
        /// <summary>
        /// Returns whether the received transaction was posted.
        /// </summary>
        bool PostTransaction(CHL7PostData PostData);
    }
}
