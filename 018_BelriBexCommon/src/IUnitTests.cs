using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Runs the built-in tests.
    /// </summary>
    [ComVisible(false)]
    public interface IUnitTests
    {
        /// <summary>
        /// Runs every built-in test.
        /// </summary>
        void RunAllTests();
    }
}
