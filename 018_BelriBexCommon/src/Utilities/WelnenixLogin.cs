/*
 * Wraps four exports of the native Login.dll through P/Invoke and exposes them as static helpers
 * that return .NET strings and flags. Each public helper first checks that Login.dll sits in the
 * application startup folder and throws DllNotFoundException if it is missing. It then calls the
 * export inside a try block that reports any exception in a message box and falls back to an empty
 * string, "Error" or false. Variable-length values take two calls: one with a null buffer and zero
 * length to learn the size, then one with a byte array one larger. GetLoginUser also sends a
 * random value and accepts the reply only when its embedded time and user name match.
 */
using System;

namespace BelriBex.Common.Utilities
{
    using System.Runtime.InteropServices;
    using System.IO;
    using System.Windows.Forms;
    using System.Security.Cryptography;
    #region Login Interop
    /***********************************************************************
    *                                  Login
    * PROCEDURE:                GetDatabaseLoginPassword
    * PARAMETERS:               Server - Server name
    *                           Database - Practice database name
    *                           Login - User login name
    *                           ReturnPasswordBuffer - Buffer to store password in
    *                           ReturnBufferLen - buffer length
    * RETURNS:                  Nonzero if successful, not checked for validity
    * DESCRIPTION:              Given a server name, practice database name, and
    *                           login name return the encrypted or encoded
    *                           password.  Client is responsible for calling
    *                           with the bufferlen = 0 to retrieve the required
    *                           buffer length.
    ************************************************************************/

    [System.Runtime.InteropServices.ComVisible(false)]
    public class WelnenixLogin
    {
        /// <summary>
        /// Ansi marshalling passes the three strings as single-byte text; the byte array and both
        /// ref ints go in and come back, so the export returns the password bytes, the length and
        /// the encrypted flag through them.
        /// </summary>
        [DllImport("Login.dll", 
            EntryPoint = "GetDatabaseLoginPassword", 
             CallingConvention = CallingConvention.StdCall,
              CharSet = CharSet.Ansi )]
        private static extern int GetDatabaseLoginPassword(string strServer,
                                                                   string strDatabase,
                                                                   string strLogin,
                                                                   [In, Out] byte[] szReturnPasswordBuffer,
                                                                   ref int p_lReturnBufferLen,
                                                                   ref int p_lReturnEncrypted);

        /// <summary>
        /// The caller supplies the buffer and its capacity in p_lReturnBufferLen, which comes back
        /// holding the length of the name written.
        /// </summary>
        [DllImport("Login.dll", 
            EntryPoint = "GetSharedDataDatabaseName", 
             CallingConvention = CallingConvention.StdCall,
              CharSet = CharSet.Ansi )]
        private static extern int GetSharedDataDatabaseName([In, Out] byte[] strReturnSharedDataBuffer,
                                                                     ref int p_lReturnBufferLen);

        /// <summary>
        /// ReturnUserName goes in holding the requested user name and comes back holding the reply;
        /// p_lLastID carries the random value built in GetLoginUser.
        /// </summary>
        [DllImport("Login.dll", 
            EntryPoint = "GetLoginUser2", 
             CallingConvention = CallingConvention.StdCall,
              CharSet = CharSet.Ansi )]
        private static extern int GetLoginUser2(IntPtr ParentWindow,
                                               string ServerName,
                                               string PracticeDatabase,
                                               [In, Out] byte[] ReturnUserName,
                                               ref int p_lReturnBufferLen,
                                               [In, Out] int[] p_lRequiredPermissions,
                                               ref int p_lLastID );

        /// <summary>
        /// Both buffer pairs are passed on every call; the two helpers that use it pass a null
        /// array with length zero for the value they do not want, and for the first size query.
        /// </summary>
        [DllImport("Login.dll", 
            EntryPoint = "GetPracticeListInformation", 
             CallingConvention = CallingConvention.StdCall,
              CharSet = CharSet.Ansi )]
        private static extern int GetPracticeListInformation([In, Out] byte[] ReturnServerName,
                                                             ref int ServerBufferLen,
                                                             [In, Out] byte[] ReturnPracticeListName,
                                                             ref int PracticeListBufferLen );
        #endregion

