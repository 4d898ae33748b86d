using System;

namespace BelriBex.Common
{
    /// <summary>
    /// Members get implicit values in declaration order: Welnenix 0, Medisoft 1, NonPOMIS 2.
    /// Anything that stores or casts these as integers depends on that order staying fixed.
    /// </summary>
    public enum ApplicationType
    {
        Welnenix,
        Medisoft,
        NonPOMIS,
        PNC,
    }

    /// <summary>
    /// Welnenix is 0 and MediSoft is 1 by position. Reordering the members changes any stored or
    /// cast integer value.
    /// </summary>
    public enum CoreProduct
    {
        Welnenix,
        MediSoft
    }

    /// <summary>
    /// SinglePassEncryption is 0 and therefore the default value. DoublePassEncryption is 1.
    /// </summary>
    public enum CryptographyStyle
    {
        SinglePassEncryption,
        DoublePassEncryption
    }


    /// <summary>
    /// These are const fields, so their values are copied into every compiled caller. Changing a
    /// value means rebuilding every assembly that uses it. The struct has no instance data and
    /// serves only to group the names.
    /// </summary>
    public struct EAppSettings
    {
        /// <summary>
        /// Keys are looked up by exact text, so the casing must match the configuration entries.
        /// </summary>
        public const string PRODUCTS = "Products";
        public const string AVAILABLE_PRODUCTS = "AvailableProducts";
        public const string FTP_UPLOAD_ROOT = "ftpUploadRoot";
        public const string FTP_DOWNLOAD_ROOT = "ftpDownloadRoot";
        public const string LOG_FILE_PATH = "LogFilePath";
        public const string LOG_EVENTS = "LogEvents";
    }

    /// <summary>
    /// List of constant calendar type.
    /// </summary>
    public enum ECalendar
    {
        /// <summary>
        /// None is 0, so a calendar setting that was never assigned reads as None rather than
        /// Calendar.
        /// </summary>
        None,
        Calendar,
        Fiscal
    }

    /// <summary>
    /// List of constant units of time.
    /// </summary>
    public struct ECheckWhen
    {
        /// <summary>
        /// Units are lowercase, so parsing input against them needs matching case or a
        /// case-insensitive comparison.
        /// </summary>
        public const string DAYS = "days";
        public const string WEEKS = "weeks";
        public const string MONTHS = "months";
    }

    /// <summary>
    /// List of constant values for various columns
    /// </summary>
    public struct EColumns
    {
        /// <summary>
        /// Column keys are matched by exact text against result sets and DataTables, so the casing
        /// must match the source columns.
        /// </summary>
        public const string PRODUCTID = "ProductID";
        public const string PRODUCT_NAME = "ProductName";
        public const string CORE_PRODUCT = "CoreProduct";
        public const string LOCATION = "Location";
        public const string MAJOR = "Major";
        public const string MINOR = "Minor";
        public const string BUILD = "Build";
        public const string REVISION = "Revision";
        public const string DISPLAY_NAME = "DisplayName";
        public const string DESCRIPTION = "Description";
        public const string UPDATEID = "UpdateID";
        public const string CLIENT_IP = "ClientIPAddress";
        public const string UPDATE_TIME = "UpdateTime";
        public const string FTP_LOCATION = "FTPLocation";
        public const string LINK = "Link";
    }

    /// <summary>
    /// List of constant values for needing comparison between operators.
    /// </summary>
    public struct EComparisonValues
    {
        /// <summary>
        /// Each value holds both the operator and its label, so code that reads the operator back
        /// must compare against the whole string.
        /// </summary>
        public const string LESS_THAN = "< (Less Than)";
        public const string LESS_EQUAL = "<= (Less Than, Equal To)";
        public const string EQUAL = "= (Equal)";
        public const string GREATER_EQUAL = ">= (Greater Than, Equal To)";
        public const string GREATER = "> (Greater Than)";
    }

