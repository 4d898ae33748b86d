using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// An error of the BelriBex classes: thrown as an exception, or kept as an object's Error.
    /// </summary>
    [ComVisible(true), ClassInterface(ClassInterfaceType.None)]
    public class BelriBexError : Exception, IBelriBexError
    {
        private string _errorMessage;

        public BelriBexError()
            : this(string.Empty)
        {
        }

        public BelriBexError(string message)
            : this(message, null)
        {
        }

        public BelriBexError(string message, Exception innerException)
            : base(message, innerException)
        {
            _errorMessage = message;
            ErrorID = string.Empty;
        }

        public string ErrorMessage
        {
            get { return _errorMessage; }
            set { _errorMessage = value; }
        }

        public string ErrorID { get; set; }

        /// <summary>
        /// The message of the exception that caused the error, or the error's own.
        /// </summary>
        public string ExceptionMessage
        {
            get { return InnerException != null ? InnerException.Message : Message; }
        }

        public BelriBexError Error
        {
            get { return this; }
        }

        public void ClearError()
        {
            _errorMessage = string.Empty;
            ErrorID = string.Empty;
        }

        public bool HasError
        {
            get { return !(this is NullError); }
        }

        public void Dispose()
        {
            ClearError();
        }
    }

    /// <summary>
    /// The error of an object that has none.
    /// </summary>
    [ComVisible(true), ClassInterface(ClassInterfaceType.None)]
    public class NullError : BelriBexError
    {
        public NullError()
            : base(string.Empty)
        {
        }
    }
}
