// Stand-in for the Advantage .NET Data Provider's AdsConnection, over SQLite through Mono.Data.Sqlite.
// Written for this program from its callers. The connection string's Data Source is a data folder (free
// tables) or a data dictionary file (.add); it maps to one SQLite file there, created on first open:
// <folder>/advantage.sqlite, or <dictionary name>.sqlite beside the dictionary. Other keys are ignored.
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace Advantage.Data.Provider
{
    public sealed class AdsConnection : DbConnection
    {
        private string _connectionString = "";
        private string _file = "";
        private SqliteConnection _sqlite;

        public AdsConnection()
        {
        }

        public AdsConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return _connectionString; }
            set { _connectionString = value ?? ""; }
        }

        public override string Database
        {
            get { return _file; }
        }

        public override string DataSource
        {
            get { return Value("Data Source"); }
        }

        public override string ServerVersion
        {
            get { return SqliteConnection.SQLiteVersion; }
        }

        public override ConnectionState State
        {
            get { return _sqlite == null ? ConnectionState.Closed : _sqlite.State; }
        }

        internal SqliteConnection Sqlite
        {
            get
            {
                if (State != ConnectionState.Open) throw new InvalidOperationException("The connection is not open.");
                return _sqlite;
            }
        }

        public override void Open()
        {
            if (State == ConnectionState.Open) return;
            string source = DataSource.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar);
            bool dictionary = source.EndsWith(".add", StringComparison.OrdinalIgnoreCase);
            string folder = dictionary ? Path.GetDirectoryName(source) : source.TrimEnd(Path.DirectorySeparatorChar);
            if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder))
            {
                throw new AdsException(AdsException.InvalidConnectionPath, "The connection path is not a folder or a data dictionary: \"" + DataSource + "\".");
            }
            _file = dictionary ? Path.ChangeExtension(source, ".sqlite") : Path.Combine(folder, "advantage.sqlite");

            var sqlite = new SqliteConnection("Data Source=" + _file + ";BinaryGUID=False");
            try
            {
                sqlite.Open();
                // Advantage's system.connections lists the users connected; here that is this connection.
                using (var cmd = new SqliteCommand("ATTACH DATABASE ':memory:' AS system; "
                    + "CREATE TABLE system.connections (user_name TEXT, computer TEXT); "
                    + "INSERT INTO system.connections VALUES (@user, @computer)", sqlite))
                {
                    cmd.Parameters.Add(new SqliteParameter("@user", Value("User ID")));
                    cmd.Parameters.Add(new SqliteParameter("@computer", Environment.MachineName));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (SqliteException e)
            {
                sqlite.Dispose();
                throw new AdsException(AdsException.FileNotFound, "The database " + _file + " cannot be opened: " + e.Message, e);
            }
            _sqlite = sqlite;
        }

        public override void Close()
        {
            if (_sqlite == null) return;
            _sqlite.Dispose();
            _sqlite = null;
        }

        public new AdsCommand CreateCommand()
        {
            return new AdsCommand("", this);
        }

        protected override DbCommand CreateDbCommand()
        {
            return CreateCommand();
        }

        /// <summary>SQLite caches no tables on the client, so there is nothing to close.</summary>
        public void CloseCachedTables()
        {
        }

        public static void FlushConnectionPool()
        {
            SqliteConnection.ClearAllPools();
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException();
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            throw new NotSupportedException();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        /// <summary>One value of the connection string: "key = value" pairs split at ";", quotes removed.</summary>
        private string Value(string key)
        {
            foreach (string pair in _connectionString.Split(';'))
            {
                int eq = pair.IndexOf('=');
                if (eq > 0 && string.Equals(pair.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase))
                {
                    return pair.Substring(eq + 1).Trim().Trim('"');
                }
            }
            return "";
        }
    }
}
