using System;
using System.Text;

using System.Runtime.InteropServices;

using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    /// <summary>
    /// This class is designed to access a standard ini file. All methods
    /// within this class are static.
    /// </summary> 
    public sealed class IniFile
    {
        /// <summary>
        /// Shared static state; all callers read from the last path that was assigned.
        /// </summary>
        static string filePath;

        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section,
            string key, string def, StringBuilder retVal, int size,
            string filePath);

        /// <summary>
        /// constructor 
        /// </summary>
        private IniFile()
        {
            
        }

        /// <summary>
        /// This property defines the Ini file you are going to access.
        /// Set this property before reading any values. 
        /// </summary> 
        public static string FilePath
        {
            get
            {
                return filePath;
            }
            set
            {
                filePath = value;
            }
        }
        
        public static string IniReadValue(string section, string key)
        {
            try
            {
                // Values longer than 254 characters come back truncated because the buffer has
                // room for 255 including the terminator.
                StringBuilder temp = new StringBuilder(255);
                // A missing key, section or file gives the empty default rather than an error.
                int i = GetPrivateProfileString(section, key, "",
                    temp, 255, FilePath);
                return temp.ToString();
            }
            catch (Exception ex)
            {
                throw new DashboardException(Resource.ErrorReadingINI, ex);
            }
        }
    }
}
