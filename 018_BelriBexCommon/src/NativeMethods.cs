/*
 * Passes a computer name, host, message and port to the DoSendMessage export of SndMsg.dll and
 * returns its integer result unchanged.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    /// <summary>
    /// The NativeMethods class is designed to provide 32 bit C++ methods
    /// that can be called when the OS is x64
    /// </summary>
    public class NativeMethods
    {
        /// <summary>
        /// The Cdecl calling convention must match how the export was built, or the stack is
        /// cleaned up wrongly after the call.
        /// </summary>
        [DllImport("SndMsg.dll", CallingConvention = CallingConvention.Cdecl)]
        static extern int DoSendMessage(StringBuilder sComputerName, StringBuilder sHost, StringBuilder sMessage, int nPort);

        public static int SendMessageToUser(string computerName, string host, string message, int port)
        {
            try
            {
                StringBuilder sbComputerName = new StringBuilder(computerName);
                StringBuilder sbHost = new StringBuilder(host);
                StringBuilder sbMessage = new StringBuilder(message);

                return DoSendMessage(sbComputerName, sbHost, sbMessage, port);
            }
            catch (Exception ex)
            {
                // A failure is logged twice: once here as the bare message, then again as a
                // formatted block by the DashboardException constructor.
                BelriBexLogging.WriteErrorLogFile(ex.Message);
                throw new DashboardException("Error sending message to user : ", ex);
            }
            
        }
    }

}
