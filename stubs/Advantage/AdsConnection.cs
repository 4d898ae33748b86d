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

        /// <summary>
        /// The structure of the database, as the collections Tables (TABLE_NAME), Columns (TABLE_NAME,
        /// COLUMN_NAME, TYPE_NAME, COLUMN_SIZE: the declared type split at its size) and Indexes
        /// (TABLE_NAME, INDEX_NAME, COLUMN_NAME), read from SQLite's catalogue, and Procedures
        /// (PROCEDURE_NAME).
        /// </summary>
        public override DataTable GetSchema(string collectionName)
        {
            string kind = (collectionName ?? "").ToUpperInvariant();
            if (kind == "PROCEDURES")
            {
                var procedures = new DataTable("Procedures");
                procedures.Columns.Add("PROCEDURE_NAME", typeof(string));
                foreach (string name in Procedures.Names(Sqlite)) procedures.Rows.Add(name);
                return procedures;
            }
            if (kind != "TABLES" && kind != "COLUMNS" && kind != "INDEXES")
                throw new NotSupportedException("The schema collection " + collectionName + " is not supported.");
            var result = new DataTable(kind == "TABLES" ? "Tables" : kind == "COLUMNS" ? "Columns" : "Indexes");
            result.Columns.Add("TABLE_NAME", typeof(string));
            if (kind == "COLUMNS")
            {
                result.Columns.Add("COLUMN_NAME", typeof(string));
                result.Columns.Add("TYPE_NAME", typeof(string));
                result.Columns.Add("COLUMN_SIZE", typeof(int));
            }
            else if (kind == "INDEXES")
            {
                result.Columns.Add("INDEX_NAME", typeof(string));
                result.Columns.Add("COLUMN_NAME", typeof(string));
            }
            foreach (string table in Catalogue("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%' AND name <> '" + Procedures.Table + "' ORDER BY name", 0))
            {
                if (kind == "TABLES")
                {
                    result.Rows.Add(table);
                }
                else if (kind == "COLUMNS")
                {
                    using (var cmd = new SqliteCommand("PRAGMA table_info(\"" + table.Replace("\"", "\"\"") + "\")", Sqlite))
                    using (var r = cmd.ExecuteReader())
                        while (r.Read())
                        {
                            string type = Convert.ToString(r["type"]);
                            int open = type.IndexOf('(');
                            int size;
                            object sizeValue = open > 0 && int.TryParse(type.Substring(open + 1).TrimEnd(')', ' ').Split(',')[0], out size) ? (object)size : DBNull.Value;
                            result.Rows.Add(table, Convert.ToString(r["name"]), (open > 0 ? type.Substring(0, open) : type).Trim(), sizeValue);
                        }
                }
                else
                {
                    foreach (string index in Catalogue("PRAGMA index_list(\"" + table.Replace("\"", "\"\"") + "\")", 1))
                        foreach (string column in Catalogue("PRAGMA index_info(\"" + index.Replace("\"", "\"\"") + "\")", 2))
                            result.Rows.Add(table, index, column);
                }
            }
            return result;
        }

        private System.Collections.Generic.List<string> Catalogue(string sql, int column)
        {
            var names = new System.Collections.Generic.List<string>();
            using (var cmd = new SqliteCommand(sql, Sqlite))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                    names.Add(Convert.ToString(r.GetValue(column)));
            return names;
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException();
        }

        public new AdsTransaction BeginTransaction()
        {
            return new AdsTransaction(this);
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            return BeginTransaction();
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
