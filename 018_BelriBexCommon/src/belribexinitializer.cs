/*
 * Holds one process-wide set of startup settings (application ID and version, practice, user,
 * serial number, encrypted database connection strings, permission flags) that COM callers and
 * .NET code share through a static singleton. GetInitializer creates the object on first use. Its
 * constructor fills in logging paths and the shared application data path, and GetInitializer can
 * write the current settings to the event log. Callers then set the properties. ApplicationVersion
 * and ApplicationID reshape the stored values when read, and GetDatabaseProvider turns the
 * application ID into the provider that ValidateDBConnectionStrings uses to open each decrypted
 * connection. CleanUpYourJunk disposes the object and clears the singleton, so the next
 * GetInitializer call builds a fresh one.
 */
namespace BelriBex.Common
{
    using System;
    using System.Data;

    using System.Runtime.InteropServices;
    using System.Text;
    using System.Windows.Forms;
    using BelriBex.Common.Cryptography;
    using BelriBex.Common.Logging;
    using BelriBex.Common.Utilities;
    using BelriBex.Shared.DataAccess;

    /// <summary>
    /// The fixed GUID and ProgId let unmanaged callers create the class by name.
    /// ClassInterfaceType.None means COM sees it only through the interfaces it implements.
    /// </summary>
    [Guid("3BE4F94B-E579-4235-8A8C-98B2F2EE9928")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("BelriBex.Common.BelriBexInitializer")]
    public class BelriBexInitializer : BelriBexComBase, IBelriBexInitializer, IBelriBexErrorable
    {
        #region Protected Variables

        /// <summary>
        /// Raw application ID as assigned. Only the ApplicationID getter applies the "4" mapping;
        /// code that reads this field directly, such as the ApplicationVersion getter, sees the raw
        /// value.
        /// </summary>
        protected string _applicationID;

        protected string _practiceID;
        protected string _userName;
        protected string _userPassword;
        /// <summary>
        /// Both connection strings are expected in encrypted form. ValidateDBConnectionStrings
        /// decrypts each one just before building a connection from it.
        /// </summary>
        protected string _sharedDBConnectionString;
        protected string _practiceDBConnectionString;
        protected string _serialNumber;
        protected string _buildPhase;
        protected string _applicationVersion;
        protected string _validationErrorMessage;
        protected string _appDataDir; 
        #endregion Protected Variables

        /// <summary>
        /// Shared instance. The first constructor run sets it, GetInitializer returns it, and
        /// CleanUpYourJunk sets it back to null.
        /// </summary>
        private static IBelriBexInitializer Instance = null;

        private string _strPracticeTaxId;
        private bool _blnCanAdd = false;
        private bool _blnCanEdit = false;
        private bool _blnCanDelete = false;
        private string _strSelectedPayerId;

        #region IBelriBexInitializer Interface

        public string ApplicationVersion
        {
            get
            {
                //NOTE! This must stay in sync with CPSetup Provider.cs
                string coreProduct = string.Empty;
                int endOfFirstPart = -1;
                string version = _applicationVersion;

                // The switch uses the raw field, so an ID of "4" falls to the default case and the
                // stored version is returned unchanged. The constructor sets the field to an empty
                // string so that ToLower has a value to work on.
                switch (_applicationID.ToLower())
                {
                    // Keeps the text before the first dot and maps a known major number to a year.
                    // For example, "16.0.3" finds the dot at index 2, takes "16" and returns
                    // "2009", and "15.1" returns "2008". Any other major number leaves the
                    // original version string as it was.
                    case "welnenix":
                        coreProduct = version.Trim();
                        endOfFirstPart = version.IndexOf('.');
                        if (endOfFirstPart >= 0)
                            coreProduct = version.Trim().Substring(0, endOfFirstPart);
                        switch (coreProduct)
                        {
                            case "15":
                                version = "2008";
                                break;
                            case "16": 
                                version = "2009";
                                break;
                            default:
                                break;
                        }
                        break;
                    // Keeps only the text before the first space, so "18 SP1" becomes "18". A
                    // version with no space is returned trimmed.
                    case "medisoft":
                        coreProduct = version.Trim();
                        endOfFirstPart = version.IndexOf(' ');
                        if (endOfFirstPart >= 0)
                            coreProduct = version.Trim().Substring(0, endOfFirstPart);
                        version = coreProduct;
                        break;
                    default:
                        break;
                }
                return version;
            }
            set
            {
                _applicationVersion = value;
            }
        }

