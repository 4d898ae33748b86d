using System;
using System.Runtime.InteropServices;
using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    /// <summary>
    /// Base of the COM-visible classes: keeps the last error (a NullError when there is none), the
    /// module and method names that error messages carry, and the Dispose pattern.
    /// </summary>
    [ComVisible(false)]
    public abstract class BelriBexComBase : IBelriBexErrorable, IDisposable
    {
        protected bool _isDisposed = false;
        private BelriBexError _error = new NullError();
        private bool _disposeCalled = false;

        public string ModuleName { get; set; }

        public string MethodName { get; set; }

        public BelriBexError Error
        {
            get { return _error; }
        }

        public void ClearError()
        {
            _error = new NullError();
        }

        public bool HasError
        {
            get { return !(_error is NullError); }
        }

        /// <summary>
        /// Records and logs an error; an empty message (nothing went wrong) records nothing.
        /// </summary>
        protected void HandleException(string message)
        {
            HandleException(message, null);
        }

        protected void HandleException(string message, Exception exception)
        {
            if (string.IsNullOrEmpty(message) && exception == null)
                return;
            _error = new BelriBexError(message, exception);
            _error.Source = ModuleName + "." + MethodName;
            BelriBexLogging.WriteErrorLogFile(_error.Source + ": " + message + (exception == null ? string.Empty : " " + exception.Message + exception.StackTrace));
        }

        /// <summary>
        /// Runs Dispose(true) once; a subclass's Dispose(bool) may call back here without looping.
        /// </summary>
        public void Dispose()
        {
            if (_disposeCalled)
                return;
            _disposeCalled = true;
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            _isDisposed = true;
        }
    }
}
