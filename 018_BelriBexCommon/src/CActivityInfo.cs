using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// The last activity of an HL7 connection: when it last ran and how many messages it handled.
    /// </summary>
    [ComVisible(false)]
    public class CActivityInfo
    {
        public string ConnectionName = "";
        public DateTime LastActivity = DateTime.MinValue;
        public int MessageCount;

        public CActivityInfo()
        {
        }
    }
}
