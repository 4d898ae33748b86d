/*
 * Holds two separate sets of login credentials, one for a shared server and one for a practice
 * server, plus a catalog name and server type, as plain properties with no validation.
 */
namespace BelriBex.Common {
    public class LogOnInfo {
        #region Fields
        /// <summary>
        /// The shared and practice groups each keep a user, password and server, and setting one
        /// group leaves the other unchanged.
        /// </summary>
        private string sharedUser;
        private string sharedPassword;
        private string sharedServer;
        private string catalog;
        /// <summary>
        /// Until assigned, this holds the zero value of EServerType.
        /// </summary>
        private EServerType serverType;
        private string practiceUser;
        private string practicePassword;
        private string practiceServer;
        #endregion
        #region Properties
        /// <summary>
        /// Each setter stores what it is given, null or empty strings included, and the getter
        /// returns it unchanged.
        /// </summary>
        public string PracticeServer {
            get { return practiceServer; }
            set { practiceServer = value; }
        }

        public string PracticePassword {
            get { return practicePassword; }
            set { practicePassword = value; }
        }

        public string PracticeUser {
            get { return practiceUser; }
            set { practiceUser = value; }
        }

        public EServerType ServerType {
            get { return serverType; }
            set { serverType = value; }
        }

        public string Catalog {
            get { return catalog; }
            set { catalog = value; }
        }

        public string SharedServer {
            get { return sharedServer; }
            set { sharedServer = value; }
        }

        public string SharedPassword {
            get { return sharedPassword; }
            set { sharedPassword = value; }
        }

        public string SharedUser {
            get { return sharedUser; }
            set { sharedUser = value; }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// The constructor leaves every string null, so callers set the properties they need after
        /// creating the object.
        /// </summary>
        public LogOnInfo() {
        }
        #endregion

        
    }
}