        /// <summary>
        /// This will be the fully qualified directory path to a sub-folder within ApplicationData where the 
        /// calling application will read/write data necessary to operate.
        /// </summary>
        public string ApplicationDataDirectory
        {
            get
            {
                return _appDataDir;
            }
        }

        /// <summary>
        /// This is to return detailed information about what happened during a Validation Routine
        /// </summary>
        [ComVisible(false)]
        public string ValidationErrorMessage
        {
            get
            {
                return _validationErrorMessage;
            }
            set
            {
                _validationErrorMessage = value;
            }
        }

        #endregion IBelriBexInitializer Interface

        #region IBelriBexInitializer Properties

        /// <summary>
        /// This is the ApplicationId
        /// </summary>
        public string ApplicationID
        {
            get
            {
                string applicationId = _applicationID;
                // An ID of "4" is reported as the Welnenix enum name. GetDatabaseProvider reads this
                // property, so "4" still selects the SQL Server provider there.
                switch (_applicationID)
                {
                    case "4":
                        applicationId = ApplicationType.Welnenix.ToString();
                        break;
                }
                return applicationId;
            }
            set
            {
                _applicationID = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the PracticeID
        /// </summary>
        public string PracticeID
        {
            get
            {
                return this._practiceID;
            }
            set
            {
                this._practiceID = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the UserName
        /// </summary>
        public string UserName
        {
            get
            {
                return this._userName;
            }
            set
            {
                this._userName = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the UserPassword
        /// </summary>
        public string UserPassword
        {
            get
            {
                return this._userPassword;
            }
            set
            {
                this._userPassword = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the SharedDBConnectionString
        /// </summary>
        public string SharedDBConnectionString
        {
            get
            {
                return this._sharedDBConnectionString;
            }
            set
            {
                this._sharedDBConnectionString = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the PracticeDBConnectionString
        /// </summary>
        public string PracticeDBConnectionString
        {
            get
            {
                return this._practiceDBConnectionString;
            }
            set
            {
                this._practiceDBConnectionString = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the SerialNumber
        /// </summary>
        public string SerialNumber
        {
            get
            {
                return this._serialNumber;
            }
            set
            {
                this._serialNumber = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the BuildPhase
        /// </summary>
        public string BuildPhase
        {
            get
            {
                return this._buildPhase;
            }
            set
            {
                this._buildPhase = value;
            }
        }

        /// <summary>
        /// Property Accessor to for the Practice TaxId
        /// </summary>
        public string PracticeTaxId
        {
            get
            {
                return this._strPracticeTaxId;
            }
            set
            {
                this._strPracticeTaxId = value;
            }
        }

        /// <summary>
        /// Property accessor for the CanAdd flag
        /// </summary>
        public bool CanAdd
        {
            get { return _blnCanAdd; }
            set { _blnCanAdd = value; }
        }

        /// <summary>
        /// Property accessor for the CanEdit flag
        /// </summary>
        public bool CanEdit
        {
            get { return _blnCanEdit; }
            set { _blnCanEdit = value; }
        }

        /// <summary>
        /// Property accessor for the CanDelete flag
        /// </summary>
        public bool CanDelete
        {
            get { return _blnCanDelete; }
            set { _blnCanDelete = value; }
        }

        /// <summary>
        /// Property to get/set the SelectedPayerId
        /// </summary>
        public string SelectedPayerId
        {
            get { return _strSelectedPayerId; }
            set { _strSelectedPayerId = value; }
        }

        #endregion IBelriBexInitializer Properties

        #region .ctor and Finalizer

        /// <summary>
        /// Constructor to create an instance of the class
        /// </summary>
        [ObsoleteAttribute("This is only public for use with COM and calling by Welnenix and Medisoft. Do not call this, instead call the static function GetInitializer(). This object is initialized only once and then reused. There is no need for multiple instances of this object.", false)]
        public BelriBexInitializer()
        {
            if (ApplicationSettings.appSettings().ShowDebugMessages)
                MessageBox.Show("Entering BelriBexInitializer constructor");
            // Only the first construction does this setup. A later construction, for example a
            // second COM activation, skips the block, so that object's string fields stay null.
            if (BelriBexInitializer.Instance == null)
            {
                try
                {
                    ApplicationSettings.CurrentBelriBex = eBelriBexs.Framework;

                    // Shared logging and path settings that are already filled in are kept. Only
                    // empty ones get defaults here.
                    if (BelriBexLogging.LogPath.Length <= 0)
                        BelriBexLogging.LogPath = ApplicationSettings.appSettings().LogFilePath;

                    if (BelriBexLogging.CurrentVersion.Length <= 0)
                        BelriBexLogging.CurrentVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

                    if (ApplicationSettings.AllUserAppDataPath.Length == 0)
                    {
                        if (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).Length != 0)
                            ApplicationSettings.AllUserAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                    }

                    // Sets this object as the singleton before the field defaults below.
                    // GetInitializer assigns the same object to Instance again once construction
                    // returns.
                    BelriBexInitializer.Instance = this;
                    //Because this class is also the ComBase, we need to make sure we fill in our ModuleName
                    this.ModuleName = "BelriBexInitializer";
                    this.MethodName = string.Empty;
                    // The data directory is a copy of the log path as it is at this moment. Later
                    // changes to LogPath do not update it.
                    this._appDataDir = BelriBexLogging.LogPath; //set the app data dir to the initial set logpath
                    this._applicationID = string.Empty;
                    this._practiceID = string.Empty;
                    this._userName = string.Empty;
                    this._sharedDBConnectionString = string.Empty;
                    this._practiceDBConnectionString = string.Empty;
                    this._serialNumber = string.Empty;
                    this._buildPhase = string.Empty;
                    this._applicationVersion = string.Empty;
                    this._validationErrorMessage = string.Empty;
                    // Each string field declared as protected starts empty. PracticeTaxId and
                    // SelectedPayerId are not set here, so they stay null until a caller assigns
                    // them.
                    this._userPassword = string.Empty;

                    if (ApplicationSettings.appSettings().LogEvents)
                        BelriBexLogging.WriteEventLogFile("loading " + ModuleName);
                }
                catch (Exception)
                {
                    // This branch runs when anything above throws, usually because the config file
                    // could not be read. It forces fixed Welnenix 2009 settings and a fixed log
                    // folder, then turns event logging off.
                    BelriBexLogging.LogPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Welnenix\\2009\\Eligibility\\";
                    // In the fallback path the version is always overwritten, even if one was
                    // already set before the exception.
                    BelriBexLogging.CurrentVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
                    ApplicationSettings.appSettings().CoreProduct = "Welnenix";
                    ApplicationSettings.appSettings().Version = "2009";
                    ApplicationSettings.appSettings().LogEvents = false;
                    BelriBexLogging.WriteEventLogFile("ERROR loading config file, using defaults!");
                    BelriBexLogging.WriteEventLogFile("Starting Eligibility, log file location: " + BelriBexLogging.LogPath);
                }
            }
            if (ApplicationSettings.appSettings().ShowDebugMessages)
                MessageBox.Show("Leaving BelriBexInitializer constructor");
        }

        /// <summary>
        /// Returns the shared instance and creates it on the first call. When LogInitializer is on,
        /// it also writes a settings dump on every call.
        /// </summary>
        public static IBelriBexInitializer GetInitializer()
        {
            if (BelriBexInitializer.Instance == null)
            {
                
                ApplicationSettings.CurrentBelriBex = eBelriBexs.Framework;
                if (Application.CommonAppDataPath.Length == 0)
                    ApplicationSettings.AllUserAppDataPath = Application.CommonAppDataPath;
                BelriBexInitializer.Instance = new BelriBexInitializer();
            }

            if (ApplicationSettings.appSettings().LogInitializer)
            {
                // The dump is written only when every listed property is non-null. PracticeTaxId
                // starts as null, so nothing is logged until a caller sets it, even to an empty
                // string.
                if (Instance.ApplicationDataDirectory != null &&
                    Instance.ApplicationID != null &&
                    Instance.ApplicationVersion != null &&
                    Instance.BuildPhase != null &&
                    Instance.PracticeDBConnectionString != null &&
                    Instance.PracticeID != null &&
                    Instance.PracticeTaxId != null &&
                    Instance.SerialNumber != null &&
                    Instance.SharedDBConnectionString != null &&
                    Instance.UserName != null)
                {
                    BelriBexLogging.WriteEventLogFile("*************** BelriBexInitializer Settings ***************");
                    BelriBexLogging.WriteEventLogFile("ApplicationId           : " + Instance.ApplicationID);
                    BelriBexLogging.WriteEventLogFile("ApplicationDataDirectory: " + Instance.ApplicationDataDirectory);
                    BelriBexLogging.WriteEventLogFile("ApplicationVersion      : " + Instance.ApplicationVersion);
                    BelriBexLogging.WriteEventLogFile("BuildPhase              : " + Instance.BuildPhase);
                    // Connection strings appear only as a fixed mask, or as an empty value when
                    // they are empty. UserPassword is never written.
                    BelriBexLogging.WriteEventLogFile("PracticeConnString      : " + (Instance.PracticeDBConnectionString.Length > 0 ? "********" : string.Empty));
                    BelriBexLogging.WriteEventLogFile("PracticeTaxId           : " + Instance.PracticeTaxId);
                    BelriBexLogging.WriteEventLogFile("PracticeId              : " + Instance.PracticeID);
                    BelriBexLogging.WriteEventLogFile("SerialNumber            : " + Instance.SerialNumber);
                    BelriBexLogging.WriteEventLogFile("SharedConnString        : " + (Instance.SharedDBConnectionString.Length > 0 ? "********" : string.Empty));
                    BelriBexLogging.WriteEventLogFile("UserName                : " + Instance.UserName);
                    BelriBexLogging.WriteEventLogFile("CanAdd                  : " + Instance.CanAdd);
                    BelriBexLogging.WriteEventLogFile("CanEdit                 : " + Instance.CanEdit);
                    BelriBexLogging.WriteEventLogFile("CanDelete               : " + Instance.CanDelete);
                    BelriBexLogging.WriteEventLogFile("*************** BelriBexInitializer Settings ***************");
                }
            }
            return BelriBexInitializer.Instance;
        }

        /// <summary>
        /// override to call the base class Dispose, passing correct value.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The flag makes the base Dispose run at most once, whether the call comes from
            // CleanUpYourJunk or from the finalizer.
            if (!this._isDisposed)
            {
                if (disposing)
                {
                }
                base.Dispose(disposing);
            }
            this._isDisposed = true;
        }

        /// <summary>
        /// Finalizer
        /// </summary>
        ~BelriBexInitializer()
        {
            // Passes false so that only unmanaged cleanup runs on the finalizer thread.
            this.Dispose(false);
        }

        #endregion .ctor and Finalizer

        #region public functions

        /// <summary>
        /// Validate the instance.
        /// </summary>
        /// <returns>True if valid, false otherwise</returns>
        public virtual bool IsValid()
        {
            // Always reports valid here. Derived classes can override it with real checks.
            return true;
        }

        /// <summary>
        /// Copy this instance to another IBelriBexInitializer
        /// </summary>
        /// <param name="init">IBelriBexInitializer instance to copy to</param>
        public virtual void CopyTo(ref IBelriBexInitializer init)
        {
            // If a shared instance exists, the caller's reference is replaced by that instance and
            // no fields are copied. The field-by-field copy below runs only while no singleton
            // exists.
            if (BelriBexInitializer.Instance != null) // do not copy to itself!!
                init = BelriBexInitializer.Instance;
            else
            {
                // Copies nine settings. PracticeTaxId, the permission flags, SelectedPayerId and
                // the data directory are not copied.
                init.ApplicationID = this._applicationID;
                init.ApplicationVersion = this._applicationVersion;
                init.BuildPhase = this._buildPhase;
                init.PracticeDBConnectionString = this._practiceDBConnectionString;
                init.PracticeID = this._practiceID;
                init.SerialNumber = this._serialNumber;
                init.SharedDBConnectionString = this._sharedDBConnectionString;
                init.UserName = this._userName;
                init.UserPassword = this._userPassword;
            }
        }

        /// <summary>
        /// This is to validate the DBConnectionStrings in the Initializer are functional
        /// </summary>
        /// <returns>True if Connections are OK, false otherwise.</returns>
        public bool ValidateDBConnectionStrings()
        {
            string connectionString = string.Empty;
            bool wereConnectionsOK = true;
            StringBuilder errorMessage = new StringBuilder();
            // Emptiness is decided before any decryption. An empty string adds a "No ...
            // ConnectionString" message rather than being skipped silently, so it makes the result
            // false.
            bool wasPracticeConnStringEmpty = this.PracticeDBConnectionString.Equals(string.Empty);

            bool wasSharedConnStringEmpty = this.SharedDBConnectionString.Equals(string.Empty);

            try
            {
                if (!wasPracticeConnStringEmpty)
                {
                    
                    // The practice string is decrypted and then opened with the provider chosen
                    // from ApplicationID. The shared string below goes through the same steps.
                    connectionString = Cryptography.Cryptography.DecryptConnectionString(this.PracticeDBConnectionString);

                    // The provider comes from ApplicationID. Any ID other than Welnenix or Medisoft
                    // gives DatabaseProvider.Unknown.
                    IDbConnection connection = DataAccessTasks.CreateDbConnection(connectionString, this.GetDatabaseProvider());
                    connection.Open();
                    // State is checked after Open returns. The connection is closed only when it
                    // is not already closed, so a failed open does not cause a second error from
                    // Close.
                    if (connection.State != ConnectionState.Open)
                        errorMessage.Append("Practice DB Connection would not open. ");
                    if (connection.State != ConnectionState.Closed)
                        connection.Close();
                    
                }
                else
                {
                    errorMessage.Append("No Practice DB ConnectionString. ");
                }

                if (!wasSharedConnStringEmpty)
                {
                    connectionString = Cryptography.Cryptography.DecryptConnectionString(this.SharedDBConnectionString);

                    IDbConnection connection = DataAccessTasks.CreateDbConnection(connectionString, this.GetDatabaseProvider());
                    connection.Open();
                    if (connection.State != ConnectionState.Open)
                        errorMessage.Append("Shared DB Connection would not open. ");
                    if (connection.State != ConnectionState.Closed)
                        connection.Close();
                
                }
                else
                {
                    errorMessage.Append("No Shared DB ConnectionString. ");
                }
                // The collected text, which may be empty, is passed to HandleException.
                this.HandleException(errorMessage.ToString());
            }
            catch (Exception ex)
            {
                // Any exception from decryption, connection creation or Open lands here. The
                // message marks the whole check as failed, without saying which string caused it.
                errorMessage.Append("Exception Occurred validating Connection Strings. ");
                this.HandleException(errorMessage.ToString(), ex);
            }
            // The result depends only on whether any message text was collected. With both strings
            // present and both opening, the result is true. One empty string or any exception
            // gives false.
            if (!errorMessage.ToString().Equals(string.Empty))
            {
                wereConnectionsOK = false;
            }
            return wereConnectionsOK;
        }

        /// <summary>
        /// Helper function to translate from a app id to a valid database type
        /// </summary>
        /// <returns>DatabaseProvider for ApplicationID</returns>
        public DatabaseProvider GetDatabaseProvider()
        {
            DatabaseProvider dbProvider = DatabaseProvider.Unknown;
            // The comparison ignores case, so "Welnenix" and "WELNENIX" both give SqlServer and
            // "Medisoft" gives Advantage. An empty or unrecognized ID gives Unknown. Because the
            // property is read here, an ID of "4" gives SqlServer.
            switch (this.ApplicationID.ToLower())
            {
                case "welnenix":
                    dbProvider = DatabaseProvider.SqlServer;
                    break;
                case "medisoft":
                    dbProvider = DatabaseProvider.Advantage;
                    break;
                default:
                    break;
            }
            return dbProvider;
        }

        /// <summary>
        /// Tears down the shared initializer so the next GetInitializer call runs the full
        /// constructor setup again.
        /// </summary>
        public bool CleanUpYourJunk()
        {
            bool success = false;
            try
            {
                if (ApplicationSettings.appSettings().LogEvents)
                    BelriBexLogging.WriteEventLogFile("Cleaning up Junk in BelriBexInitializer.");
                // Disposes this object first, then clears the static reference. The reference is
                // cleared whether or not this object is the one stored in Instance.
                this.Dispose(true);
                if (BelriBexInitializer.Instance != null)
                {
                    BelriBexInitializer.Instance = null;
                    if (ApplicationSettings.appSettings().LogEvents)
                        BelriBexLogging.WriteEventLogFile("Instance was not null, now it is.");
                }
                success = true;
            }
            catch (Exception)
            {
                // A failure during dispose is only written to the error log. Nothing is thrown to
                // the caller.
                BelriBexLogging.WriteErrorLogFile("Error: Failure Cleaning up after ourselves. There is an initializer on the loose.");
                success = true;
            }
            return success;
        }
        #endregion public functions
    }
}
