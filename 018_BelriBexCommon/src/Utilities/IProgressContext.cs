/*
 * A COM-hidden callback for reporting numeric progress and status text, with a reset.
 */
using System.Runtime.InteropServices;

namespace BelriBex.Common.Utilities
{
    [ComVisible(false)]
    public interface IProgressContext
    {
        void UpdateProgress(double progress);
        void UpdateStatus(string status);    
        void Reset();
    }
}
