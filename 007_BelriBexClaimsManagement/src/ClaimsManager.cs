using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using BelriBex.Common;
using BelriBex.Common.Utilities;
using BelriBex.ClaimsManagement.Initializers;
using BelriBex.Shared.Web;
using BelriBex.Shared.Web.Services;

namespace BelriBex.ClaimsManagement
{
    #region COM Visible ClaimsManager.
    /// <summary>
    /// COM Visible ClaimsManager for CMS Web Tool Services.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("0C115522-BD56-44e7-8BDF-111130F91E81")]
    [ProgIdAttribute("BelriBex.ClaimsManagement.ClaimsManager")]
    public class ClaimsManager : BelriBexComBase, IClaimsManager
    {
        #region Private Fields

        // Initializer
        private ClaimsManagementInitializer _claimsManagementInitializer;
        private eProductType _productType;
        #endregion

        #region Constructors
        /// <summary>
        /// COM creates this class through the parameterless constructor. It chains with a null
        /// initializer, so _productType keeps its default until ClaimsManagementInit is assigned.
        /// </summary>
        public ClaimsManager()
            : this(null)
        {
            // This body runs after the chained constructor has finished. With debug messages on,
            // this pair of boxes appears after the inner pair.
            if (ApplicationSettings.appSettings().ShowDebugMessages == true)
            {
                // Called When No Initializer Is Present.
                MessageBox.Show("Entering ClaimsManager constructor");
                MessageBox.Show("Leaving ClaimsManager constructor");
            }
        }

        public ClaimsManager(ClaimsManagementInitializer claimsManagementInitializer)
            : base()
        {
            if (ApplicationSettings.appSettings().ShowDebugMessages == true)
            {
                MessageBox.Show("Entering ClaimsManager constructor");
            }
            // Set the Method And Module Names.
            MethodName = "ClaimsManager";
            ModuleName = String.Empty;

            // Set the initializer.
            ClaimsManagementInit = claimsManagementInitializer;

            if (ApplicationSettings.appSettings().ShowDebugMessages == true)
            {
                MessageBox.Show("Leaving ClaimsManager constructor");
            }
        }
        #endregion

        #region Dispose Methods
        /// <summary>
        /// Releases the unmanaged resources and disposes of the managed resources used.
        /// Use 'Dispose' or 'Using' for special destruction.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The base Dispose runs at most once. Later calls, including the finalizer's, do
            // nothing.
            if (_isDisposed == false)
            {
                if (disposing)
                {
                    // Only on explicit Dispose. The finalizer path leaves managed references
                    // alone.
                    _claimsManagementInitializer = null;
                }

                base.Dispose(disposing);
            }
            _isDisposed = true;
        }

        /// <summary>
        /// Releases the unmanaged resources and disposes of the managed resources used.
        /// FOR GARBAGE-COLLECTOR DESTRUCTION ONLY (NON-DETERMINISTIC).
        /// </summary>
        ~ClaimsManager()
        {
            this.Dispose(false);
        }
        #endregion

        #region Public Methods

        #region IClaimManager Members

        /// <summary>
        /// Gets or sets the "ClaimsManagementInitializer" which holds all of the system setting for this component.
        /// </summary>
        /// <value>The "ClaimsManagementInitializer".</value>
        public ClaimsManagementInitializer ClaimsManagementInit
        {
            get
            {
                return _claimsManagementInitializer;
            }
            set
            {
                // Cleared first so CopyTo always builds a new instance instead of writing into the
                // one held before. Assigning null does not reset _productType.
                _claimsManagementInitializer = null;

                if (value != null)
                {
                    // Only PracticeTaxID is copied. Later changes to the caller's object are not
                    // seen here.
                    value.CopyTo(ref _claimsManagementInitializer);
                    // The match is case-sensitive. Any other ApplicationID, including an empty
                    // one, maps to MEDISOFT.
                    switch (BelriBexInitializer.GetInitializer().ApplicationID)
                    {
                        case "Medisoft":
                            _productType = eProductType.MEDISOFT;
                            break;
                        case "Welnenix":
                            _productType = eProductType.WELNENIX;
                            break;
                        default:
                            _productType = eProductType.MEDISOFT;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the "ClaimsManagementInitializer" which holds all of the system setting for this component.
        /// </summary>
        /// <value>The "ClaimsManagementInitializer".</value>
        public ClaimsManagementInitializer Initializer
        {
            get { return this.ClaimsManagementInit; }
            // An alias with its own DispId. Both names share one setter and one stored copy.
            set { this.ClaimsManagementInit = value; }
        }

        /// <summary>
        /// Returns Web Tools authentication status
        /// </summary>
        /// <returns>0 if not authenticated, 1 if authenticated</returns>
        public Int32 GetAuthenticationStatus()
        {
            MethodName = "GetAuthenticationStatus";
            // -1 is a sentinel, not a named status. If GetServiceApproval hands it back, it
            // becomes EDI_SAS_NOT_ENROLLED (0, not authenticated).
            ServiceApprovalStatus returnVal = (ServiceApprovalStatus)(-1);
            // Stays -1 only when the call throws. The caller then reads the details through
            // HasError and Error.
            Int32 retVal = -1;

            try
            {
                // The tax ID comes from the GetInitializer() object, not from the stored
                // initializer's PracticeTaxID.
                returnVal = WebTasks.GetServiceApproval(BelriBexInitializer.GetInitializer().PracticeTaxId, true, this._productType);

                if (returnVal == (ServiceApprovalStatus)(-1))
                    returnVal = ServiceApprovalStatus.EDI_SAS_NOT_ENROLLED;

                retVal = (Int32)returnVal;
            }
            catch (Exception exc)
            {
                HandleException("Error occurred while retrieving Service Approval Status", exc);
            }
            return retVal;
        }

        #endregion

        #endregion
    }
    #endregion
}