    /// <summary>
    /// List of constant values that do not need much attention
    /// </summary>
    public struct EConstants
    {
        /// <summary>
        /// Some values here duplicate ones in other structs (ProductName, CoreProduct, Products,
        /// UpdateTime). Changing one copy does not change the others.
        /// </summary>
        public const string ERROR_MESSAGE = "ErrorMessage";
        public const string PRODUCT_NAME = "ProductName";
        public const string PRODUCT_LOCATION = "Location";
        public const string ERRORS = "Errors";
        public const string DATE = "Date";
        public const string DEFAULT = "Default";
        /// <summary>
        /// This value is the label text "Profile Name", not a column or key name.
        /// </summary>
        public const string WIZARD_STEP1 = "Profile Name";
        public const string ADSSYS = "ADSSYS";
        public const string ENCRYPT_KEY = "<ENCRYPT_KEY>";
        public const string LOGGED_IN_USERS = "Logged In Users";
        public const string TOTALS = "Totals";
        public const string TRENDS = "Trends";
        public const string WARNINGS = "Warnings";
        public const string MEDISOFT_PRODUCT_VERSION = "MedisoftProductVersion";
        public const string WELNENIX_PRODUCT_VERSION = "WelnenixProductVersion";
        public const string CORE_PRODUCT = "CoreProduct";
        public const string DATE_FROM = "Date From";
        public const string DATE_TO = "Date To";
        public const string DATE_CREATED = "Date Created";
        public const string FIRST_DATE_OF_SERVICE = "First Date of Service";
        public const string INITIAL_BILLING_DATE = "Initial Billing Date";
        public const string SECRET_KEY = "SecretKey";
        public const string VERSION = "Version";
        public const string UPDATES = "Updates";
        public const string UPDATE_TIME = "UpdateTime";
        public const string CLIENT = "Client";
        public const string MESSAGE = "Message";
        public const string EVENTS = "Events";
        public const string PRODUCTS = "Products";
        public const string CORE_PRODUCT_FILENAME = "CoreProductFileName";
        public const string WEB_SERVICE_TIMEOUT = "WebServiceTimeout";
        public const string CONFIG = "config";
    }

    /// <summary>
    /// List of constant values for Dashboard Logged In Users columns.
    /// </summary>
    public struct EDashboardLoggedInUsersColumns
    {
        /// <summary>
        /// ID is spelled "Id" here but "ID" in the profile structs. Lookups that are case sensitive
        /// must use the constant from the matching struct.
        /// </summary>
        public const string ID = "Id";
        public const string DICTIONARY_USER = "DictionaryUser";
        public const string OSUSER_LOGIN_NAME = "OSUserLoginName";
        public const string OSUSER = "OSUser";
        public const string COMPUTER_NAME = "ComputerName";
        public const string ADDRESS = "IPAddress";
        public const string NAME_AND_ADDRESS = "NameAndAddress";
        public const string LOGIN_TIME = "LoginTime";
        public const string QUERY_DATE = "Date";
        public const string QUERY_TIME = "Time";
        public const string QUERY_USER = "User";
        public const string TABLE_NAME = "TableName";
        public const string QUERY_USERNAME = "UserName";
        public const string QUERY_ADDRESS = "Address";
    }

    /// <summary>
    /// List of constant values for Dashboard Profile List columns.
    /// </summary>
    public struct EDashboardProfileListColumns
    {
        /// <summary>
        /// PROFILE_ID maps to DashboardProfilesId, while the other dashboard structs use
        /// ProfilesID. Each constant applies only to its own table.
        /// </summary>
        public const string ID = "ID";
        public const string PROFILE_NAME = "ProfileName";
        public const string PRACTICE_NAME = "PracticeName";
        public const string PROFILE_ID = "DashboardProfilesId";
        public const string PRACTICE_WINDOW_MAPPING_ID = "DashboardPracticeWindowMappingId";
    }

    /// <summary>
    /// List of constant values for Dashboard Selected Totals columns.
    /// </summary>
    public struct EDashboardSelectedTotalsColumns
    {
        public const string ID = "ID";
        public const string NAME = "Name";
        public const string PROFILES_ID = "ProfilesID";
        public const string DATE_FROM = "DateFrom";
        public const string DATE_TO = "DateTo";
        public const string DATE_OPTIONS_ID = "DateOptionsID";
        public const string DATE_CREATED = "DateCreated";
        public const string DATE_MODIFIED = "DateModified";
    }

    /// <summary>
    /// List of constant values for Dashboard Selected Trends columns.
    /// </summary>
    public struct EDashboardSelectedTrendsColumns
    {
        public const string ID = "ID";
        public const string TREND_REPORT_NAME = "TrendReportName";
        public const string NUMERIC = "Numeric";
        public const string CURRENCY = "Currency";
        public const string PROFILES_ID = "ProfilesID";
        public const string DATE_FROM = "DateFrom";
        public const string DATE_TO = "DateTo";
        public const string DATE_OPTIONS_ID = "DateOptionsID";
        public const string DATE_CREATED = "DateCreated";
        public const string DATE_MODIFIED = "DateModified";
    }