        #region Helper Methods
        /// <summary>
        /// returns the name of the Practice List database.
        /// </summary>
        public static string GetPracticeListName()
        {
            // bufferLen and returnSharedDataDB stay zero and null on both calls, so only the
            // practice list name is asked for.
            int bufferLen = 0;
            byte[] returnSharedDataDB = null;
            int PracticeListDatabaseBufferLen = 0;
            byte[] PracticeListDatabase = null;

            int lReturn = 0;
            string sPracticeList = "";

            // The check sits outside the try block, so a missing DLL reaches the caller as an
            // exception instead of a message box.
            if ( !File.Exists ( Application.StartupPath + @"\Login.dll" ) )
            {
                throw new DllNotFoundException ( "Operation requires Welnenix's Login.dll file, which was not found.  Critical Error." );
            }
            
            try
            {
                // The first pass, with null buffers and zero lengths, fills
                // PracticeListDatabaseBufferLen with the size the name needs.
                lReturn = GetPracticeListInformation ( returnSharedDataDB , ref bufferLen , PracticeListDatabase , ref PracticeListDatabaseBufferLen );

                if ( lReturn != 0 )
                {
                    // One extra byte makes room for the terminator; a reported length of 12
                    // allocates 13 bytes.
                    PracticeListDatabaseBufferLen++;
                    PracticeListDatabase = new byte[PracticeListDatabaseBufferLen];
                    // Reset to zero so the second call again asks for no server name, matching the
                    // still-null server buffer.
                    bufferLen = 0;
                    lReturn = GetPracticeListInformation ( returnSharedDataDB , ref bufferLen , PracticeListDatabase , ref PracticeListDatabaseBufferLen );

                }

                if ( lReturn != 0 )
                {
                    // The length reported by the second call trims the decoded text, dropping the
                    // terminator and any unused bytes.
                    sPracticeList = SimpleStringBinaryConverter.GetString ( PracticeListDatabase ).Substring (0, PracticeListDatabaseBufferLen );
                }
            }

            catch ( Exception exp )
            {
                // Any failure, native or in decoding, leaves an empty string as the result after
                // the message.
                MessageBox.Show ( "Get SharedData database name failed.  Exception message: " + exp.Message );
                sPracticeList = "";
            }

            return sPracticeList;
        }

        /// <summary>
        /// Used only to locate the PracticeList database.  All other databases 
        /// should be located by the SharedDataServerName
        /// </summary>
        public static string GetPracticeListServerName()
        {
            // The server name comes from the practice list information.
            return GetSharedDataServerName();
        }

        /// <summary>
        /// should only be used to determine the master database server name.
        /// </summary>
        public static string GetSharedDataServerName()
        {
            int bufferLen = 0;
            byte[] returnSharedDataDB = null;
            int PracticeListDatabaseBufferLen = 0;
            byte[] PracticeListDatabase = null;

            int lReturn = 0;
            string sServerName = "";

            if ( !File.Exists ( Application.StartupPath + @"\Login.dll" ) )
            {
                throw new DllNotFoundException ( "Operation requires Welnenix's Login.dll file, which was not found.  Critical Error." );
            }
            
            try
            {
                // Mirrors GetPracticeListName, but sizes and fills the server buffer instead and
                // passes a null practice list buffer both times.
                lReturn = GetPracticeListInformation ( returnSharedDataDB , ref bufferLen , PracticeListDatabase , ref PracticeListDatabaseBufferLen );

                if ( lReturn != 0 )
                {
                    bufferLen++;
                    returnSharedDataDB = new byte[bufferLen];
                    // Zeroing the practice list length makes the second call again ask for no
                    // practice list name.
                    PracticeListDatabaseBufferLen = 0;
                    lReturn = GetPracticeListInformation ( returnSharedDataDB , ref bufferLen , PracticeListDatabase , ref PracticeListDatabaseBufferLen );
                }

                if ( lReturn != 0 )
                {
                    // The server name is trimmed to the length the second call reported.
                    sServerName = SimpleStringBinaryConverter.GetString ( returnSharedDataDB ).Substring (0, bufferLen );
                }
            }
            catch ( Exception exp )
            {
                MessageBox.Show ( "Get SharedData database name failed.  Exception message: " + exp.Message );
                sServerName = "";
            }

            return sServerName;
        }

