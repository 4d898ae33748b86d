using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Resolves dashboard date options.
    /// </summary>
    [ComVisible(false)]
    public interface IDashboardDateOptions
    {
        /// <summary>
        /// Returns the option text stored for a date option identifier.
        /// </summary>
        String GetOptionForId(Guid dateOptionId);
    }
}