    /// <summary>
    /// List of constant values for Dashboard Selected Warnings columns.
    /// </summary>
    public struct EDashboardSelectedWarningsColumns
    {
        /// <summary>
        /// COMPARISON holds one of the comparison strings defined in this file, and VALUE is what
        /// it is compared against.
        /// </summary>
        public const string ID = "ID";
        public const string WARNING_NAME = "WarningName";
        public const string COMPARISON = "Comparison";
        public const string VALUE = "Value";
        public const string AVAILABLE_TRENDS_AND_TOTALS_ID = "AvailableTrendsAndTotalsID";
        public const string PROFILES_ID = "ProfilesID";
        public const string DATE_FROM = "DateFrom";
        public const string DATE_TO = "DateTo";
        public const string DATE_OPTIONS_ID = "DateOptionsID";
        public const string DATE_CREATED = "DateCreated";
        public const string DATE_MODIFIED = "DateModified";
    }

    /// <summary>
    /// List of constant values for Dashboard Totals To Available Trends and Totals columns.
    /// </summary>
    public struct EDashboardTotalsToAvailableTrendsAndTotalsColumns
    {
        /// <summary>
        /// Rows here link a selected total to an available trend or total within one profile.
        /// </summary>
        public const string ID = "ID";
        public const string SELECTED_TOTALS_ID = "SelectedTotalsID";
        public const string AVAILABLE_TRENDS_AND_TOTALS_ID = "AvailableTrendsAndTotalsID";
        public const string PROFILE_ID = "ProfileID";
    }

    /// <summary>
    /// List of constant values for Dashboard Trends To Available Trends and Totals columns.
    /// </summary>
    public struct EDashboardTrendsToAvailableTrendsAndTotalsColumns
    {
        /// <summary>
        /// Rows here link a selected trend to an available trend or total within one profile.
        /// </summary>
        public const string ID = "ID";
        public const string SELECTED_TRENDS_ID = "SelectedTrendsID";
        public const string AVAILABLE_TRENDS_AND_TOTALS_ID = "AvailableTrendsAndTotalsID";
        public const string PROFILE_ID = "ProfileID";
    }

    /// <summary>
    /// List of constant values for Dashboard Warnings Comparisons columns.
    /// </summary>
    public struct EDashboardWarningsComparisons
    {
        /// <summary>
        /// These strings are compared by exact text. Code that matches a stored comparison has to
        /// use the same struct that wrote it, because the text here differs from EComparisonValues
        /// for the greater-or-equal case.
        /// </summary>
        public const string LESS_THAN = "< (Less Than)";
        public const string LESS_THAN_EQUAL = "<= (Less Than, Equal To)";
        public const string EQUAL = "= (Equal)";
        public const string GREATER_THAN_EQUAL = "=> (Greater Than, Equal To)";
        public const string GREATER_THAN = "> (Greater Than)";
    }

    /// <summary>
    /// List of constant values for date filter.
    /// </summary>
    public enum EDateFilter
    {
        /// <summary>
        /// None is 0 and is the default for an unset filter. DateFrom and DateCreated are 1 and 2
        /// by position.
        /// </summary>
        None,
        DateFrom,
        DateCreated
    }

    /// <summary>
    /// List of constant values for date options.
    /// </summary>
    public struct EDateOptions
    {
        /// <summary>
        /// Options are identified by their display text. Renaming one breaks any saved value or
        /// string comparison that uses the old text.
        /// </summary>
        public const string ALL = "All";        
        public const string LAST_WEEK = "Last Week";
        public const string CURRENT_WEEK = "Current Week";
        public const string NEXT_QUARTER = "Next Quarter";
        public const string LAST_YEAR = "Last Year";
        public const string TOMORROW = "Tomorrow";
        public const string LAST_MONTH = "Last Month";
        public const string CUSTOM = "Custom";
        public const string TODAY = "Today";
        public const string LAST_6_MONTHS = "Last 6 Months";
        public const string NEXT_MONTH = "Next Month";
        public const string CURRENT_MONTH = "Current Month";
        public const string LAST_3_MONTHS = "Last 3 Months";
        public const string NEXT_WEEK = "Next Week";
        public const string YESTERDAY = "Yesterday";
        public const string LAST_12_MONTHS = "Last 12 Months";
        public const string CURRENT_QUARTER = "Current Quarter";
        public const string LAST_QUARTER = "Last Quarter";
    }

