using System;
using System.Security.Cryptography.X509Certificates;
using System.Runtime.InteropServices;

using BelriBex.Common;
using BelriBex.Common.Utilities;

namespace BelriBex.ClaimsManagement.Initializers
{
    #region Claims Management Initializer Class Declaration.
    /// <summary>
    /// Represents the initializer class for the claims management initializer .
    /// </summary>
    [Guid("DBCC2935-21A9-447a-823C-F53BF36802D1")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgIdAttribute("BelriBex.ClaimsManagement.Initializers.ClaimsManagementInitializer")]
    public class ClaimsManagementInitializer : BelriBexComBase
    {
        #region Private Fields

        private string _practiceTaxID;

        #endregion

        #region Public Methods

        #region ClaimsManagementInitializer Members
        /// <summary>
        /// Gets or sets the practice tax ID.
        /// </summary>
        public string PracticeTaxID
        {
            get { return this._practiceTaxID; }
            set { this._practiceTaxID = value; }
        }
        #endregion

        #endregion

        #region Constructors
        /// <summary>
        /// Parameterless for COM creation. It writes empty strings to the shared application and
        /// tax ID settings.
        /// </summary>
        public ClaimsManagementInitializer()
            : this(String.Empty, String.Empty)
        {
            // DO NOTHING ELSE.
        }

        /// <summary>
        /// Any construction overwrites ApplicationID and PracticeTaxId on the GetInitializer()
        /// object. The PracticeTaxID property of this instance is not set.
        /// </summary>
        public ClaimsManagementInitializer(string applicationId, string practiceTaxId)
        {
            ModuleName = "ClaimsManagementInitializer";
            MethodName = String.Empty;

            BelriBexInitializer.GetInitializer().ApplicationID = applicationId;
            BelriBexInitializer.GetInitializer().PracticeTaxId = practiceTaxId;
        }
        #endregion

        #region Dispose Methods
        /// <summary>
        /// Releases the unmanaged resources and disposes of the managed resources used.
        /// Use 'Dispose' or 'Using' for special destruction.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Same guard as ClaimsManager: the base Dispose runs once, and repeat calls are
            // no-ops.
            if (_isDisposed == false)
            {
                base.Dispose(disposing);
            }
            _isDisposed = true;
        }

        /// <summary>
        /// Releases the unmanaged resources and disposes of the managed resources used.
        /// FOR GARBAGE-COLLECTOR DESTRUCTION ONLY (NON-DETERMINISTIC).
        /// </summary>
        ~ClaimsManagementInitializer()
        {
            this.Dispose(false);
        }
        #endregion 

        #region Validation Methods
        /// <summary>
        /// Returns false on any exception, after HandleException has recorded it.
        /// </summary>
        public bool IsValid()
        {
            MethodName = "IsValid";
            bool status = false;

            try
            {
                if (BaseInitializerIsValid())
                {
                    status = true;
                }
            }
            catch (Exception AExc)
            {
                HandleException("Error occurred while validating the initializer.", AExc);
            }

            return status;
       }

        /// <summary>
        /// Hidden from COM. ClaimsManager uses it to keep its own copy.
        /// </summary>
        [ComVisible(false)]
        public void CopyTo(ref ClaimsManagementInitializer init)
        {
            // A null target gets a new instance, whose constructor is given the shared settings as
            // they are, so they keep their values. An existing target is reused.
            if (init == null)
            {
                init = new ClaimsManagementInitializer(BelriBexInitializer.GetInitializer().ApplicationID, BelriBexInitializer.GetInitializer().PracticeTaxId);
            }
            init.PracticeTaxID = this.PracticeTaxID;
        }
        #endregion

        #region Protected Methods

        protected bool BaseInitializerIsValid()
        {
            bool retVal = true;

            // Whitespace-only counts as empty. A null ApplicationID throws here, which IsValid
            // catches and turns into false.
            if (BelriBexInitializer.GetInitializer().ApplicationID.Trim().Equals(String.Empty))
            {
                retVal = false;
            }

            return retVal;
        }
        #endregion
    }
    #endregion
}
