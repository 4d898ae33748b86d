/*
 * Keeps one settings object per process, whose contents depend on which program CurrentBelriBex
 * names. The first appSettings() call builds it. The constructor points BelriBexLogging at that
 * program's log files, and LoadConfigFile then runs three steps in order. It reads the program's
 * exe configuration, lets SetPath turn AllUserAppDataPath into a product and version folder, and
 * reads an XML settings file from that folder. Setters that mark changes raise one static flag,
 * and SaveAppSettings checks it before writing back to an exe configuration or an XML file.
 * CurrentBelriBex and AllUserAppDataPath must both be set before the first call.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Configuration;
using System.Globalization;
using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;
using BelriBex.Shared.DataAccess;
namespace BelriBex.Common.Utilities
{ 
    using Configuration = System.Configuration.Configuration;
	/// <summary>
	/// Static fields (coreProduct, version, allUsersAppDataPath, appSettingsChanged, Instance) are
	/// shared by every instance, including the temporary copies that XmlSerializer builds while
	/// loading. Instance fields belong only to the object that holds them, so values read from a
	/// settings file must be copied onto the singleton by hand.
	/// </summary>
	[ComVisible(false)]
    public class ApplicationSettings
    {
        #region Self Update Variables

        [NonSerialized]
        private string errorMessage = string.Empty;

        /// <summary>
        /// Self-update defaults used when no Online Updates settings file exists.
        /// LoadOnlineUpdatesSettings replaces them with the file's values when the file is found.
        /// </summary>
        private bool updateAutomatically = false;
        private bool notifyOfUpdatesOnly = true;
        private bool turnOffUpdates = false;
        private bool checkEveryTimeAppRuns = false;
        private bool checkEveryX = true;
        /// <summary>
        /// Read together with checkFrequency, as the CheckNumber and CheckFrequency doc comments
        /// describe. With these defaults, 2 and "weeks" mean a wait of two weeks.
        /// </summary>
        private decimal checkNumber = 2m;
        private string checkFrequency = "weeks";
        /// <summary>
        /// DateTime.MinValue stands for "no update recorded yet" until a real time is stored
        /// through LastUpdated.
        /// </summary>
        private DateTime lastUpdated = DateTime.MinValue;
        private bool logErrors = true;
        private bool logUpdates = false;
        private bool logEvents = false;
        private bool logAllProductsOnNextUpdate = false;
        private string logFormat = "txt";
        /// <summary>
        /// defaultDirectory is copied from both the Dashboard and the Online Updates settings
        /// files. logFilePath is overwritten by SetPath on every load.
        /// </summary>
        private string defaultDirectory = string.Empty;
        private string logFilePath = string.Empty;

        /// <summary>
        /// Static, so a change through any instance, or through a deserialized copy, raises the
        /// flag for all of them. The change-marking setters set it to true, and SaveAppSettings
        /// reads it to decide whether to write and what to return.
        /// </summary>
        [NonSerialized]
        private static bool appSettingsChanged = false; // Tells whether or not the settings have been changed this time through.

        /// <summary>
        /// upToDate and settingsSaved are plain flags copied from Dashboard.config. Nothing in this
        /// class sets them from its own logic.
        /// </summary>
        private bool upToDate;
        private bool settingsSaved;

        // Self Update info
        private string dictionaryWebService = "http://www.updates.example/Enrollment/url/urlservice.asmx";
        /// <summary>
        /// Copied from the Online Updates settings file and exposed as WebServiceTimeOut. Its unit
        /// is not set here.
        /// </summary>
        private int webServiceTimeout = 15;
        private DateTime failDaily = DateTime.MinValue;

        /// <summary>
        /// Backing field for both LogMessages and LogMessageData. A change through either property
        /// is seen by the other.
        /// </summary>
        private bool logMessages = false;

        /// <summary>
        /// choice_port 0 and an empty choice_url mean "not configured". The Messenger loader keeps
        /// these defaults when the keys are missing, unparsable or zero.
        /// </summary>
        private int choice_port = 0;
        private string choice_url = string.Empty;

        #endregion

        #region Version Number

        [NonSerialized]
        private static string testVersion;

        /// <summary>
        /// Static default that each config loader replaces with the CoreProduct key. Because the
        /// field is static, the CoreProduct property on any instance reads and writes this same
        /// value. If it still holds "SynoLin" when SetPath runs, it matches neither MEDISOFT nor
        /// WELNENIX, and SetPath throws.
        /// </summary>
        private static String coreProduct = "SynoLin"; // The core product the current belribex is being used with.

        /// <summary>
        /// The singleton returned by appSettings(). It is assigned before loading starts, so calls
        /// back into appSettings() during the load get this same object.
        /// </summary>
        [NonSerialized]
        private static ApplicationSettings Instance;

        [NonSerialized]
        private bool logScripts = false;

        // The last profile selected from the profile Picker on the main dashboard window.
        private Guid lastProfile = new Guid();

        /// <summary>
        /// Shared connection details. The Messenger and Manager config loaders and Dashboard.config
        /// fill them, and for a MEDISOFT dashboard sharedServer is then replaced by the registry
        /// value.
        /// </summary>
        private string sharedServer = string.Empty;
        private string sharedDatabase = string.Empty;
        private string sharedLogin = string.Empty;
        private string sharedPass = string.Empty;
        /// <summary>
        /// Static product version that the loaders set from the config file. SetPath uses it as a
        /// folder name, so it must be loaded before SetPath runs.
        /// </summary>
        [NonSerialized]
        private static string version;

        /// <summary>
        /// Filled only by LoadCommMgrConfig, from the ApplicationTitle key.
        /// </summary>
        [NonSerialized]
        private string applicationTitle;

        /// <summary>
        /// medisoftVersion and welnenixVersion are set by whichever loader matches the core
        /// product, and version is then copied from the matching one.
        /// </summary>
        [NonSerialized]
        private string medisoftVersion = string.Empty;

        [NonSerialized]
        private string welnenixVersion = string.Empty;

        /// <summary>
        /// Read from the dashboard exe config. A non-empty value in Dashboard.config then replaces
        /// it.
        /// </summary>
        [NonSerialized]
        private string secretKey = String.Empty;

        [NonSerialized]
        private bool simpleOutput = false;

        [NonSerialized]
        private int timeout = 5;
        /// <summary>
        /// Reset to Application.StartupPath at the start of every LoadConfigFile run.
        /// </summary>
        private string installPath = string.Empty;
        /// <summary>
        /// Stays NONE until the MEDISOFT branch of LoadDashboardSettings picks LOCAL or REMOTE.
        /// </summary>
        [NonSerialized]
        private EServerType networkType = EServerType.NONE;
        /// <summary>
        /// Stays None until a loader sets it. LoadDashboardSettings takes the file's value only
        /// while this is still None.
        /// </summary>
        [NonSerialized]
        private DatabaseProvider databaseType = DatabaseProvider.None;
        /// <summary>
        /// practiceServer and practiceDatabase are read only when the Manager config has
        /// StandAloneMode set to true.
        /// </summary>
        [NonSerialized] 
        private string practiceServer;
        [NonSerialized]
        private string practiceDatabase;
        [NonSerialized]
        private bool configured;
        #endregion

        #region Communications IP Address variables

        /// <summary>
        /// Filled from the TransmitLimit key through TransmissionTimeLimit, and written back under
        /// the same key when Messenger settings are saved.
        /// </summary>
        [NonSerialized]
        private int timeLimit = 0;

        /// <summary>
        /// Optional LocalIp key. It keeps its previous value when the key is missing.
        /// </summary>
        [NonSerialized]
        private string localIpAddress = String.Empty;

        /// <summary>
        /// False unless the Messenger config has a BAData key. Older config files lack the key, and
        /// saving adds it.
        /// </summary>
        [NonSerialized]
        private bool bAData = false;

        // Timeout in seconds
        [NonSerialized]
        private int inboundTimeout = 5;

        // Timeout in seconds
        [NonSerialized]
        private int outboundTimeout = 5;

        [NonSerialized]
        private bool showWarnings = false;

        /// <summary>
        /// The enable flags below are set from the Manager config, depending on the core product.
        /// No loader here sets enableMDAware, enableMedtuity or enableInstantDX, so those keep
        /// their defaults (InstantDX true) unless a caller changes them.
        /// </summary>
        [NonSerialized]
        private bool rebuildPervasiveDB = false;
              
        [NonSerialized]
        private bool enableMedinotes = false;

        [NonSerialized]
        private bool enableSpringCharts = false;

        [NonSerialized]
        private bool enableWelnenixMD = false;

        [NonSerialized]
        private bool enablePracticePartner = false;

        [NonSerialized]
        private bool enableRelayHealth = false;

        [NonSerialized]
        private bool enableWelnenixStandard = false;

        [NonSerialized]
        private bool enableMedisoftStandard = false;

        [NonSerialized]
        private bool enableMedisoftClinical = false;

        [NonSerialized]
        private bool enableMDAware = false;

        [NonSerialized]
        private bool enableMedtuity = false;
        
        [NonSerialized]
        private bool enableInstantDX = true;

        /// <summary>
        /// Set by both the Manager and Messenger config loaders. For HL7Manager the Messenger
        /// config is read second, so its value wins.
        /// </summary>
        [NonSerialized]
        private bool registration_MOS_Option = false;
        /// <summary>
        /// When true, LoadCommMgrConfig also reads the practice, shared and database-type keys.
        /// </summary>
        [NonSerialized]
        private bool standAloneMode = false;

        [NonSerialized]

        private bool shutdownReminder = false;

        #endregion

        /// <summary>
        /// Read from the Messenger config together with shutdownReminder, and used by both HL7
        /// programs.
        /// </summary>
        [NonSerialized]
        private bool connectionsReminder;

        #region Testing

        /// <summary>
        /// Links LoadFrameworkConfig to SaveAppSettings. It is set only when the core product is
        /// switched, and it lets the Framework branch of SaveAppSettings write the Version and
        /// CoreProduct keys once.
        /// </summary>
        [NonSerialized]
        private bool boUpdate = false;

        #endregion

        #region Private Constructor

        /// <summary>
        /// Sets only the static log file names on BelriBexLogging. All settings values come later
        /// from LoadConfigFile. HL7Manager and HL7Messenger use the same HL7 log files, and
        /// Framework and None leave the logging file names unchanged.
        /// </summary>
        private ApplicationSettings()
		{
			// The switch reads the static CurrentBelriBex, so that value must be set before any
			// instance is built.
			switch(CurrentBelriBex)
			{
                case eBelriBexs.HL7Manager:
                    BelriBexLogging.ErrorLogFile = Resource.HL7ErrorLog;
                    BelriBexLogging.MessageLogFile = Resource.HL7MessageLog;
                    BelriBexLogging.EventLogFile = Resource.HL7EventLog;
                    BelriBexLogging.ErrorLogViewFile = Resource.HL7ErrorLogView;
                    BelriBexLogging.ErrorLogFileArchive = Resource.HL7ErrorLogArchive;
                    break;
                    case eBelriBexs.HL7Messenger:
                    BelriBexLogging.ErrorLogFile = Resource.HL7ErrorLog;
                    BelriBexLogging.MessageLogFile = Resource.HL7MessageLog;
                    BelriBexLogging.EventLogFile = Resource.HL7EventLog;
                    BelriBexLogging.ErrorLogViewFile = Resource.HL7ErrorLogView;
                    BelriBexLogging.ErrorLogFileArchive = Resource.HL7ErrorLogArchive;
                    break;
                    case eBelriBexs.Dashboard:
                    BelriBexLogging.ErrorLogFile = Resource.DashboardErrorLog;
                    BelriBexLogging.MessageLogFile = Resource.DashboardMessages;
                    BelriBexLogging.EventLogFile = Resource.DashboardEventLog;
                    BelriBexLogging.ErrorLogViewFile = Resource.DashboardErrorLogView;
                    BelriBexLogging.ErrorLogFileArchive = Resource.DashboardErrorLogArchive;
                    break;
                    case eBelriBexs.OnlineUpdates:
                         BelriBexLogging.ErrorLogFile = Resource.OUErrorLog;
                    BelriBexLogging.MessageLogFile = Resource.OUMessages;
                    BelriBexLogging.EventLogFile = Resource.OUEventLog;
                    BelriBexLogging.ErrorLogViewFile = Resource.OUErrorLogView;
                    BelriBexLogging.ErrorLogFileArchive = Resource.OUErrorLogArchive; 
                    break;
                    case eBelriBexs.Framework:
                        break;
			}
		}

        #endregion

        #region Getters and Setters

        /// <summary>
        /// Plain setter over the same field as LogMessageData. Unlike LogMessageData, it does not
        /// raise appSettingsChanged.
        /// </summary>
        public bool LogMessages
        {
            get { return logMessages; }
            set { logMessages = value; }
        }

        /// <summary>
        /// Change-only pattern shared by many setters below. Writing the value already held does
        /// nothing. For example, with logEvents false, setting false leaves the flag alone, while
        /// setting true stores it and raises appSettingsChanged.
        /// </summary>
        public bool LogEvents
        {
            get { return logEvents; }
            set
            {
                if (value != logEvents)
                {
                    logEvents = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Instance property over a static field, so setting it on any instance, including a
        /// deserialized copy, changes the version SetPath uses.
        /// </summary>
        public String Version
        {
            get { return version; }
            set { version = value; }
        }

        /// <summary>
        /// The core product for the dashboard is the software being used with that one instance of the 
        /// Dashboard UI or BackEnd (NAPP).
        /// </summary>
        public String CoreProduct
        {
            // The backing field is static. When XmlSerializer sets this property on a copy read
            // from a file, it changes the shared core product for the singleton as well.
            get { return coreProduct; }
            set
            {
                if (value != coreProduct)
                {
                    coreProduct = value;
                    appSettingsChanged = true;
                }
            }
        }

        public bool LogScripts
        {
            get { return logScripts; }
            set { logScripts = value; }
        }

        /// <summary>
        /// Read from the Framework config. A missing key falls back to false.
        /// </summary>
        private bool logInitializer = false;

        public bool LogInitializer
        {
            get { return logInitializer; }
            set { logInitializer = value; }
        }

        /// <summary>
        /// Read from the Framework config, and false when the key is missing.
        /// </summary>
        private bool useCache = false;

        public bool UseCache
        {
            get { return useCache; }
            set { useCache = value; }
        }

        /// <summary>
        /// The shared connection properties below are plain setters. Changing them alone does not
        /// raise appSettingsChanged, so SaveAppSettings will not write because of them.
        /// </summary>
        public String SharedDatabase
        {
            get { return sharedDatabase; }
            set { sharedDatabase = value; }
        }

        public String SharedServer
        {
            get { return sharedServer; }
            set { sharedServer = value; }
        }

        public String SharedPassword
        {
            get { return sharedPass; }
            set { sharedPass = value; }
        }

        public String SharedLogOn
        {
            get { return sharedLogin; }
            set { sharedLogin = value; }
        }

        /// <summary>
        /// Copied from Dashboard.config. SaveAppSettings does not update it.
        /// </summary>
        public Boolean SettingsSaved
        {
            get { return settingsSaved; }
            set { settingsSaved = value; }

        }

        public Boolean UpToDate
        {
            get { return upToDate; }
            set { upToDate = value; }
        }

        /// <summary>
        /// Saved in and restored from Dashboard.config. Guid.Empty means no profile.
        /// </summary>
        public Guid LastProfile
        {
            get { return lastProfile; }
            set { lastProfile = value; }
        }

        /// <summary>
        /// Copied directly into the field from both the Dashboard and the Online Updates settings
        /// files. Setting it through this property marks a change.
        /// </summary>
        public String DefaultDirectory
        {
            get { return defaultDirectory; }
            set
            {
                if (value != defaultDirectory)
                {
                    defaultDirectory = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Where all product logs should be stored. 
        /// </summary>
        public String LogFilePath
        {
            // SetPath sets this to the product folder on every load. Dashboard.config replaces it
            // only with a non-empty value.
            get { return logFilePath; }
            set
            {
                if (value != logFilePath)
                {
                    logFilePath = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Static path with two meanings. Before the first load, the caller stores the all-users
        /// application data root here. SetPath then replaces it with the product folder, and the
        /// settings files are read from and written to that folder.
        /// </summary>
        private static String allUsersAppDataPath = String.Empty;

        public static String AllUserAppDataPath
        {
            get { return allUsersAppDataPath; }
            // Static setter that also raises appSettingsChanged. The first successful SetPath
            // always changes the path from the root to a product folder, so every successful load
            // marks the settings as changed.
            set
            {
                if (value != allUsersAppDataPath)
                {
                    allUsersAppDataPath = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Welnenix Version.
        /// </summary>
        public String WelnenixVersion
        {
            // Set by the config loaders and copied from Dashboard.config. It does not mark a
            // change.
            get { return welnenixVersion; }
            set { welnenixVersion = value; }
        }

        /// <summary>
        /// Medisoft Version.
        /// </summary>
        public String MedisoftVersion
        {
            get { return medisoftVersion; }
            set { medisoftVersion = value; }
        }

        /// <summary>
        /// Gets/Sets the secret key.
        /// </summary>
        public String SecretKey
        {
            // Plain setter. A value set here is written to Dashboard.config when a Dashboard save
            // runs with appSettingsChanged raised.
            get { return secretKey; }
            set { secretKey = value; }
        }

        /// <summary>
        /// Gets/Sets if the output should be simpe. Basically something easy
        /// for a cmd file to capture.
        /// </summary>
        public Boolean SimpleOutput
        {
            get { return simpleOutput; }
            set { simpleOutput = value; }
        }

        /// <summary>
        /// Amount of time to wait before generating a document to the server.
        /// </summary>
        public int Timeout
        {
            // Starts at 5 and is replaced from Dashboard.config.
            get { return timeout; }
            set { timeout = value; }
        }

        public String InstallPath
        {
            // LoadConfigFile overwrites this with Application.StartupPath on every load.
            get { return installPath; }
            set { installPath = value; }
        }

        public EServerType NetworkType
        {
            // Decided only for the MEDISOFT core product in LoadDashboardSettings. Otherwise it
            // stays at its default.
            get { return networkType; }
            set { networkType = value; }
        }

        public static String TestVersion
        {
            // Static, so XmlSerializer does not include it when the settings are written to a
            // file.
            get { return testVersion; }
            set { testVersion = value; }
        }


        /// <summary>
        /// Return the error message.
        /// </summary>
        public String ErrorMessage
        {
            // The field is never filled by the loaders here. It holds whatever a caller stores.
            get { return errorMessage; }
            set { errorMessage = value; }
        }

        /// <summary>
        /// If this is true the app will automatically go out and get updates. TurnOffUpdates and NotifyOfUpdatesOnly will override this if they are set to true.
        /// </summary>
        public bool UpdateAutomatically
        {
            // This class stores each update flag on its own. The precedence between
            // UpdateAutomatically, NotifyOfUpdatesOnly and TurnOffUpdates is not applied here.
            get { return updateAutomatically; }
            set
            {
                if (value != updateAutomatically)
                {
                    updateAutomatically = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// If this is true the app will notify the user that an update is available and allow them to choose to update, or have the updater download the updates in the background for them.  This will override UpdateAutomatically.
        /// </summary>
        public bool NotifyOfUpdatesOnly
        {
            get { return notifyOfUpdatesOnly; }
            set
            {
                if (value != notifyOfUpdatesOnly)
                {
                    notifyOfUpdatesOnly = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// If this is true no checks for updates will be made at all.  This overrides UpdateAutomatically and NotifyOfUpdatesOnly.
        /// </summary>
        public bool TurnOffUpdates
        {
            get { return turnOffUpdates; }
            set
            {
                if (value != turnOffUpdates)
                {
                    turnOffUpdates = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// If true the app will check for updates every time it runs regardless of the date of the last check.  This overrides CheckEveryX.
        /// </summary>
        public bool CheckEveryTimeAppRuns
        {
            // Stored independently of CheckEveryX. The override described above is not applied in
            // this class.
            get { return checkEveryTimeAppRuns; }
            set
            {
                if (value != checkEveryTimeAppRuns)
                {
                    checkEveryTimeAppRuns = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// How many times should we check for updates each day (When applicable and CheckEveryTimeAppRuns is false).
        /// </summary>
        public bool CheckEveryX
        {
            get { return checkEveryX; }
            set
            {
                if (value != checkEveryX)
                {
                    checkEveryX = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// The number of frequency time to wait before checking for updates (Used in conjunction with CheckFrequency)
        /// </summary>
        public decimal CheckNumber
        {
            // A decimal, so fractional counts such as 1.5 are stored as given. No range check is
            // made here.
            get { return checkNumber; }
            set
            {
                if (value != checkNumber)
                {
                    checkNumber = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// The frequency of time to wait before checking for updates.  (Value may be "months", "weeks", "days", "hours", or "minutes")
        /// </summary>
        public string CheckFrequency
        {
            // Any string is accepted. The values listed in the summary are not checked here.
            get { return checkFrequency; }
            set
            {
                if (value != checkFrequency)
                {
                    checkFrequency = value;
                    appSettingsChanged = true;
                }
            }
        }


        /// <summary>
        /// The last time we ran an update
        /// </summary>
        public DateTime LastUpdated
        {
            // Comparison uses DateTime equality, so only a different tick count marks a change.
            get { return lastUpdated; }
            set
            {
                if (value != lastUpdated)
                {
                    lastUpdated = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Are we logging messages other than errors
        /// </summary>
        public bool LogErrors
        {
            get { return logErrors; }
            set
            {
                if (value != logErrors)
                {
                    logErrors = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Are we logging informational messages about the update service (Like when we started it and when we ended it)
        /// </summary>
        public bool LogUpdates
        {
            get { return logUpdates; }
            set
            {
                if (value != logUpdates)
                {
                    logUpdates = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// Are we logging informational messages about the update service for ALL products?  This value will flip back to false once it is read (So it only applies for one cycle)
        /// </summary>
        public bool LogAllProductsOnNextUpdate
        {
            // The getter only returns the stored value. Nothing in this property resets it after a
            // read.
            get { return logAllProductsOnNextUpdate; }
            set
            {
                if (value != logAllProductsOnNextUpdate)
                {
                    logAllProductsOnNextUpdate = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// What format should log packages be output in (txt or csv)
        /// </summary>
        public string LogFormat
        {
            get { return logFormat; }
            // Any string is accepted. "txt" and "csv" are not checked here.
            set
            {
                if (value != logFormat)
                {
                    logFormat = value;
                    appSettingsChanged = true;
                }
            }
        }

        /// <summary>
        /// The Dictionary web service for the URL Dictionary Feature.
        /// </summary>
        public String DictionaryWebService
        {
            // Replaced from the Online Updates settings file when that file exists. Setting it
            // does not raise appSettingsChanged.
            get { return dictionaryWebService; }
            set { dictionaryWebService = value; }
        }

        public int WebServiceTimeOut
        {
            // Copied from the Online Updates settings file. It does not mark a change.
            get { return webServiceTimeout; }
            set { webServiceTimeout = value; }
        }

        /// <summary>
        /// The service-approval web service (BelriBex.Shared.Web WebTasks.GetServiceApproval); by
        /// default the stand-in stubs/ServiceApproval on this machine.
        /// </summary>
        public String ServiceApprovalWebService { get; set; } = "http://127.0.0.1:14390/";

        /// <summary>
        /// The value of the failure daily.
        /// </summary>
        public DateTime FailDaily
        {
            // Plain value, with DateTime.MinValue by default.
            get { return failDaily; }
            set { failDaily = value; }
        }

        /// <summary>
        /// Gets/Sets the value from the record the Communications Manager reads from the database.
        /// </summary>
        public int TransmissionTimeLimit
        {
            get { return timeLimit; }
            // Unlike the change-only setters, this always raises appSettingsChanged, even for an
            // equal value. LoadCommMsgrConfig assigns through it, so every Messenger config load
            // marks the settings as changed.
            set
            {
                timeLimit = value;
                appSettingsChanged = true;
            }
        }

        public bool LogMessageData
        {
            get { return logMessages; }
            // Same field as LogMessages, but this setter always raises appSettingsChanged.
            // LoadCommMsgrConfig uses it whenever the LogMessageData key is present.
            set
            {
                logMessages = value;
                appSettingsChanged = true;
            }
        }

        public String LocalIPAddress
        {
            get { return localIpAddress; }
            // Always raises appSettingsChanged. The Messenger loader writes the field directly
            // instead, so a load does not mark a change through this setter.
            set
            {
                localIpAddress = value;
                appSettingsChanged = true;
            }
        }

        /// <summary>
        /// Returns whether or not system is setup to use BAIG.
        /// </summary>
        public Boolean BAData
        {
            get { return bAData; }
            // Always raises appSettingsChanged. The loader writes the field directly, so only
            // callers mark it changed.
            set
            {
                bAData = value;
                appSettingsChanged = true;
            }
        }

        /// <summary>
        /// Timeout in seconds for Outbound Messages
        /// </summary>
        public int OutboundTimeout
        {
            get { return outboundTimeout; }
            set { outboundTimeout = value; }
        }

        /// <summary>
        /// Timeout in seconds for Inbound Messages
        /// </summary>
        public int InboundTimeout
        {
            get { return inboundTimeout; }
            set { inboundTimeout = value; }
        }

        public Boolean ShowWarnings
        {
            // The plain setters from here through the enable flags do not raise
            // appSettingsChanged. Their values are loaded from config but are never written back
            // by SaveAppSettings.
            get { return showWarnings; }
            set { showWarnings = value; }
        }

        public Boolean RebuildPervasiveDb
        {
            get { return rebuildPervasiveDB; }
            set { rebuildPervasiveDB = value; }
        }

        /// <summary>
        /// Set from the Manager config's EnableSpringCharts key on every Manager load.
        /// </summary>
        public bool EnableSpringCharts
        {
            get { return enableSpringCharts; }
            set { enableSpringCharts = value; }
        }

        public bool EnableMedinotes
        {
            get { return enableMedinotes; }
            set { enableMedinotes = value; }
        }

        /// <summary>
        /// Both Medisoft enable flags are read only when the Manager's core product equals
        /// MEDISOFT, and stay false otherwise.
        /// </summary>
        public bool EnableMedisoftClinical
        {
            get { return enableMedisoftClinical; }
            set { enableMedisoftClinical = value; }
        }

        public bool EnableMedisoftStandard
        {
            get { return enableMedisoftStandard; }
            set { enableMedisoftStandard = value; }
        }

        /// <summary>
        /// Both Welnenix enable flags are read only when the Manager's core product equals
        /// WELNENIX.
        /// </summary>
        public bool EnableWelnenixStandard
        {
            get { return enableWelnenixStandard; }
            set { enableWelnenixStandard = value; }
        }

        public bool EnableRelayHealth
        {
            get { return enableRelayHealth; }
            set { enableRelayHealth = value; }
        }

        public bool EnablePracticePartner
        {
            get { return enablePracticePartner; }
            set { enablePracticePartner = value; }
        }

        public bool EnableWelnenixMD
        {
            get { return enableWelnenixMD; }
            set { enableWelnenixMD = value; }
        }

        /// <summary>
        /// Defaults to true, and no loader here changes it.
        /// </summary>
        public Boolean EnableInstantDX
        {
            get { return enableInstantDX; }
            set { enableInstantDX = value; }
        }

        public Boolean EnableMedtuity
        {
            get { return enableMedtuity; }
            set { enableMedtuity = value; }
        }

        public Boolean EnableMDAware
        {
            get { return enableMDAware; }
            set { enableMDAware = value; }
        }

        public bool Registration_MOS_Option
        {
            get { return registration_MOS_Option; }
            set { registration_MOS_Option = value; }
        }

        public DatabaseProvider DatabaseType
        {
            // Set by the config loaders. The Dashboard settings file supplies a value only when no
            // loader has set one.
            get { return databaseType; }
            set { databaseType = value; }
        }

        public string ApplicationTitle
        {
            get { return applicationTitle; }
            set { applicationTitle = value; }
        }

        public bool StandAloneMode
        {
            // Controls whether LoadCommMgrConfig reads the practice and shared database keys.
            get { return standAloneMode; }
            set { standAloneMode = value; }
        }
        public string PracticeServer
        {
            // Filled only in stand-alone mode from the Manager config. Otherwise it remains null.
            get { return practiceServer; }
            set { practiceServer = value; }
        }
        public string PracticeDatabase
        {
            get { return practiceDatabase; }
            set { practiceDatabase = value; }
        }
        public bool ShutDownReminder
        {
            get { return shutdownReminder; }
            set { shutdownReminder = value; }
        }
        public bool Configured
        {
            // Read from the required Configured key of the Messenger config.
            get { return configured; }
            set { configured = value; }
        }
        public bool ConnectionsReminder
        {
            get { return connectionsReminder; }
            set { connectionsReminder = value; }
        }
        #endregion

        #region Static Public Methods

	/// <summary>
	/// Returns our instance of ConfigSettings (Singleton)
	/// </summary>
	public static ApplicationSettings appSettings()
	{
	    
	    // Precondition: CurrentBelriBex must be set before the first call. With None there are
	    // no config or path rules to follow, so this throws instead of returning a half-built
	    // object.
	    if (CurrentBelriBex == eBelriBexs.None)
	    {
		throw new ApplicationException("The Current BelriBex has not been set. This must be set in the Program.cs file before using.");
	    }

	    // Creation is lazy and runs once. Instance is assigned before LoadConfigFile, so
	    // LoadFrameworkConfig's call to ForceReloadOfConfig during the first load reaches this
	    // same object and does not build another.
	    if (Instance == null)
	    {
                Instance = new ApplicationSettings();
                // LoadConfigFile logs and swallows its own exceptions. A failed load leaves a
                // partly filled Instance, and later calls do not retry because Instance is no
                // longer null.
                Instance.LoadConfigFile();
	    }

	    return Instance;


	}

        /// <summary>
        /// Reruns LoadConfigFile on the existing singleton, so fields the new load does not touch
        /// keep their previous values. It throws like appSettings() when CurrentBelriBex is None.
        /// </summary>
        public static void ForceReloadOfConfig()
        {
            appSettings().LoadConfigFile();
        }


        /// <summary>
        /// Static choice of which program is running. It drives the constructor, LoadConfigFile and
        /// SetPath, and must be assigned before appSettings() is first called.
        /// </summary>
        private static eBelriBexs currentBelriBex;
        public static eBelriBexs CurrentBelriBex
        {
            get
            {
                return currentBelriBex;
            }
            set
            {
                currentBelriBex = value;
            }
        }

        /// <summary>
        /// Filled only by LoadOUConfig from the CoreProductFileName key. A missing key makes that
        /// load fail.
        /// </summary>
        private string coreProductFileName;
        public String CoreProductFileName
        {
            get
            {
                return coreProductFileName;
            }
            set
            {
                coreProductFileName = value;
            }
        }

        /// <summary>
        /// Read from the Framework config. A missing key falls back to false.
        /// </summary>
        private bool showDebugMessages;
        public bool ShowDebugMessages
        {
            get
            {
                return showDebugMessages;
            }
            set
            {
                showDebugMessages = value;
            }
        }

        /// <summary>
        /// Read from the Messenger config only when the SyncLibraries key exists.
        /// </summary>
        private Boolean syncLibraries;
        public Boolean SyncLibraries
        {
            get
            {
                return syncLibraries;
            }
            set
            {
                syncLibraries = value;
            }
        }
        /// <summary>
        /// Set only when the Messenger config has the key. The value has surrounding whitespace
        /// trimmed.
        /// </summary>
        private string demSchCrossRefLocation;
        public string DemSchCrossRefLocation
        {
            get
            {
                return demSchCrossRefLocation;
            }
            set
            {
                demSchCrossRefLocation = value;
            }
        }
        private string billCodeCrossRefLocation;
        public string BillCodeCrossRefLocation
        {
            get
            {
                return billCodeCrossRefLocation;
            }
            set
            {
                billCodeCrossRefLocation = value;
            }
        }

        /// <summary>
        /// LoadCommMsgrConfig assigns a fixed path here rather than reading it from config.
        /// </summary>
        private string ppServerDirectory;
        public string PPServerDirectory
        {
            get
            {
                return ppServerDirectory;
            }
            set
            {
                ppServerDirectory = value;
            }
        }

        public int Choice_Port
        {
            get
            {
                return choice_port;
            }
            set
            {
                // Change-only setter. The Messenger loader writes choice_port directly, so a
                // loaded port does not mark a change.
                if (value != choice_port)
                {
                    this.choice_port = value;
                    appSettingsChanged = true;

                }

            }
        }

        public string Choice_Url
        {
            get
            {
                return choice_url;
            }
            set
            {
                // Change-only setter. The loader writes the trimmed config value straight to the
                // field.
                if (value != choice_url)
                {
                    this.choice_url = value;
                    appSettingsChanged = true;

                }

            }
        }
        /// <summary>
        /// Loads in three steps whose order matters. Config loaders set coreProduct and version,
        /// SetPath uses those to build the product folder, and the settings-file loaders read from
        /// that folder. An exception in any step skips the steps after it.
        /// </summary>
        private void LoadConfigFile()
        {
            try
            {
                // Refreshed on every load, including reloads through ForceReloadOfConfig.
                installPath = Application.StartupPath;
                // HL7Manager reads the Manager config and then the Messenger config. Keys both
                // files set, such as core product, version, Registration_MOS_Option, shared server
                // and database, and DatabaseType, end up with the Messenger values.
                switch (CurrentBelriBex)
                {
                    case eBelriBexs.None:
                        break;
                    case eBelriBexs.HL7Manager:
                        LoadCommMgrConfig();
                        LoadCommMsgrConfig();
                        break;
                    case eBelriBexs.HL7Messenger:
                        LoadCommMsgrConfig();
                        break;
                    case eBelriBexs.Dashboard:
                        LoadDashboardConfig();
                        break;
                    case eBelriBexs.OnlineUpdates:
                        LoadOUConfig();
                        break;
                    case eBelriBexs.Framework:
                        LoadFrameworkConfig();
                        break;
                }
                // Must run after the config loaders, because it needs coreProduct and version. It
                // must run before the second switch, because the settings files live under the
                // path it sets.
                SetPath();
                // For the Dashboard and Online Updates programs, this step reads the XML settings
                // file from the product folder.
                switch (CurrentBelriBex)
                {
                    case eBelriBexs.None:
                        break;
                    case eBelriBexs.HL7Manager:
                        LoadCommMgrSettings();
                        break;
                    case eBelriBexs.HL7Messenger:
                        LoadMessagingSettings();
                        break;
                    case eBelriBexs.Dashboard:
                        LoadDashboardSettings();
                        break;
                    case eBelriBexs.OnlineUpdates:
                        LoadOnlineUpdatesSettings();
                        break;
                    case eBelriBexs.Framework:
                        LoadFrameworkSettings();
                        break;
                }

            }
            catch (Exception e)
            {

                // Logs and continues. No exception leaves LoadConfigFile, so callers cannot tell
                // from it that loading failed.
                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);

            }
        }


        /// <summary>
        /// Reads the Framework exe config. This loader alone can rewrite that config, switching a
        /// Welnenix core product to Medisoft when running outside a Welnenix host, and it treats
        /// missing logging keys as false.
        /// </summary>
        private void LoadFrameworkConfig()
        {
            try
            {

                Configuration xprodConfig;
                // OpenExeConfiguration with a path opens the configuration file that belongs to
                // that executable, here one next to the startup path.
                xprodConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.BelriBexCommon);

                // A missing CoreProduct key makes Settings[...] null, and the
                // NullReferenceException reaches the outer catch, which only logs.
                coreProduct = xprodConfig.AppSettings.Settings[Resource.CoreProduct].Value;
                
                // The host check runs only when this process's executable path lacks "welnenix"
                // (case-insensitive). If the config still names Welnenix in that case, the code
                // switches the core product to Medisoft. It takes the version from the running
                // executable's major file version, writes both values back to the shared config,
                // and then reloads.
                if (!System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName.ToLower().Contains("welnenix"))
                {
                    if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                    {
                        System.Diagnostics.FileVersionInfo fileInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName);
                        // Set before the save so the Framework branch of SaveAppSettings writes
                        // the Version and CoreProduct keys.
                        boUpdate = true;
                        // Goes through the property, so the differing value raises
                        // appSettingsChanged. Without that, SaveAppSettings would return at once
                        // and write nothing.
                        CoreProduct = "Medisoft";
                        MedisoftVersion = fileInfo.FileMajorPart.ToString();
                        SaveAppSettings(eBelriBexs.Framework);
                        // Reloads the whole configuration on this same instance. That reload reads
                        // the rewritten config, whose core product now equals MEDISOFT, so the
                        // host check does not repeat. Execution then returns here and the rest of
                        // this method runs again with the updated values.
                        ApplicationSettings.ForceReloadOfConfig();
                    }
                }
                    
                if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                {
                    // After a Welnenix-to-Medisoft switch, the version taken from the executable is
                    // kept. Otherwise it comes from the Version key.
                    if (boUpdate)
                    {
                        // SaveAppSettings has already written the executable's major version into
                        // the Version key, so after a successful switch both branches give the
                        // same value.
                        medisoftVersion = MedisoftVersion;
                    }
                    else 
                    {
                        medisoftVersion = xprodConfig.AppSettings.Settings[Resource.Version].Value;
                    }
                    
                    version = medisoftVersion;
                }
                else if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                {
                    // The WELNENIX path reads the Version key only. The product-specific version
                    // keys the other loaders use are not consulted here.
                    welnenixVersion = xprodConfig.AppSettings.Settings[Resource.Version].Value;
                    
                    version = welnenixVersion;
                }

                try
                {
                    // Each logging key is optional. A missing key throws NullReferenceException
                    // and falls back to false. A present but non-boolean value throws
                    // FormatException, which is not caught here and skips the remaining keys
                    // through the outer catch.
                    logEvents = bool.Parse(xprodConfig.AppSettings.Settings[Resource.LogEvents].Value);
                }
                catch (System.NullReferenceException)
                {
                    logEvents = false;
                }

                try
                {
                    logMessages = bool.Parse(xprodConfig.AppSettings.Settings[Resource.LogMessages].Value);
                }
                catch (System.NullReferenceException)
                {
                    // Goes through the plain property, which, like the field, sets logMessages
                    // without marking a change.
                    LogMessages = false;
                }

                try
                {
                    logScripts = bool.Parse(xprodConfig.AppSettings.Settings[Resource.LogScripts].Value);
                }
                catch (System.NullReferenceException)
                {
                    logScripts = false;
                }

                try
                {
                    LogInitializer = bool.Parse(xprodConfig.AppSettings.Settings[Resource.LogInitializer].Value);
                }
                catch (System.NullReferenceException)
                {
                    LogInitializer = false;
                }

                try
                {
                    ShowDebugMessages = bool.Parse(xprodConfig.AppSettings.Settings[Resource.ShowDebugMessages].Value);
                }
                catch (System.NullReferenceException)
                {
                    ShowDebugMessages = false;
                }

                try
                {
                    UseCache = bool.Parse(xprodConfig.AppSettings.Settings[Resource.UseCache].Value);
                }
                catch (System.NullReferenceException)
                {
                    UseCache = false;
                }
                

            }
            catch (Exception e)
            {

                // Unlike the other config loaders, this catch does not rethrow. A Framework config
                // failure leaves earlier values in place, and loading continues to SetPath.
                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                // Try to configure the software. 
                if (coreProduct.Length == 0)
                {
                    // An empty core product goes back to the default, which SetPath will not match
                    // to a folder.
                    coreProduct = "SynoLin";
                }

                if (version.Length == 0)
                {
                    version = "";
                }
                
            }
        }

        private void LoadOUConfig()
        {
            try
            {

                Configuration ouConfig;
                // CoreProductFileName is read for Online Updates only. DatabaseType is tied to the
                // product here: Medisoft uses Advantage and Welnenix uses SqlServer.
                ouConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.OUClient);

                coreProduct = ouConfig.AppSettings.Settings[Resource.CoreProduct].Value;
                // If the core product matches neither Medisoft nor Welnenix, version and DatabaseType
                // stay unchanged. SetPath will then find no path and throw.
                if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                {
                    // The product version key is required for this branch. A missing key throws
                    // and ends the load.
                    medisoftVersion = ouConfig.AppSettings.Settings[Resource.MedisoftProductVersion].Value;
                    version = medisoftVersion;
                    DatabaseType = DatabaseProvider.Advantage;
                }
                else if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                {
                    welnenixVersion = ouConfig.AppSettings.Settings[Resource.WelnenixProductVersion].Value;
                    version = welnenixVersion;
                    DatabaseType = DatabaseProvider.SqlServer;
                }

                // Read for every core product, including one that matched neither branch above.
                CoreProductFileName = ouConfig.AppSettings.Settings[Resource.CoreProductFileName].Value;

            }
            catch (Exception e)
            {

                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                // Logged here, then wrapped and rethrown. LoadConfigFile catches it, logs it
                // again, and skips SetPath and the settings-file step.
                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));

            }
        }



        /// <summary>
        /// Reads the Dashboard exe config. It sets the core product, its version and DatabaseType
        /// the same way as the Online Updates loader, and also reads SecretKey.
        /// </summary>
        private void LoadDashboardConfig()
        {
            try
            {

                Configuration dashConfig;
                dashConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.DashboardUI);
                
                coreProduct = dashConfig.AppSettings.Settings[Resource.CoreProduct].Value;
                if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                {
                    medisoftVersion = dashConfig.AppSettings.Settings[Resource.MedisoftProductVersion].Value;
                    version = medisoftVersion;
                    DatabaseType = DatabaseProvider.Advantage;
                }
                else if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                {
                    welnenixVersion = dashConfig.AppSettings.Settings[Resource.WelnenixProductVersion].Value;
                    version = welnenixVersion;
                    DatabaseType = DatabaseProvider.SqlServer;
                }
                // Required for every core product. A missing key aborts the load through the catch
                // below.
                secretKey = dashConfig.AppSettings.Settings[Resource.SecretKey].Value;

            }
            catch (Exception e)
            {

                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                // The wrapped exception reaches LoadConfigFile, which logs it and does not run
                // SetPath or LoadDashboardSettings.
                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));

            }
        }

        /// <summary>
        /// Reads the Messenger exe config, which HL7Messenger uses alone and HL7Manager reads after
        /// its own. Some keys are required and make the load throw when missing. Others are
        /// optional and keep current values.
        /// </summary>
        private void LoadCommMsgrConfig()
        {
            try
            {
                Configuration commMsgrConfig;
                commMsgrConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.CommunicationsMessenger);

                coreProduct = commMsgrConfig.AppSettings.Settings[Resource.CoreProduct].Value;

                if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                {
                    medisoftVersion = commMsgrConfig.AppSettings.Settings[Resource.MedisoftProductVersion].Value;
                    version = medisoftVersion;
                }    
                else if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                {
                    welnenixVersion = commMsgrConfig.AppSettings.Settings[Resource.WelnenixProductVersion].Value;
                    version = welnenixVersion;
                }

                // bool.Parse accepts only "True" or "False", ignoring case and surrounding
                // whitespace. Anything else throws FormatException, and a missing key throws
                // NullReferenceException. Either one aborts the whole load.
                registration_MOS_Option = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.Registration_MOS_Option].Value);

      

                // Global items for both MGR and Messenger.
                shutdownReminder = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.ShutDownReminder].Value);
                connectionsReminder = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.ConnectionsReminder].Value);
                // Goes through the property, so this line always raises appSettingsChanged.
                // int.Parse rejects non-numeric or out-of-range text and aborts the load.
                TransmissionTimeLimit = int.Parse(commMsgrConfig.AppSettings.Settings[Resource.TransmitLimit].Value);
                configured = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.Configured].Value);
                sharedServer = commMsgrConfig.AppSettings.Settings[Resource.SharedServer].Value;
                sharedDatabase = commMsgrConfig.AppSettings.Settings[Resource.SharedDatabase].Value;
                
             
		    // Optional keys are tested for null first, so older config files without them load
		    // with the current values.
		    if (commMsgrConfig.AppSettings.Settings[Resource.LogEvents] != null)
		    {
		        logEvents = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.LogEvents].Value);    
		    }

		    if (commMsgrConfig.AppSettings.Settings[Resource.LogMessageData] != null)
		    {
		        // Uses the property, so this path also raises appSettingsChanged.
		        LogMessageData = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.LogMessageData].Value);
		    }

                        // Older versions of the configuration file won't contain this value.
                        if (commMsgrConfig.AppSettings.Settings[Resource.BAData] == null)
                        {
                            bAData = false;
                        }
                        else
                        {
                            bAData = bool.Parse(commMsgrConfig.AppSettings.Settings[Resource.BAData].Value);
                        }

		    if (commMsgrConfig.AppSettings.Settings[Resource.LocalIp] != null)
		    {
			// The raw value is stored as read. It is not checked as an address here.
			localIpAddress = commMsgrConfig.AppSettings.Settings[Resource.LocalIp].Value;
		    }

				
                    if (commMsgrConfig.AppSettings.Settings[Resource.SyncLibraries] != null)
                    {
                        SyncLibraries = Boolean.Parse(commMsgrConfig.AppSettings.Settings[Resource.SyncLibraries].Value);
                    }

		 // The DatabaseType key is required. Only "SQLSERVER" in any letter case selects
		 // SqlServer. For example, "SqlServer" gives SqlServer, while "Sql", "Advantage" or an
		 // empty value all give Advantage.
		 string type = commMsgrConfig.AppSettings.Settings[Resource.DatabaseType].Value;
                // Overwrites any DatabaseType set by LoadCommMgrConfig when running as HL7Manager.
                if (type.ToUpper() == "SQLSERVER")
		{
		    DatabaseType = DatabaseProvider.SqlServer;
		}
		else
		{
		    DatabaseType = DatabaseProvider.Advantage;
		}

                    if (commMsgrConfig.AppSettings.Settings[Resource.DemSchCrossRef] != null)
                    {
                        // A present key is trimmed before it is stored. A present key with an
                        // empty value stores an empty string.
                        DemSchCrossRefLocation = commMsgrConfig.AppSettings.Settings[Resource.DemSchCrossRef].Value.Trim();
                       
                    }
                        
                    if (commMsgrConfig.AppSettings.Settings[Resource.BillCodeCrossRef] != null)
                    {
                        BillCodeCrossRefLocation = commMsgrConfig.AppSettings.Settings[Resource.BillCodeCrossRef].Value.Trim();
                    }

                // Fixed value assigned on every Messenger load, whatever the config holds.
                PPServerDirectory = @"P:\PPart\";

                    if (commMsgrConfig.AppSettings.Settings[Resource.Choice_Port] != null)
                    {
                        // TryParse fails for negative or non-numeric text such as "-5" or "abc",
                        // and zero is ignored, so those cases keep the current port. For example,
                        // "8080" stores 8080. A value above int.MaxValue wraps to a negative
                        // number when the cast runs unchecked, as C# does by default.
                        uint parsed = 0;
                        if (uint.TryParse(commMsgrConfig.AppSettings.Settings[Resource.Choice_Port].Value, out parsed))
                        {
                            if (parsed != 0)
                                this.choice_port = (int) parsed;
                        }
                    }

                    if (commMsgrConfig.AppSettings.Settings[Resource.Choice_Url] != null)
                    {
                        // Trimmed and written to the field without the setter, so no change is
                        // marked.
                        this.choice_url = commMsgrConfig.AppSettings.Settings[Resource.Choice_Url].Value.Trim();
                    }
            }
            catch (Exception e)
            {

                BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                // The wrapped exception is logged a second time by LoadConfigFile, which then
                // skips SetPath.
                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));

            }
        }

        /// <summary>
        /// Reads the Manager exe config, including the product enable flags. In stand-alone mode it
        /// also reads the practice and shared database settings. HL7Manager reads this before the
        /// Messenger config.
        /// </summary>
        private void LoadCommMgrConfig()
        {
            try
            {

                Configuration commMgrConfig;
                commMgrConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.CommunicationsManager);

                coreProduct = commMgrConfig.AppSettings.Settings[Resource.CoreProduct].Value;

                if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                {
                    medisoftVersion = commMgrConfig.AppSettings.Settings[Resource.MedisoftProductVersion].Value;
                    version = medisoftVersion;
                    
                    // Setup what type of Medisoft Product we are
                    enableMedisoftClinical = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableMedisoftClinical].Value);
                    enableMedisoftStandard = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableMedisoftStandard].Value);

                }
                else if (coreProduct.ToUpper().Equals(EProducts.WELNENIX.ToString().ToUpper()))
                {
                    welnenixVersion = commMgrConfig.AppSettings.Settings[Resource.WelnenixProductVersion].Value;
                    version = welnenixVersion;
                    // Both Welnenix flags are required for the WELNENIX core product.
                    enableWelnenixStandard = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableWelnenixStandard].Value);
                    enableWelnenixMD = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableWelnenixMD].Value);
                }
                // Required whatever the core product, as are the next six keys. A core product
                // matching neither branch still needs them.
                applicationTitle = commMgrConfig.AppSettings.Settings[Resource.ApplicationTitle].Value;
                registration_MOS_Option = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.Registration_MOS_Option].Value);
                standAloneMode = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.StandAloneMode].Value);
                
                enableMedinotes = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableMedinotes].Value);
                enableSpringCharts = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableSpringCharts].Value);
                enablePracticePartner = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnablePracticePartner].Value);
                enableRelayHealth = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.EnableRelayHealth].Value);

		    // Optional here. The Messenger config read afterwards can replace it again for
		    // HL7Manager.
		    if (commMgrConfig.AppSettings.Settings[Resource.LogEvents] != null)
		    {
			logEvents = bool.Parse(commMgrConfig.AppSettings.Settings[Resource.LogEvents].Value);
		    }
                // Only stand-alone mode reads these keys. Otherwise practiceServer and
                // practiceDatabase stay null, and the shared values come from the Messenger
                // config.
                if (standAloneMode)
                {
                    practiceServer = commMgrConfig.AppSettings.Settings[Resource.PracticeServer].Value;
                    sharedServer = commMgrConfig.AppSettings.Settings[Resource.SharedServer].Value;
                    sharedDatabase = commMgrConfig.AppSettings.Settings[Resource.SharedDatabase].Value;

                    string type = commMgrConfig.AppSettings.Settings[Resource.DatabaseType].Value;
                    // Same mapping as in the Messenger loader: only "SQLSERVER" in any case gives
                    // SqlServer, and every other value gives Advantage.
                    if (type.ToUpper() == "SQLSERVER")
                    {
                        databaseType = DatabaseProvider.SqlServer;
                    }
                    else
                    {
                        databaseType = DatabaseProvider.Advantage;
                    }

                    practiceDatabase = commMgrConfig.AppSettings.Settings[Resource.PracticeDatabase].Value;
                }
            }
            catch (Exception e)
            {

                BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));

            }
        }

        private void LoadFrameworkSettings()
        {
            
        }
        /// <summary>
        /// Reads the Online Updates settings file from the product folder set by SetPath. A missing
        /// file silently keeps the defaults.
        /// </summary>
        private void LoadOnlineUpdatesSettings()
        {
            FileStream ouFileStream = null;

            try
            {

                // XmlSerializer builds a separate ApplicationSettings object from the file. The
                // selected self-update values are then copied from it onto this instance one by
                // one.
                XmlSerializer ouDeserializer = new XmlSerializer(typeof(ApplicationSettings));
                FileInfo ouFileInfo = new FileInfo(AllUserAppDataPath + "\\" + Resource.OUClientConfig);
                if (ouFileInfo.Exists)
                {
                    ouFileStream = ouFileInfo.OpenRead();
                    ApplicationSettings ouSettings = (ApplicationSettings)ouDeserializer.Deserialize(ouFileStream);
                    updateAutomatically = ouSettings.UpdateAutomatically;
                    notifyOfUpdatesOnly = ouSettings.NotifyOfUpdatesOnly;
                    turnOffUpdates = ouSettings.TurnOffUpdates;
                    checkEveryTimeAppRuns = ouSettings.CheckEveryTimeAppRuns;
                    checkEveryX = ouSettings.CheckEveryX;
                    checkNumber = ouSettings.CheckNumber;
                    checkFrequency = ouSettings.CheckFrequency;
                    lastUpdated = ouSettings.LastUpdated;
                    logErrors = ouSettings.LogErrors;
                    logUpdates = ouSettings.LogUpdates;
                    logAllProductsOnNextUpdate = ouSettings.LogAllProductsOnNextUpdate;
                    logFormat = ouSettings.LogFormat;
                    defaultDirectory = ouSettings.DefaultDirectory;
                    dictionaryWebService = ouSettings.DictionaryWebService;
                    webServiceTimeout = ouSettings.WebServiceTimeOut;
                    // Assigned through the property, so a value different from the current one
                    // raises appSettingsChanged.
                    LogEvents = ouSettings.LogEvents;

                }
            }
            catch (Exception e)
            {

                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                // The wrapped exception is caught and logged by LoadConfigFile. Nothing after this
                // point in the load runs.
                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));

            }
            finally
            {
                // Closed here on both success and failure, so the file is not left open after an
                // exception.
                if (ouFileStream != null)
                {
                    ouFileStream.Close();
                }
            }
        }
        private void LoadCommMgrSettings()
        {
        }

        private void LoadMessagingSettings()
        {
        }

        /// <summary>
        /// Reads Dashboard.config from the product folder and copies its values onto this instance.
        /// For the MEDISOFT core product it then replaces the shared server with the registry value
        /// and decides whether the connection is local or remote.
        /// </summary>
        private void LoadDashboardSettings()
        {
            FileStream ddFileStream = null;

            try
            {

                XmlSerializer ddDeserializer = new XmlSerializer(typeof(ApplicationSettings));
                FileInfo ddFileInfo = new FileInfo(allUsersAppDataPath + "\\Dashboard.config");
                if (ddFileInfo.Exists)
                {
                    ddFileStream = ddFileInfo.OpenRead();
                    // Setters with side effects, such as CoreProduct and Version on static fields,
                    // run during deserialization and change the shared values before the copy
                    // below.
                    ApplicationSettings ddSettings = (ApplicationSettings)ddDeserializer.Deserialize(ddFileStream);
                    // A private field of another instance is reachable here because both objects
                    // have the same class.
                    upToDate = ddSettings.upToDate;
                    settingsSaved = ddSettings.SettingsSaved;
                    // Reads the shared static core product. After deserialization, that value is
                    // whatever the file held, or the value already in memory if the file had none.
                    coreProduct = ddSettings.CoreProduct;
                    lastProfile = ddSettings.LastProfile;
                    logEvents = ddSettings.LogEvents;
                    logMessages = ddSettings.LogMessages;

                    // An empty LogFilePath in the file keeps the folder SetPath assigned.
                    if (ddSettings.LogFilePath.Length > 0)
                    {
                        logFilePath = ddSettings.LogFilePath;
                    }
                    sharedDatabase = ddSettings.SharedDatabase;
                    // A DatabaseType set by LoadDashboardConfig wins. The file's value is used
                    // only when the core product matched neither MEDISOFT nor WELNENIX there.
                    if (this.databaseType == DatabaseProvider.None)
                    {
                        this.databaseType = ddSettings.DatabaseType;
                    }
                    sharedLogin = ddSettings.SharedLogOn;
                    sharedServer = ddSettings.sharedServer;
                    
                    sharedPass = ddSettings.SharedPassword;
                    welnenixVersion = ddSettings.WelnenixVersion;
                    medisoftVersion = ddSettings.MedisoftVersion;
                    simpleOutput = ddSettings.SimpleOutput;
                    timeout = ddSettings.Timeout;
                    defaultDirectory = ddSettings.DefaultDirectory;

                    // An empty key in the file keeps the value read from the dashboard exe config.
                    if (ddSettings.SecretKey.Length > 0)
                    {
                        secretKey = ddSettings.SecretKey;
                    }

                    // MEDISOFT CHECK!
                    // The shared server comes from the registry; whether the connection is
                    // local or remote comes from the last connection file, or from the
                    // presence of the local database client library.

                    if (coreProduct.ToUpper().Equals(EProducts.MEDISOFT.ToString().ToUpper()))
                    {
                        // The registry value overwrites the sharedServer just copied from the
                        // file.
                        sharedServer = Utils.GetMediSoftSharedServerFromRegistry();

                        string lastConFile = Path.GetDirectoryName(Application.ExecutablePath) + @"\LastCon.cfg";
                        if (File.Exists(lastConFile))
                        {
                            IniFile.FilePath = lastConFile;
                            // Only the exact text "Remote" selects REMOTE. Any other returned
                            // value, such as "remote" or an empty string, gives LOCAL.
                            string conType = IniFile.IniReadValue("Connection","Type");

                            if (conType == "Remote")
                                networkType = EServerType.REMOTE;
                            else 
                                networkType = EServerType.LOCAL;
                        }
                        else 
                        {
                            // Without LastCon.cfg, the choice depends on whether adsloc32.dll sits
                            // next to the executable: present gives LOCAL, absent gives REMOTE.
                            string possibleSharedData = Path.GetDirectoryName(Application.ExecutablePath) + "\\adsloc32.dll";
                            if (File.Exists(possibleSharedData))
                                networkType = EServerType.LOCAL;
                            else 
                                networkType = EServerType.REMOTE;
                        }                  
                    }                    
                }
            }
            catch (Exception e)
            {
                // Wrapped in DashboardException without logging here. LoadConfigFile catches and
                // logs it.
                throw (new DashboardException(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));
            }
            finally
            {
                if (ddFileStream != null)
                {
                    ddFileStream.Close();
                }
            }
        }

        /// <summary>
        /// Turns the all-users root into a product folder for the running program. It cuts
        /// AllUserAppDataPath at the end of the last XPAppData marker (or, failing that, the last
        /// VistaAppData marker), then appends the product folder, version and program subfolder.
        /// The result is stored in AllUserAppDataPath and the log path.
        /// </summary>
        private void SetPath()
        {
            string xprodAppDataPath = string.Empty;
            string testPath;

            // Read the rest of the config file.
            switch (CurrentBelriBex)
            {
                case eBelriBexs.HL7Manager:
                case eBelriBexs.HL7Messenger:
                    // The Medisoft/Welnenix match uses Contains under the current culture, so a core
                    // product such as "Medisoft Network" also matches.
                    if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.MEDISOFT.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {

                        testPath = string.Empty;
                        // Path replacement is done to be compatible with any language OS. 

                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            // Example: with X standing for Resource.XPAppData, "D:\Data\X\Sub" is
                            // cut to "D:\Data\X" and becomes "D:\Data\X\Medisoft\9\HL7\" for
                            // version 9. On a reload, "D:\Data\X\Medisoft\9\HL7\" cuts back to
                            // "D:\Data\X", so the folders do not nest, as long as the later
                            // segments do not contain the marker.
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }


                        // Both HL7 programs share the HL7 subfolder, so their settings and logs go
                        // to the same place.
                        xprodAppDataPath = testPath + @"\Medisoft\" + version + @"\HL7\";


                    }
                    else if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.WELNENIX.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {

                        // Path replacement is done to be compatible with any language OS. 
                        testPath = string.Empty;
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }

                        xprodAppDataPath = testPath + @"\Welnenix" + @"\" + version + @"\HL7\";

                    }


                    // The Comm Messenger uses this to find its configuration, so the config file path
                    // is set up here so it gets read/written correctly.
                    AllUserAppDataPath = xprodAppDataPath;
                    // In the HL7 case both assignments come before the length check. When no
                    // product matched, AllUserAppDataPath is cleared to an empty string before the
                    // exception below.
                    logFilePath = xprodAppDataPath;
                    // The path is empty only when coreProduct contains neither Medisoft nor Welnenix.
                    // Note that this branch uses Contains, whereas the loaders use Equals.
                    if (xprodAppDataPath.Length <= 0)
                    {
                        throw (new Exception("Error finding config file in All Users Application Data directory."));
                    }
                    

                    break;
                case eBelriBexs.Dashboard:
                    if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.MEDISOFT.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {
                        testPath = string.Empty;
                        // Path replacement is done to be compatible with any language OS. 
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }
                        // In the Dashboard case, AllUserAppDataPath is assigned only inside a
                        // matching branch, so with no match it keeps the root path when the
                        // exception is thrown.
                        xprodAppDataPath = testPath + @"\Medisoft\" + version + @"\Dashboard\";

                        // Assigned through the static property, so a changed path raises
                        // appSettingsChanged.
                        AllUserAppDataPath = xprodAppDataPath;
                        logFilePath = xprodAppDataPath;
                        
                    }
                    else if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.WELNENIX.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {
                        testPath = string.Empty;
                        // Path replacement is done to be compatible with any language OS. 
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }
                        xprodAppDataPath = testPath + @"\Welnenix" + @"\" + version + @"\Dashboard\";
                        // The Welnenix Dashboard branch points AllUserAppDataPath and logFilePath
                        // at the product folder.
                        AllUserAppDataPath = xprodAppDataPath;
                        logFilePath = xprodAppDataPath;
                    }


                    if (xprodAppDataPath.Length <= 0)
                    {
                        throw (new Exception("Error finding dashboard config file in All Users Application Data directory."));
                    }

                    break;
                case eBelriBexs.OnlineUpdates:
                    if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.MEDISOFT.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {
                        testPath = string.Empty;
                        // Path replacement is done to be compatible with any language OS. 
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }
                        // The Online Updates case stores the path only after the length check, so
                        // a failed match leaves AllUserAppDataPath unchanged.
                        xprodAppDataPath = testPath + @"\Medisoft\" + version + @"\OnlineUpdateService\";
                    }
                    else if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.WELNENIX.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {

                        // Path replacement is done to be compatible with any language OS. 
                        testPath = string.Empty;
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }

                        xprodAppDataPath = testPath + @"\Welnenix" + @"\" + version + @"\OnlineUpdateService\";

                    }
                    if (xprodAppDataPath.Length <= 0)
                    {
                        throw (new Exception("Error finding Online Updates config file in All Users Application Data directory."));
                    }

                    AllUserAppDataPath = xprodAppDataPath;
                    // The field is set directly here. Only AllUserAppDataPath, the line before,
                    // marks a change.
                    logFilePath = xprodAppDataPath;

                    break;
                case eBelriBexs.Framework:
                    if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.MEDISOFT.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {
                        testPath = string.Empty;
                        // Path replacement is done to be compatible with any language OS. 
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }
                        // Framework uses the Eligibility subfolder. Like the HL7 case, it assigns
                        // before checking the length.
                        xprodAppDataPath = testPath + @"\Medisoft\" + version + @"\Eligibility\";

                    }
                    else if (coreProduct.ToUpper(CultureInfo.CurrentCulture).Contains(EProducts.WELNENIX.ToString().ToUpper(CultureInfo.CurrentCulture)))
                    {

                        // Path replacement is done to be compatible with any language OS. 
                        testPath = string.Empty;
                        if (allUsersAppDataPath.Contains(Resource.XPAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.XPAppData) + Resource.XPAppData.Length));
                        }
                        else if (allUsersAppDataPath.Contains(Resource.VistaAppData))
                        {
                            testPath = allUsersAppDataPath.Substring(0, (allUsersAppDataPath.LastIndexOf(Resource.VistaAppData) + Resource.VistaAppData.Length));
                        }
                        else
                        {
                            throw new Exception("Error finding the All Users Application Data path: " + allUsersAppDataPath);
                        }

                        xprodAppDataPath = testPath + @"\Welnenix" + @"\" + version + @"\Eligibility\";

                    }
                    AllUserAppDataPath = xprodAppDataPath;
                    // Uses the LogFilePath property, unlike the other cases, so a changed log path
                    // also raises appSettingsChanged.
                    LogFilePath = xprodAppDataPath;
                    if (xprodAppDataPath.Length <= 0)
                    {
                        throw (new Exception("Error finding config file in All Users Application Data directory."));
                    }

                    break;
            }


        }



        #endregion

        #region Static Public Methods

        /// <summary>
        /// Writes the settings of the program named by product, which need not match
        /// CurrentBelriBex, and only when appSettingsChanged is raised. HL7Manager writes nothing.
        /// Errors are logged and rethrown wrapped in ApplicationException.
        /// </summary>
        public Boolean SaveAppSettings(eBelriBexs product)
        {
            

            // With the flag down, nothing is written and false is returned, whatever the caller
            // has changed through setters that do not raise it.
            if (appSettingsChanged)
            {
                StreamWriter sw = null;
                try
                {
                    switch (product)
                    {
                        case eBelriBexs.HL7Manager:
                            break;
                        // Updates five keys in the Messenger exe config, adding each key that is
                        // missing. Boolean values are written as "True" or "False", which
                        // bool.Parse reads back on the next load.
                        case eBelriBexs.HL7Messenger:
				// Save our new settings.
                            try
                            {
				Configuration mgrConfig;
				mgrConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.CommunicationsMessenger);

				// Add-or-update pattern used for each key, so older config files gain the missing
				// keys on their first save.
				if (mgrConfig.AppSettings.Settings[Resource.BAData] == null)
				{
				    mgrConfig.AppSettings.Settings.Add(Resource.BAData, bAData.ToString());
				}
				else
				{
				    mgrConfig.AppSettings.Settings[Resource.BAData].Value = bAData.ToString();
				}

				if (mgrConfig.AppSettings.Settings[Resource.LogEvents] == null)
				{
				    mgrConfig.AppSettings.Settings.Add(Resource.LogEvents, logEvents.ToString());
				}
				else
				{
				    mgrConfig.AppSettings.Settings[Resource.LogEvents].Value = LogEvents.ToString();
				}


				if (mgrConfig.AppSettings.Settings[Resource.LogMessageData] == null)
				{
				    mgrConfig.AppSettings.Settings.Add(Resource.LogMessageData, LogMessageData.ToString());
				}
				else
				{
				    mgrConfig.AppSettings.Settings[Resource.LogMessageData].Value = LogMessageData.ToString();
				}

				if (mgrConfig.AppSettings.Settings[Resource.TransmitLimit] == null)
				{
				    mgrConfig.AppSettings.Settings.Add(Resource.TransmitLimit, TransmissionTimeLimit.ToString());
				}
				else
				{
				    mgrConfig.AppSettings.Settings[Resource.TransmitLimit].Value = TransmissionTimeLimit.ToString();
				}
				if (mgrConfig.AppSettings.Settings[Resource.LocalIp] == null)
				{
				    mgrConfig.AppSettings.Settings.Add(Resource.LocalIp, localIpAddress);
				}
				else
				{
				    mgrConfig.AppSettings.Settings[Resource.LocalIp].Value = LocalIPAddress;
				}

				
                                // Configuration.Save writes the changed appSettings back to the
                                // Messenger's config file.
                                mgrConfig.Save();

                            }
                            catch (Exception e)
                            {

                                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                                // This wrapped exception is caught by the outer catch and wrapped
                                // again, so callers see ApplicationException, then this Exception,
                                // then the original error.
                                throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));
                            }


                            break;
                        case eBelriBexs.Dashboard:
                            // Goes through appSettings(), which throws if CurrentBelriBex is None,
                            // even though this method runs on an existing instance.
                            if (appSettings().LogEvents)
                            {
                                Common.Logging.BelriBexLogging.WriteMessageLogFile("Saving app settings to : " + AllUserAppDataPath + "\\" + "Dashboard.config");
                            }

                            // Creates the product folder from SetPath when it does not exist, so
                            // the first save on a machine succeeds.
                            DirectoryInfo di = new DirectoryInfo(allUsersAppDataPath);

                            if (!di.Exists)
                            {
                                di.Create();
                            }

                            XmlSerializer serializer = new XmlSerializer(typeof(ApplicationSettings));
                            // The false argument overwrites any existing Dashboard.config rather
                            // than appending to it.
                            sw = new StreamWriter(AllUserAppDataPath + "\\" + "Dashboard.config", false);
                            // XmlSerializer writes public read/write instance properties and
                            // ignores static members and [NonSerialized]. So fields marked
                            // [NonSerialized] are still written through their properties, while
                            // static ones such as AllUserAppDataPath and CurrentBelriBex are not.
                            serializer.Serialize(sw, this);

                            // The writer is closed in the outer finally once the switch ends or
                            // throws.
                            break;
                        case eBelriBexs.OnlineUpdates:
                            try
                            {
                                DirectoryInfo ouDi = new DirectoryInfo(allUsersAppDataPath);
                                if (!ouDi.Exists)
                                {
                                    ouDi.Create();
                                }

                                XmlSerializer ouSerializer = new XmlSerializer(typeof(ApplicationSettings));
                                // Written under a fixed file name in the product folder. The inner
                                // finally closes the writer, and the second Close in the outer
                                // finally has no further effect.
                                sw = new StreamWriter(AllUserAppDataPath + "\\" + "OUClient.config", false);
                                ouSerializer.Serialize(sw, this);
                            }
                            catch (Exception e)
                            {
                                Common.Logging.BelriBexLogging.WriteErrorLogFile("Error saving configuration settings. " + e.Message);
                                throw e;
                            }
                            finally
                            {
                                if (sw != null)
                                {
                                    sw.Close();
                                }
                            }
                            break;
                        case eBelriBexs.Framework:
                            // Only the Welnenix-to-Medisoft switch in LoadFrameworkConfig sets
                            // boUpdate. Otherwise a Framework save writes nothing even when
                            // changes are flagged.
                            if (boUpdate)
                            {
                                // Cleared before the write is attempted, so a failed write is not
                                // repeated by a later save.
                                boUpdate = false;
                                try
                                {
                                    Configuration xproductConfig;
                                    xproductConfig = ConfigurationManager.OpenExeConfiguration(Application.StartupPath + @"\" + Resource.BelriBexCommon);
                                    // Both keys must already exist. A missing key throws
                                    // NullReferenceException, which is logged and rethrown
                                    // wrapped.
                                    xproductConfig.AppSettings.Settings[Resource.Version].Value = MedisoftVersion;
                                    xproductConfig.AppSettings.Settings[Resource.CoreProduct].Value = CoreProduct;
                                    xproductConfig.Save();
                                }
                                catch (Exception e)
                                {

                                    Common.Logging.BelriBexLogging.WriteErrorLogFile("Error loading application settings. " + "AllUsersAppDataPath: " + allUsersAppDataPath + "\n" + e.Message + e.StackTrace);
                                    throw (new Exception(Resource.AppDataLoadError + allUsersAppDataPath + "\n", e));
                                }
                            }
                            break;
                    }

                }
                catch (Exception e)
                {
                    BelriBexLogging.WriteErrorLogFile("Error saving configuration settings. " + e.Message);
                    // Every failure from the switch, including the already wrapped ones, reaches
                    // callers as ApplicationException with the save error message.
                    throw (new ApplicationException(Resource.AppSettingsSaveError, e));
                }
                finally
                {
                    if (sw != null)
                    {
                        sw.Close();
                    }
                }

            }
            // Returns the flag's value, not whether a file was written. HL7Manager, or Framework
            // without boUpdate, returns true with the flag raised even though nothing was saved.
            return appSettingsChanged;

        }
        #endregion
    }
}
