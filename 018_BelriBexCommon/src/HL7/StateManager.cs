/*
 * Declares the abstract contract for tracking connections. It covers the shared connection data
 * set and the current practice, server, database type, connection name and application state. It
 * also lists operations to read, select, enable, refresh and save connections. Every behavior
 * comes from concrete subclasses.
 */
using System;
using System.Collections.Specialized;
using System.Xml.Serialization;
using BelriBex.Common.DataSets;
using BelriBex.Common.Utilities;
using BelriBex.Common.Wrappers;
using Microsoft.Practices.EnterpriseLibrary.Caching;
using Microsoft.Practices.EnterpriseLibrary.Caching.Expirations;

namespace BelriBex.Common.HL7
{
    /// <summary>
    /// Summary description for StateManager.
    /// </summary>
    public abstract class StateManager
    {
        /// <summary>
        /// Getter only: subclasses decide where the connection data set comes from.
        /// </summary>
        public abstract SharedDb dsConnections { get; }
        public abstract string PracticeName { get; set; }
        public abstract string ServerName { get; set; }
        public abstract DatabaseProvider DatabaseType { get; set; }
        public abstract string Connection { get; set; }
        public abstract eApplicationState ApplicationState { get; set; }
        /// <summary>
        /// Method returns a Connection Object.  It is Synchronized with the database already.
        /// </summary>
        public abstract SharedDb.HL7ConsRow GetCurrentConnectionRow();
        public abstract void SetCurrentConnectionByName(string sName);
        public abstract void GetConnectionNames(StringCollection c);
        public abstract eTargetSystem GetConnectionTarget(int ConnectionID);
        public abstract string GetCurrentConnectionName();
        public abstract bool CheckPortConflicts(int iTargetOutputPort);
        public abstract void ReadConnections(string PracticeDatabaseName, string ServerName);
        public abstract void SetConnectionEnable(int ConnectionID, eConnectionStatus Enable);
        public abstract void RefreshConnections();
        public abstract void SaveCurrentConnection();



        /// <summary>
        /// Protected, so instances can only be created through a subclass.
        /// </summary>
        protected StateManager()
        {
        }

        private void ReadConnectionsIntoDataSet()
        {
        }

        public static StateManager GetStateMgr()
        {
            return null;
        }
    }
}
