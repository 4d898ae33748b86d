/*
 * Defines an ApplicationException for the HL7 layer that writes itself to the error log when it is
 * built with a message or with a wrapped exception. With an inner exception, the constructor
 * chooses a formatter by the inner exception's exact runtime type: SQL Server, Advantage, a nested
 * HL7Exception, or anything else. The chosen formatter builds a text block, exposed as
 * ExceptionText, and sometimes a short message, exposed as ShortExceptionText. The outer message
 * plus that block is then logged. HL7DBException reuses the same constructors, so it logs the same
 * way.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using Advantage.Data.Provider;
using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    [ComVisible(false)]
    public class HL7Exception : ApplicationException
    {
        /// <summary>
        /// Formatted inner-exception block; stays empty for the parameterless and message-only
        /// constructors and when the inner exception is itself an HL7Exception.
        /// </summary>
        string mInnerText = "";
        /// <summary>
        /// Set only by FormatInner and FormatInnerSQL, so the Advantage path leaves it empty.
        /// </summary>
        string mShortText = "";

        public string ExceptionText { get { return mInnerText; } }
        public string ShortExceptionText { get { return mShortText; }}

        /// <summary>
        /// Uses an empty message and writes nothing to the log.
        /// </summary>
        public HL7Exception() 
            : base("")
        {
        }

        /// <summary>
        /// The log entry is written at construction, so creating this exception writes to the log
        /// even if it is never thrown.
        /// </summary>
        public HL7Exception(string message)
            : base(message)
        {
            BelriBex.Common.Logging.BelriBexLogging.WriteErrorLogFile(message);
        }

        public HL7Exception(string message, Exception inner)
            : base(message, inner)
        {
            // Runs inside the constructor; FormatException reads InnerException.GetType()
            // directly, so inner must not be null here.
            FormatException();
        }

        /// <summary>
        /// Formats a custom error message if this is a caught exception
        /// </summary>
        private void FormatException()
        {
            Type exceptionType;

            exceptionType = this.InnerException.GetType();

            // Comparison is by exact type, so subclasses go to FormatInner; an HL7DBException as
            // inner, for example, is not an exact HL7Exception match and is formatted in full.
            if (this.InnerException.GetType() == typeof(System.Data.SqlClient.SqlException))
            {
                FormatInnerSQL();
            }
            else if (this.InnerException.GetType() == typeof(AdsException))
            {
                FormatInnerADV();
            }
            else if (this.InnerException.GetType() == typeof(HL7Exception))
            {
                // don't write since this is actually an HL7Exception
                // which means that this has already been done further in the
                // process
                mInnerText = "";
            }
            else
            {
                FormatInner();
            }

          
            
            // The log entry is a header, the outer message, and then the inner block, which is
            // empty for a nested HL7Exception.
            string doc = "\r\nException:\r\n-------------------------\r\n"
                      + this.Message + "\r\n"
                      + mInnerText;

            BelriBexLogging.WriteErrorLogFile(doc); 
        }

        /// <summary>
        /// outputs an inner exception message
        /// </summary>
        private void FormatInner()
        {
            StringBuilder messageBuilder = new StringBuilder();

            if (this.InnerException != null)
            {
                messageBuilder.Append("\r\nInner Exception:\r\n-------------------------\r\n");

                Exception exception = this.InnerException;

                // An empty inner message is omitted instead of printing a bare label.
                if (exception.Message.Length > 0)
                {
                    messageBuilder.Append("Inner Message: " + exception.Message + "\r\n");
                }

                if (exception.GetType() != null)
                {
                    messageBuilder.Append("Exception Type: " + exception.GetType().FullName + "\r\n\r\n");
                }

                if (exception.Source != null)
                {
                    messageBuilder.Append("Location:\r\n----------------------\r\n");
                    messageBuilder.Append("Module:  " + exception.Source + "\r\n");
                }

                if (exception.TargetSite != null)
                {
                    messageBuilder.Append("Source:  " + exception.TargetSite.Name + "()\r\n\r\n");
                }

                // StackTrace is null for an exception that was created but never thrown, so that
                // section is skipped.
                if (exception.StackTrace != null)
                {
                    messageBuilder.Append("StackTrace:\r\n-------------------\r\n");
                    messageBuilder.Append(exception.StackTrace + "\r\n");
                }

                mInnerText = messageBuilder.ToString();
                mShortText = exception.Message;
            }
        }


        /// <summary>
        /// outputs an inner exception message specifically for SQL errors
        /// </summary>
        private void FormatInnerSQL()
        {
            string line;
            StringBuilder message = new StringBuilder();

            message.Append("\r\nInner Exception:\r\n-------------------------\r\n");

            System.Data.SqlClient.SqlException sqlException = (System.Data.SqlClient.SqlException)this.InnerException;
            message.Append("Inner Message: " + sqlException.Message + "\r\n");
            // SqlException.Number reports the first error in the Errors collection; every error is
            // then listed individually below.
            message.Append("Error Number: " + sqlException.Number + "\r\n");

            // Each SqlError becomes one line; the Severity field shows SqlError.Class.
            foreach (System.Data.SqlClient.SqlError error in sqlException.Errors)
            {
                line = "Message: " + error.Message 
                     + " Number:     " + error.Number
                     + " Procedure:  " + error.Procedure
                     + " Server:     " + error.Server
                     + " Source:     " + error.Source
                     + " State:      " + error.State
                     + " Severity:   " + error.Class
                     + " LineNumber: " + error.LineNumber
                     ;

                message.Append(line + "\r\n");

            }

            message.Append("Exception Type: " + sqlException.GetType().FullName + "\r\n\r\n");
            message.Append("Location:\r\n----------------------\r\n");
            message.Append("Module:  " + sqlException.Source + "\r\n");
            message.Append("Source:  " + sqlException.TargetSite.Name + "()\r\n\r\n");
            message.Append("StackTrace:\r\n-------------------\r\n");
            message.Append(sqlException.StackTrace + "\r\n");

            mInnerText = message.ToString();
            mShortText = sqlException.Message;
        }

        /// <summary>
        /// outputs an inner exception message specifically for Advantage Server Errors
        /// </summary>
        private void FormatInnerADV()
        {
            StringBuilder message = new StringBuilder();

            message.Append("\r\nInner Exception:\r\n-------------------------\r\n");

            AdsException exception = (AdsException)this.InnerException;

            if (exception.Message.Length > 0)
            {
                message.Append("Inner Message: " + exception.Message + "\r\n");
                // The error number is written only when the message is non-empty, unlike the SQL
                // formatter, which always writes it.
                message.Append("Error Number: " + exception.Number + "\r\n");
            }

            if (exception.GetType() != null)
            {
                message.Append("Exception Type: " + exception.GetType().FullName + "\r\n\r\n");
            }

            if (exception.Source != null)
            {
                message.Append("Location:\r\n----------------------\r\n");
                message.Append("Module:  " + exception.Source + "\r\n");
            }

            if (exception.TargetSite != null)
            {
                message.Append("Source:  " + exception.TargetSite.Name + "()\r\n\r\n");
            }

            if (exception.StackTrace != null)
            {
                message.Append("StackTrace:\r\n-------------------\r\n");
                message.Append(exception.StackTrace + "\r\n");
            }

            mInnerText = message.ToString();
        }
    }

    public class HL7DBException : HL7Exception
    {
        /// <summary>
        /// Unlike the base parameterless constructor, this passes a fixed message through the
        /// message constructor, so it is logged.
        /// </summary>
        public HL7DBException() : base ("Database Exception")  
        { 
        }

        public HL7DBException(string message): base (message)
        {
        }

        /// <summary>
        /// Takes the same type-based formatting path as HL7Exception, so inner must not be null
        /// here either.
        /// </summary>
        public HL7DBException(string message, Exception inner)
            : base(message, inner)
        { 
        }
    }
}
