using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// The repeat pattern of a repeating appointment.
    /// </summary>
    [ComVisible(false)]
    public class CRepeatInfo
    {
        public int RepeatID;
        public DateTime StartDate = DateTime.MinValue;
        public DateTime EndDate = DateTime.MaxValue;
        public string Frequency = "";
        public int Interval = 1;

        public CRepeatInfo()
        {
        }
    }
}