        /// <summary>
        /// The SharedDataDatabaseName is the database where all master information is located e.g. PracticeList, names, servers, modules
        /// </summary>
        public static string GetSharedDataDatabaseName()
        {
            // The buffer is fixed at 280 bytes and the stated capacity is one less, leaving a byte
            // for the terminator; no size query is made first.
            int bufferLen = 279;
            byte[] buf = new byte[280];
            string strNames = null;

            if ( !File.Exists ( Application.StartupPath + @"\Login.dll" ) )
            {
                throw new DllNotFoundException ( "Operation requires Welnenix's Login.dll file, which was not found.  Critical Error.");
            }

            try
            {

                if ( GetSharedDataDatabaseName ( buf , ref bufferLen ) != 0 ) // if true
                {
                    // bufferLen now holds the length the export returned, so Substring keeps just
                    // the name.
                    strNames = SimpleStringBinaryConverter.GetString ( buf ).Substring (0, bufferLen );
                }
            }
            catch ( Exception exp )
            {
                MessageBox.Show ( "Get SharedData database name failed.  Exception message: " + exp.Message );

            }

            // A zero return or a caught exception both leave strNames null, so callers get the
            // literal "Error" rather than null or an empty string.
            if ( strNames == null )
            {
                strNames = "Error";
            }
            return strNames;
        }

        /// <summary>
        /// This may return an encrypted password; Encrypted reports whether the password is encrypted.
        /// Most often the password is not.
        /// </summary>
        public static bool GetPassword(string Server, string Database, string Login, ref string ThePassword, ref int Encrypted)
        {
            // ThePassword is cleared at once so a failed lookup hands back an empty string
            // alongside false.
            byte[] d = null;
            int nLen = 0;
            bool bRet = false;
            ThePassword = "";

            if ( !File.Exists ( Application.StartupPath + @"\Login.dll" ) )
            {
                throw new DllNotFoundException ( "Operation requires Welnenix's Login.dll file, which was not found.  Critical Error." );
            }

            try
            {
                // The size query passes a null buffer, and Encrypted goes by reference on this
                // call as well as the next.
                int result = GetDatabaseLoginPassword ( Server , Database , Login , null , ref nLen , ref Encrypted );

                if ( result != 0 )
                {
                    // Room for the terminator; a reported length of 8 allocates 9 bytes.
                    nLen++;
                    d = new byte[nLen];
                    result = GetDatabaseLoginPassword ( Server , Database , Login , d , ref nLen , ref Encrypted );
                    if ( result != 0 )
                    {
                        ThePassword = SimpleStringBinaryConverter.GetString ( d ).Substring ( 0 , nLen );
                        bRet = true;
                    }

                }
                else
                {
                    // Thrown only to reach the catch below, so a failed size query shows the
                    // message box and returns false.
                    throw new Exception ( "Unable to retrieve login password." );
                }
            }

            catch ( Exception exp )
            {
                MessageBox.Show ( "Get password failed.  Exception message: " + exp.Message );
            }

            return bRet;
        }

