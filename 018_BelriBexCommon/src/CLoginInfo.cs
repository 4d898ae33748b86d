using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// The server, database and login of one of the HL7 interface's databases (practice or shared).
    /// </summary>
    [ComVisible(false)]
    public class CLoginInfo
    {
        public string Server = "";
        public string Database = "";
        public string LoginName = "";
        public string Password = "";

        public CLoginInfo()
        {
        }
    }
}
