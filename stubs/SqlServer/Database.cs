// Stand-in for Microsoft SQL Server: one database of the server, kept in the SQLite file
// <data folder>/<name>.db through Mono.Data.Sqlite. A new file gets schema/practice.sql. Runs
// T-SQL batches, sp_executesql calls and the stored procedures of schema/procedures.sql; the
// server's list of databases (sysdatabases) is the data folder's files.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Advantage.Data.Provider;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    class Database : IDisposable
    {
        static readonly string Here = AppDomain.CurrentDomain.BaseDirectory;
        readonly string folder;
        readonly SqliteConnection con;
        readonly HashSet<string> attached = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        bool fmtOnly;
        public readonly string Name;

        public Database(string folder, string name)
        {
            this.folder = folder;
            Name = name;
            con = Open(FileOf(name));
        }

        public void Dispose() => con.Dispose();

        /// <summary>The file of a database: database names ignore case, as on SQL Server.</summary>
        string FileOf(string name) =>
            Directory.GetFiles(folder, "*.db").FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase))
                ?? Path.Combine(folder, name + ".db");

        static SqliteConnection Open(string path)
        {
            // Journal Mode in the connection string: without it Open sets the journal back to DELETE,
            // which waits for every other connection to the file to let go.
            var c = new SqliteConnection("Data Source=" + path + ";Journal Mode=Wal");
            c.Open();
            Exec(c, "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=30000");
            using (var cmd = new SqliteCommand("PRAGMA user_version", c))
                if (Convert.ToInt64(cmd.ExecuteScalar()) == 0)
                {
                    // T-SQL compares text without regard to case; so do these columns (a type is followed by
                    // "," or ")", unlike a column named as one, such as post_text's text).
                    string schema = Regex.Replace(File.ReadAllText(Path.Combine(Here, "schema", "practice.sql")),
                        @"\b(n?(var)?char|n?text)\b(\s*\(\s*(\d+|max)\s*\))?(?=\s*[,)])", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase);
                    Exec(c, "BEGIN; " + schema + "; PRAGMA user_version=1; COMMIT");
                }
            return c;
        }

        static void Exec(SqliteConnection c, string sql)
        {
            using (var cmd = new SqliteCommand(sql, c)) cmd.ExecuteNonQuery();
        }

        /// <summary>The transaction a SqlTransaction opened (TDS transaction manager requests).</summary>
        public bool InTransaction { get; private set; }
        public void Begin() { Exec(con, "BEGIN"); InTransaction = true; }
        public void Commit() { Exec(con, "COMMIT"); InTransaction = false; }
        public void Rollback() { if (InTransaction) Exec(con, "ROLLBACK"); InTransaction = false; }

        /// <summary>
        /// Runs the statements of a T-SQL text with the given @parameter values (keys in lower case,
        /// without @). Writes a result set or a row count for each statement; on the first failing
        /// statement writes its error and returns false.
        /// </summary>
        public bool Run(string text, IDictionary<string, object> args, TdsWriter w, bool inProc)
        {
            byte done = inProc ? Tds.DoneInProc : Tds.Done;
            var statements = TSql.Split(text);
            for (int i = 0; i < statements.Count; i++)
            {
                try
                {
                    RunStatement(TSql.Rewrite(statements[i], Name), args, w, done, i == 0);
                }
                catch (ProcedureFailed)
                {
                    w.Done(Tds.DoneProc, Tds.Error | Tds.More, 0, 0);
                    return false;
                }
                catch (Exception e)
                {
                    w.Error(e as SqlError ?? Translate(e));
                    w.Done(done, Tds.Error | Tds.More, 0, 0);
                    return false;
                }
            }
            return true;
        }

        void RunStatement(Statement st, IDictionary<string, object> args, TdsWriter w, byte done, bool first)
        {
            var t = st.Tokens;
            if (st.Verb == "SET")
            {
                if (TSql.Is(t[1], "FMTONLY")) fmtOnly = TSql.Is(t[2], "ON");
                w.Done(done, Tds.More, 0, 0);
            }
            else if (st.Verb == "EXEC" || st.Verb == "EXECUTE" || first && t.Count == 1 && t[0].Kind != TokenKind.Str)
                Execute(st, args, w);
            else if (st.Verb == "DBCC" || st.Verb == "ALTER" && TSql.Is(t[1], "INDEX") || st.Sql == "")
                w.Done(done, Tds.More, 0, 0); // index upkeep: nothing to do in SQLite
            else if (st.Verb == "IF")
                If(t, args, w, done);
            else
            {
                foreach (string db in st.Databases) Attach(db);
                if (t.Any(x => TSql.Name(x).Equals("sysdatabases", StringComparison.OrdinalIgnoreCase))) Catalogs();
                using (var cmd = new SqliteCommand(st.Sql, con))
                {
                    for (int i = 0; i < st.Slots.Count; i++)
                        cmd.Parameters.Add(new SqliteParameter(SqlRewriter.SlotPrefix + i, ToSqlite(Value(st.Slots[i], args))));
                    if (st.Verb == "SELECT")
                        Select(cmd, w, done);
                    else if (fmtOnly)
                        w.Done(done, Tds.More, 0, 0);
                    else
                    {
                        int n = cmd.ExecuteNonQuery();
                        ushort command = st.Verb == "INSERT" ? (ushort)0xC3 : st.Verb == "DELETE" ? (ushort)0xC4 : st.Verb == "UPDATE" ? (ushort)0xC5 : (ushort)0;
                        w.Done(done, (ushort)(Tds.More | (command != 0 ? Tds.Count : 0)), command, Math.Max(n, 0));
                    }
                }
            }
        }

        /// <summary>
        /// IF OBJECT_ID('name') IS [NOT] NULL statement [ELSE statement]: the one form of IF the
        /// program's SQL takes (SqlClient's GetSchema("Databases") sends it).
        /// </summary>
        void If(List<Token> t, IDictionary<string, object> args, TdsWriter w, byte done)
        {
            int isAt = t.FindIndex(x => TSql.Is(x, "IS")), elseAt = t.FindIndex(x => TSql.Is(x, "ELSE"));
            if (isAt != 5 || !TSql.Is(t[1], "OBJECT_ID") || t[3].Kind != TokenKind.Str)
                throw new SqlError(102, "Incorrect syntax near 'IF'.", 15);
            bool not = TSql.Is(t[6], "NOT");
            string name = t[3].Text.Trim('\'').Split('.').Last();
            bool exists = name.Equals("sysdatabases", StringComparison.OrdinalIgnoreCase);
            using (var cmd = new SqliteCommand("SELECT count(*) FROM sqlite_master WHERE name = @n", con))
            {
                cmd.Parameters.Add(new SqliteParameter("@n", name));
                exists |= Convert.ToInt64(cmd.ExecuteScalar()) > 0;
            }
            int end = elseAt < 0 ? t.Count : elseAt;
            List<Token> branch = exists == not ? t.GetRange(isAt + (not ? 3 : 2), end - isAt - (not ? 3 : 2))
                : elseAt < 0 ? null : t.GetRange(elseAt + 1, t.Count - elseAt - 1);
            if (branch == null) w.Done(done, Tds.More, 0, 0);
            else RunStatement(TSql.Rewrite(branch, Name), args, w, done, false);
        }

        /// <summary>
        /// sysdatabases (master..sysdatabases): the databases of the data folder, in a temporary
        /// table filled again before each statement that reads it.
        /// </summary>
        void Catalogs()
        {
            Exec(con, "CREATE TEMP TABLE IF NOT EXISTS sysdatabases (name varchar(128) COLLATE NOCASE, dbid smallint, crdate datetime); DELETE FROM temp.sysdatabases");
            var files = Directory.GetFiles(folder, "*.db").OrderBy(f => f, StringComparer.OrdinalIgnoreCase).ToList();
            for (int i = 0; i < files.Count; i++)
                using (var cmd = new SqliteCommand("INSERT INTO temp.sysdatabases VALUES (@n, @i, @d)", con))
                {
                    cmd.Parameters.Add(new SqliteParameter("@n", Path.GetFileNameWithoutExtension(files[i])));
                    cmd.Parameters.Add(new SqliteParameter("@i", i + 1));
                    cmd.Parameters.Add(new SqliteParameter("@d", ToSqlite(File.GetCreationTime(files[i]))));
                    cmd.ExecuteNonQuery();
                }
        }

        static object Value(Slot slot, IDictionary<string, object> args)
        {
            switch (slot.Kind)
            {
                case SlotKind.Named:
                    return args.TryGetValue(slot.Name.ToLowerInvariant(), out object v) ? v
                        : throw new SqlError(137, $"Must declare the scalar variable \"@{slot.Name}\".", 15);
                case SlotKind.Now: return DateTime.Now;
                case SlotKind.Today: return DateTime.Today;
                default: throw new SqlError(102, "Incorrect syntax near '?'.", 15);
            }
        }

        void Select(SqliteCommand cmd, TdsWriter w, byte done)
        {
            var rows = new List<object[]>();
            List<Column> cols;
            using (var r = cmd.ExecuteReader())
            {
                var declared = Enumerable.Range(0, r.FieldCount).Select(r.GetDataTypeName).ToArray();
                while (!fmtOnly && r.Read())
                {
                    var row = new object[r.FieldCount];
                    for (int i = 0; i < row.Length; i++)
                    {
                        try { row[i] = r.GetValue(i); }
                        catch { try { row[i] = r.GetString(i); } catch { row[i] = DBNull.Value; } }
                    }
                    rows.Add(row);
                }
                cols = Enumerable.Range(0, r.FieldCount).Select(i => Types.Describe(r.GetName(i), declared[i], rows.Select(x => x[i]))).ToList();
            }
            w.ColMetadata(cols);
            foreach (var row in rows)
            {
                for (int i = 0; i < row.Length; i++) row[i] = Types.Convert(cols[i], row[i]);
                w.Row(cols, row);
            }
            w.Done(done, (ushort)(Tds.More | (fmtOnly ? 0 : Tds.Count)), 0xC1, rows.Count);
        }

        /// <summary>EXEC name [@p =] value, ... or a procedure name alone as the first statement.</summary>
        void Execute(Statement st, IDictionary<string, object> args, TdsWriter w)
        {
            var t = st.Tokens;
            int at = st.Verb == "EXEC" || st.Verb == "EXECUTE" ? 1 : 0;
            string name = TSql.Name(t[at]);
            var values = new Dictionary<string, object>();
            var position = new List<object>();
            for (int i = at + 1; i < t.Count; i++)
            {
                if (TSql.Op(t[i], ",")) continue;
                string key = null;
                if (t[i].Kind == TokenKind.Param && TSql.Op(t.ElementAtOrDefault(i + 1), "=")) { key = t[i].Text.Substring(1).ToLowerInvariant(); i += 2; }
                Token x = t[i];
                object v = x.Kind == TokenKind.Str ? x.Text.Substring(1, x.Text.Length - 2).Replace("''", "'")
                    : x.Kind == TokenKind.Num ? (x.Text.Contains(".") ? (object)double.Parse(x.Text, CultureInfo.InvariantCulture) : long.Parse(x.Text))
                    : x.Kind != TokenKind.Param ? DBNull.Value
                    : args.TryGetValue(x.Text.Substring(1).ToLowerInvariant(), out object pv) ? pv : throw new SqlError(137, $"Must declare the scalar variable \"{x.Text}\".", 15);
                if (key == null) position.Add(v); else values[key] = v;
            }
            if (name.Split('.').Last().Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                if (!Run((string)position[0], values, w, true)) throw new ProcedureFailed();
                w.ReturnStatus(0);
            }
            else
                CallProcedure(name, values, position, w);
            w.Done(Tds.DoneProc, Tds.More, 0, 0);
        }

        /// <summary>Runs a procedure of schema/procedures.sql with named and positional arguments.</summary>
        public void CallProcedure(string name, IDictionary<string, object> named, IList<object> positional, TdsWriter w)
        {
            var proc = Procedure.Find(name) ?? throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
            var args = new Dictionary<string, object>();
            for (int i = 0; i < proc.Parameters.Count; i++)
            {
                var p = proc.Parameters[i];
                string key = p.Key.ToLowerInvariant();
                if (named.TryGetValue(key, out object v) || i < positional.Count && (v = positional[i]) != null) args[key] = v;
                else if (p.Value != null) args[key] = p.Value;
                else throw new SqlError(201, $"Procedure or function '{proc.Name}' expects parameter '@{p.Key}', which was not supplied.") { Procedure = proc.Name };
            }
            foreach (string key in named.Keys.Where(k => !args.ContainsKey(k)))
                throw new SqlError(8145, $"@{key} is not a parameter for procedure {proc.Name}.") { Procedure = proc.Name };
            if (!Run(proc.Body, args, w, true)) throw new ProcedureFailed();
            w.ReturnStatus(0);
        }

        void Attach(string db)
        {
            if (attached.Contains(db)) return;
            string path = FileOf(db);
            Open(path).Dispose(); // creates it with the schema when new
            using (var cmd = new SqliteCommand("ATTACH DATABASE @path AS \"" + db + "\"", con))
            {
                cmd.Parameters.Add(new SqliteParameter("@path", path));
                cmd.ExecuteNonQuery();
            }
            attached.Add(db);
        }

        static object ToSqlite(object v)
        {
            switch (v)
            {
                case DateTime d: return d.ToString(d.Millisecond == 0 ? "yyyy-MM-dd HH:mm:ss" : "yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
                case Guid g: return g.ToString().ToUpperInvariant();
                case bool b: return b ? 1L : 0L;
                case decimal m: return (double)m;
                case float f: return (double)f;
                case byte _: case short _: case int _: return Convert.ToInt64(v);
                default: return v;
            }
        }

        /// <summary>SQLite's message as the error SQL Server would give.</summary>
        static SqlError Translate(Exception e)
        {
            string msg = e.Message.Split('\n').Last().Trim();
            Match m;
            if ((m = Regex.Match(msg, @"no such table: (.+)")).Success) return new SqlError(208, $"Invalid object name '{m.Groups[1].Value}'.");
            if ((m = Regex.Match(msg, @"no such column: (.+)")).Success)
                return m.Groups[1].Value.Contains(".") ? new SqlError(4104, $"The multi-part identifier \"{m.Groups[1].Value}\" could not be bound.")
                    : new SqlError(207, $"Invalid column name '{m.Groups[1].Value}'.");
            if ((m = Regex.Match(msg, "near \"(.*)\": syntax error")).Success) return new SqlError(102, $"Incorrect syntax near '{m.Groups[1].Value}'.", 15);
            if ((m = Regex.Match(msg, @"table (\S+) already exists")).Success) return new SqlError(2714, $"There is already an object named '{m.Groups[1].Value.Trim('"', '[', ']')}' in the database.");
            if (msg.Contains("UNIQUE constraint failed")) return new SqlError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. " + msg, 14);
            if (msg.Contains("NOT NULL constraint failed")) return new SqlError(515, "Cannot insert the value NULL into a column that does not allow nulls. " + msg);
            return new SqlError(50000, msg);
        }
    }

    /// <summary>Thrown after a procedure's own statement error has been written.</summary>
    class ProcedureFailed : Exception { }
}