    /// <summary>
    /// List of constant values for group by.
    /// </summary>
    public enum EGroupBy
    {
        /// <summary>
        /// None is 0, the value an unset grouping takes.
        /// </summary>
        None,
        Practice,
        Window
    }

    /// <summary>
    /// List of constant values for log file type.
    /// </summary>
    public struct ELogFileFormat
    {
        /// <summary>
        /// Values are file extensions without a leading dot, so a caller adds the dot when building
        /// a file name.
        /// </summary>
        public const string XML = "xml";
        public const string TEXT = "txt";
    }
    
    /// <summary>
    /// List of constant values for Welnenix insurance relation to patient.
    /// </summary>
    public enum EWelnenixInsuranceRelations
    {
        /// <summary>
        /// Values follow declaration order, CHILD 0 through SPOUSE 3. The names themselves are
        /// uppercase, so ToString() or Enum.Parse without ignoreCase produces or expects these
        /// exact spellings.
        /// </summary>
        CHILD,
        OTHER,
        SELF,
        SPOUSE
    }

    /// <summary>
    /// List of constant values for who secondary insurance is attached to.
    /// </summary>
    public enum EWelnenixPrimaryInsuredIs
    {
        /// <summary>
        /// SELF is 0, the value an unset field takes, then ANOTHER_PATIENT 1 and GUARANTOR 2.
        /// </summary>
        SELF,
        ANOTHER_PATIENT,
        GUARANTOR
    }

    /// <summary>
    /// List of constant values for Welcome List columns
    /// </summary>
    public struct EMwdblistColumns
    {
        /// <summary>
        /// Names contain spaces. GL_Practice_ID uses underscores, so each name must be copied
        /// exactly, not rebuilt from a pattern.
        /// </summary>
        public const string DATASET_NAME = "DataSet Name";
        public const string DATA_PATH = "Data Path";
        public const string GL_PRACTICE_ID = "GL_Practice_ID";
    }

    /// <summary>
    /// List of constant values for Practice Window Mapping Columns.
    /// </summary>
    public struct EPracticeWindowMappingColumns
    {
        public const string ID = "ID";
        public const string PRACTICE_NAME = "PracticeName";
        public const string PROFILES_ID = "ProfilesID";
        public const string LOGGED_IN_USERS = "LoggedInUsers";
        public const string TOTALS = "Totals";
        public const string TRENDS = "Trends";
        public const string WARNINGS = "Warnings";
        public const string PRACTICE_USERNAME = "PracticeUserName";
        public const string PRACTICE_PASSWORD = "PracticePassword";
        public const string DATE_CREATED = "DateCreated";
        public const string DATE_MODIFIED = "DateModified";
    }
    
    /// <summary>
    /// List of constant values for storedprocedures' names.
    /// </summary>
    public struct EProcs
    {
        /// <summary>
        /// Each value must exactly match the name of a stored procedure in the database. A rename
        /// on either side only shows up as a failure at run time.
        /// </summary>
        public const string GET_UPDATES_ALPHA_BETA = "GetUpdatesAlphaBetaOnly";
        public const string GET_UPDATES_RC = "GetUpdatesRConly";
        public const string INSERT_UPDATES = "InsertUpdates";
        public const string DELETE_PRODUCTS = "DeleteProducts";
        public const string DELETE_UPDATES = "DeleteUpdates";
        public const string GET_PRODUCT = "GetProduct";
        public const string GET_PRODUCT_FULL = "GetProductFull";
        public const string GET_PRODUCT_BY_ID = "GetProductByProductID";
        public const string GET_PRODUCT_LIST = "GetProductsList";
        public const string GET_UPDATE = "GetUpdate";
        public const string GET_UPDATE_LIST = "GetUpdatesList";
        public const string INSERT_PRODUCTS = "InsertProducts";
        public const string UPDATE_PRODUCTS = "UpdateProducts";
        public const string UPDATE_UPDATES = "UpdateUpdates";
    }
    
    /// <summary>
    /// List of constant values for products.
    /// </summary>
    public enum EProducts
    {
        /// <summary>
        /// NONE is the last member here, so default(EProducts) and an unset field are WELNENIX, not
        /// NONE. Code that relies on "nothing chosen" has to set NONE explicitly.
        /// </summary>
        WELNENIX,
        MEDISOFT,
        NONE
    }