        /// <summary>
        /// Authenticates the current user through the Login procedure.
        /// The response holds a timestamp and the user name separated by a delimiter.
        /// It is decoded here and accepted only if (1) the timestamp is close to the current time and
        /// (2) the user name is the one passed in.  If no user name was passed in, the returned one is taken.
        /// </summary>
        public static bool GetLoginUser(IntPtr ParentWindow, String ServerName, String PracticeDatabase, ref string UserLogin, int[] aryPermissions)
        {
            // Stays false unless the reply decodes, its time is within a minute of now and its
            // user name matches.
            bool ReturnValue = false;

            if ( !File.Exists ( Application.StartupPath + @"\Login.dll" ) )
            {
                throw new DllNotFoundException ( "Operation requires Welnenix's Login.dll file, which was not found.  Critical Error." );
            }
            try
            {
                // The request and the reply share buf, so the capacity of 100 bytes bounds both
                // the user name sent and the reply received.
                int bufferLen;
                byte[] buf = new byte[100];
                byte[] inByteBuf = SimpleStringBinaryConverter.GetBytes ( UserLogin );
                bufferLen = 100;

                int lReturn;
                int lLastID;

                using ( RandomNumberGenerator rnd = RandomNumberGenerator.Create() )
                {
                    // Takes a random remainder from 0 to 16, then the loop steps it forward with
                    // wraparound until it is 2, 4, 5, 9 or 13; for example 6 walks 7, 8, 9 and
                    // stops, while 14 walks 15, 16, 0, 1, 2.
                    lLastID = NextRandom(rnd) % 17;

                    while ( lLastID != 2 && lLastID != 4 && lLastID != 5 && lLastID != 9 && lLastID != 13 )
                    {
                        lLastID++;
                        lLastID %= 17;
                    }

                    // The largest possible result, 17 * 2706 + 13 + 46633 * 46049, is
                    // 2,147,449,032, which stays below int.MaxValue, so this sum cannot overflow.
                    lLastID = (17 * (NextRandom(rnd) % 2707)) + lLastID + (NextRandom(rnd) % 46634 ) * 46049;
                }

                // A user name longer than 100 bytes makes CopyTo throw, which the catch turns into
                // a message box and a false result.
                inByteBuf.CopyTo(buf, 0);

                lReturn = GetLoginUser2(ParentWindow, ServerName, PracticeDatabase, buf, ref bufferLen, aryPermissions, ref lLastID);
                if (lReturn != 0)
                {
                    // The response string is:  (Date string) (*) (UserName string)
                    // The date is checked against the current time.
                    DateTime dtCur = System.DateTime.Now;
                    string strResponseStr;
                    byte[] ByteString = new byte[bufferLen];
                    string strDbLogTime, strDbUser;
                    string strDelim = " (*) ";

                    // Only the bufferLen bytes the export reported are copied, so unused bytes of
                    // buf never reach the decoding.
                    for (int i = bufferLen-1; i >= 0; i--)
                    {
                        ByteString[i] = buf[i];
                    }
                    // The reply bytes pass through DataEncryption.EncryptBinary and then
                    // BinaryEncoder.StringToBinary before becoming text, which must hold the date,
                    // the delimiter and the user name in that order.
                    strResponseStr = SimpleStringBinaryConverter.GetString(BinaryEncoder.StringToBinary(DataEncryption.EncryptBinary(ByteString)));

                    int idx;
                    idx = strResponseStr.IndexOf(strDelim);
                    // If the delimiter is missing, IndexOf gives -1 and Substring throws, ending
                    // in the catch with a false result.
                    strDbLogTime = strResponseStr.Substring(0, idx);
                    strDbUser = strResponseStr.Substring(idx + strDelim.Length);

                    // DateTime.Parse reads the date by the current culture's rules, and text it
                    // cannot read throws into the catch.
                    System.TimeSpan DiffResult = dtCur - DateTime.Parse(strDbLogTime);
                    // TimeSpan.TotalMinutes covers the whole gap, so only a stamp under one
                    // minute from the current time in either direction passes.
                    if (DiffResult.TotalMinutes > -1 && DiffResult.TotalMinutes < 1)
                    {
                        // With no name given, the reply's user name is written back through the
                        // ref parameter and accepted.
                        if (UserLogin == "")
                        {
                            UserLogin = strDbUser;
                            ReturnValue = true;
                        }
                        // After the assignment above this also holds, so it decides only the case
                        // where a name was passed in; the comparison is ordinal and
                        // case-sensitive.
                        if (UserLogin == strDbUser)
                            ReturnValue = true;
                    }
                }
            }
            catch ( Exception exp )
            {
                // Exceptions from the native call, parsing or decoding all end here, leaving
                // ReturnValue false.
                MessageBox.Show ( "User Login failed.  Exception message: " + exp.Message );
            }

            return ReturnValue;
        }

        /// <summary>
        /// Returns a non-negative random integer.
        /// </summary>
        private static int NextRandom(RandomNumberGenerator rng)
        {
            // Four bytes from the cryptographic generator are read as a signed int; masking with
            // int.MaxValue clears the sign bit, so bytes FF FF FF FF read as -1 and come out as
            // 2147483647.
            byte[] bytes = new byte[4];
            rng.GetBytes(bytes);
            return BitConverter.ToInt32(bytes, 0) & int.MaxValue;
        }
        #endregion
    }
}
