/*
 * Defines an exception that writes to the error log as it is built, plus a database subclass that
 * only forwards to it. The message-only constructor logs the message. The message-plus-inner
 * constructor calls FormatException, which picks a formatter by the inner exception's exact
 * runtime type, fills mInnerText and mShortText, then logs the message and that detail as one
 * block. The parameterless and serialization constructors log nothing. ExceptionText and
 * ShortExceptionText only read the two fields, so they are empty unless a formatter set them.
 */
using System;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.Serialization.Formatters.Soap;
using BelriBex.Common.Logging;
using Advantage.Data.Provider;

namespace BelriBex.Common
{
    [Serializable]
    public class DashboardException : System.Exception
    {
        /// <summary>
        /// Only the formatters fill these fields. GetObjectData does not add them, so a
        /// deserialized instance keeps the empty initial values.
        /// </summary>
        string mInnerText = "";
        string mShortText = "";

        public string ExceptionText
        {
            get
            {
                return mInnerText;
            }
        }

        public string ShortExceptionText
        {
            get
            {
                return mShortText;
            }
        }

        protected DashboardException(SerializationInfo info, StreamingContext context)
            : base(info, context) { }

        public DashboardException()
           : base( string.Empty )
        {
            
        }

        /// <summary>
        /// Creates the exception and writes the message to the error log.
        /// </summary>
        /// <param name="message">Exception message</param>
        public DashboardException(string message)
            : base(message)
        {
            BelriBexLogging.WriteErrorLogFile(message);
        }

        /// <summary>
        /// inner must not be null, because FormatException reads its type straight away.
        /// </summary>
        public DashboardException(string message, System.Exception inner)
            : base(message, inner)
        {
            FormatException();
        }
        
        /// <summary>
        /// Unravel the exception to get the original error message. 
        /// To make searching the error log easier, the original error message
        /// is returned in the new exception and everything else goes to the
        /// error log.
        /// </summary>
        private void FormatException()
        {
            
            // Types are compared exactly with ==, so a class derived from SqlException or
            // AdsException falls through to the generic FormatInner.
            if (this.InnerException.GetType() == typeof(SqlException))
            {
                FormatInnerSQL();
            }
            else if (this.InnerException.GetType() == typeof(AdsException))
            {
                FormatInnerADV();
            }
            else if (this.InnerException.GetType() == typeof(DashboardException))
            {
                // do nothing with this. 
                // The exception was already formatted in the inner exception that threw it.
                mInnerText = "";
            }
            else
            {
                FormatInner();
            }

            // Worked layout: message "Load failed" with a SqlException inner logs the header,
            // "Load failed", then the SQL block. With a DashboardException inner, mInnerText is
            // empty, so only the header and the message are logged.
            string exceptions = "\r\nException:\r\n-------------------------\r\n" + this.Message + "\r\n" + mInnerText;

            BelriBexLogging.WriteErrorLogFile(exceptions);
        }

        private void FormatInner()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append("\r\nInner Exception:\r\n-------------------------\r\n");
            Exception ExceptionReference = InnerException;

            sb.Append("Inner Message: " + ExceptionReference.Message + "\r\n");
            sb.Append("Exception Type: " + ExceptionReference.GetType().FullName + "\r\n\r\n");
            sb.Append("Location:\r\n----------------------\r\n");
            sb.Append("Module:  " + ExceptionReference.Source + "\r\n");
            sb.Append("Source:  " + ExceptionReference.TargetSite.Name + "()\r\n\r\n");

            mInnerText = sb.ToString();
            // The short text is set only here and in FormatInnerSQL, so ShortExceptionText stays
            // empty for an AdsException or a nested DashboardException inner.
            mShortText = ExceptionReference.Message;
        }

        private void FormatInnerSQL()
        {
            string strError = "";
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append("\r\nInner Exception:\r\n-------------------------\r\n");

            SqlException sqlEx = (SqlException)InnerException;

            sb.Append("Inner Message:  " + sqlEx.Message + "\r\n");
            sb.Append("Error Number:   " + sqlEx.Number + "\r\n");

            // Each SqlError in the collection adds one line, so a batch that raised three errors
            // yields three lines. The Class property is labelled Severity.
            foreach (SqlError sqlError in sqlEx.Errors)
            {
                strError = "Message: " + sqlError.Message +
                    " Number:           " + sqlError.Number +
                    " Procedure:        " + sqlError.Procedure +
                    " Server:           " + sqlError.Server +
                    " Source:           " + sqlError.Source +
                    " State:            " + sqlError.State +
                    " Severity:         " + sqlError.Class +
                    " LineNumber:       " + sqlError.LineNumber;

                sb.Append(strError + "\r\n");
            }

            sb.Append("Exception Type:  " + sqlEx.GetType().FullName + "\r\n\r\n");
            sb.Append("Location:\r\n----------------------\r\n");
            sb.Append("Module:  " + sqlEx.Source + "\r\n");
            sb.Append("Source:  " + sqlEx.TargetSite.Name + "()\r\n\r\n");
            // Unlike FormatInner, the SQL and ADS blocks also include the inner stack trace.
            sb.Append("StackTrace:\r\n-------------------\r\n");
            sb.Append(sqlEx.StackTrace + "\r\n");

            mInnerText = sb.ToString();
            mShortText = sqlEx.Message;
        }

        private void FormatInnerADV()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append("\r\nInner Exception:\r\n-------------------------\r\n");

            AdsException advEx = (AdsException)InnerException;

            sb.Append("Inner Message:   " + advEx.Message + "\r\n");
            sb.Append("Error Number:    " + advEx.Number + "\r\n");
            sb.Append("Exception Type:  " + advEx.GetType().FullName + "\r\n\r\n");
            sb.Append("Location:\r\n----------------------\r\n");
            sb.Append("Module:          " + advEx.Source + "\r\n");
            sb.Append("Source:          " + advEx.TargetSite.Name + "()\r\n\r\n");
            sb.Append("StackTrace:\r\n-------------------\r\n");
            sb.Append(advEx.StackTrace + "\r\n");

            mInnerText = sb.ToString();
        }

        [System.Security.Permissions.SecurityPermission(
           System.Security.Permissions.SecurityAction.Demand,
           SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

    }

    [Serializable]
    public class DashboardDBException : DashboardException
    {
        /// <summary>
        /// Passes the resource string to the message-only base constructor, so even this
        /// parameterless form writes to the error log.
        /// </summary>
        public DashboardDBException() :
            base(Resource.DashboardException) { }

        public DashboardDBException(string message) :
            base(message) { }

        public DashboardDBException(string message, Exception inner) :
            base(message, inner) { }

        public DashboardDBException(SerializationInfo info, StreamingContext context) :
            base(info, context) { } 
    }

}