    /// <summary>
    /// List of constant values for profile and Profile table columns
    /// </summary>
    public struct EProfileColumns
    {
        public const string ID = "ID";
        public const string PROFILE_NAME = "ProfileName";
        public const string PROFILE_PASSWORD = "ProfilePassword";
        public const string DISPLAY_ORDER = "DisplayOrder";
        public const string DATE_CREATED = "DateCreated";
        public const string DATE_MODIFIED = "DateModified";
    }

    /// <summary>
    /// List of constant values for Providers List Columns.
    /// </summary>
    public struct EProvidersColumns
    {
        /// <summary>
        /// "Id" uses this casing, and the other names contain spaces. Keys must be used exactly as
        /// written.
        /// </summary>
        public const string ID = "Id";
        public const string CODE = "Code";
        public const string LAST_NAME = "Last Name";
        public const string FIRST_NAME = "First Name";
        public const string MIDDLE_INITIAL = "Middle Initial";
        public const string CREDENTIALS = "Credentials";
    }

    /// <summary>
    /// List of constant values for server types.
    /// </summary>
    public enum EServerType
    {
        /// <summary>
        /// NONE is value 0 and so is the default for an uninitialised EServerType. Members take
        /// their values from their order, so inserting or reordering members shifts every later
        /// value.
        /// </summary>
        NONE,
        REMOTE,
        LOCAL
    }

    /// <summary>
    /// List of constant values for SQL Chart Number columns
    /// </summary>
    public struct ESqlChartNumberColumns
    {
        /// <summary>
        /// Several of these names contain spaces. When they are used in SQL text rather than as
        /// DataTable column keys, they need bracket quoting.
        /// </summary>
        public const string CHART_NUM = "Chart Number";
        public const string LAST_NAME = "Last Name";
        public const string MIDDLE_INI = "Middle Initial";
        public const string FIRST_NAME = "First Name";
        public const string DOB = "Birth Date";
    }

    /// <summary>
    /// List of constant values for SQL any columns
    /// </summary>
    public struct ESqlColumns
    {
        /// <summary>
        /// Both names contain spaces and a hyphen, so they must be quoted when placed into SQL
        /// text.
        /// </summary>
        public const string APPT_CREATED = "Created Date - Auto";
        public const string APPT_DATE_FROM = "Appt Date";
    }

    /// <summary>
    /// List of constant values for SQL DB Names
    /// </summary>
    public struct ESqlDBNames
    {
        /// <summary>
        /// These are database names that contain spaces. Any SQL text built from them needs bracket
        /// quoting.
        /// </summary>
        public const string WELNENIX_PRACTICE_LIST     = "Welnenix Practice List";
        /// <summary>
        /// The year is part of the name, so each year's shared database needs its own constant.
        /// </summary>
        public const string SHARED_2007             = "SharedData 2007";
        public const string SHARED_2008             = "SharedData 2008";
        public const string SHARED_2009             = "SharedData 2009";
        public const string SHARED_2010             = "SharedData 2010";
        public const string SHARED_DATA             = "Welnenix SharedData";
    }

    /// <summary>
    /// List of constant values for Logged In Users columns
    /// </summary>
    public struct ESqlLoggedInUsersColumns
    {
        /// <summary>
        /// Column names with spaces need bracket quoting when used in SQL text.
        /// </summary>
        public const string USERCODE = "User Code";
        public const string SERVER = "Server";
        public const string DATABASE_NAME = "Database Name";
        public const string LOGIN_TIME = "Login Time";
        public const string MACHINE = "Machine";
    }

    /// <summary>
    /// List of constant values for Practice Lsit Columns
    /// </summary>
    public struct ESqlPracticeListColumns
    {
        /// <summary>
        /// Names with spaces need quoting in SQL. As DataTable or DataRow keys they are used
        /// exactly as written.
        /// </summary>
        public const string ID = "Unique ID";
        public const string NAME = "Practice Name";
        public const string LAST_OPENED = "Last Opened Date";
        public const string BACKUP_DATE = "Backup Date";
        public const string BACKUP_PASSWORD = "Backup Password";
        public const string DATABASE_NAME = "Database Name";
        public const string UDL_LEGACY_COLUMN = "UDL";
		public const string CONVERT = "Convert";
    }
}
