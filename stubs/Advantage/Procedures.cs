// Stand-in part for the stored procedures of an Advantage database, kept in its SQLite file's table
// ads_procedures. Written for this program from its callers: CREATE PROCEDURE name (param type, ...)
// BEGIN statements END stores one (replacing one of that name), and a command of type StoredProcedure
// runs its statements with the command's parameters as the one row of __input, which is how an
// Advantage SQL procedure reads its input.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace Advantage.Data.Provider
{
    internal static class Procedures
    {
        internal const string Table = "ads_procedures";

        private static readonly Regex Create = new Regex(@"^\s*CREATE\s+PROCEDURE\s+(\w+)\s*\((.*)\)\s*BEGIN\b(.*)\bEND\s*;?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>Stores the procedure a CREATE PROCEDURE text defines; false for any other text.</summary>
        internal static bool TryCreate(SqliteConnection db, string text)
        {
            Match m = Create.Match(text ?? "");
            if (!m.Success) return false;
            Exec(db, "CREATE TABLE IF NOT EXISTS " + Table + " (name TEXT PRIMARY KEY COLLATE NOCASE, parameters TEXT, body TEXT)");
            Exec(db, "INSERT OR REPLACE INTO " + Table + " VALUES (@p0, @p1, @p2)", m.Groups[1].Value, m.Groups[2].Value, m.Groups[3].Value);
            return true;
        }

        /// <summary>The names of the stored procedures.</summary>
        internal static List<string> Names(SqliteConnection db)
        {
            var names = new List<string>();
            using (var cmd = new SqliteCommand("SELECT name FROM " + Table + " ORDER BY name", db))
            {
                try
                {
                    using (var r = cmd.ExecuteReader())
                        while (r.Read()) names.Add(r.GetString(0));
                }
                catch (SqliteException)
                {
                    // no procedure was ever stored
                }
            }
            return names;
        }

        /// <summary>Runs a stored procedure with the command's parameters; the rows its statements changed.</summary>
        internal static int Run(AdsCommand command, SqliteConnection db)
        {
            string parameters = null, body = null;
            using (var cmd = new SqliteCommand("SELECT parameters, body FROM " + Table + " WHERE name = @p0", db))
            {
                cmd.Parameters.Add(new SqliteParameter("@p0", command.CommandText.Trim()));
                try
                {
                    using (var r = cmd.ExecuteReader())
                        if (r.Read()) { parameters = r.GetString(0); body = r.GetString(1); }
                }
                catch (SqliteException)
                {
                    // no procedure was ever stored
                }
            }
            if (body == null)
                throw new AdsException(AdsException.SqlError, "AQE Error: State = S0000; NativeError = 7041; The stored procedure " + command.CommandText + " does not exist.");

            // Each definition is "name type" or "name type(size)"; sizes hold no commas at the top level.
            var defs = Regex.Split(parameters, @",(?![^(]*\))").Select(d => d.Trim()).Where(d => d.Length > 0).ToList();
            var names = defs.Select(d => d.Split(new[] { ' ', '\t', '\r', '\n' }, 2)[0]).ToList();
            var values = names.Select(n => { int i = command.Parameters.IndexOf(n); return i < 0 ? null : AdsCommand.Bindable(command.Parameters[i].Value); }).ToArray();
            Exec(db, "DROP TABLE IF EXISTS temp.__input; CREATE TEMP TABLE __input (" + string.Join(", ", defs) + ")");
            try
            {
                Exec(db, "INSERT INTO temp.__input VALUES (" + string.Join(", ", names.Select((n, i) => "@p" + i)) + ")", values);
                var statements = new AdsCommand(body, command.Connection);
                foreach (AdsParameter p in command.Parameters) statements.Parameters.Add(p.ParameterName, p.Value);
                return statements.ExecuteNonQuery();
            }
            finally
            {
                Exec(db, "DROP TABLE IF EXISTS temp.__input");
            }
        }

        private static void Exec(SqliteConnection db, string sql, params object[] values)
        {
            using (var cmd = new SqliteCommand(sql, db))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.Add(new SqliteParameter("@p" + i, values[i] ?? DBNull.Value));
                cmd.ExecuteNonQuery();
            }
        }
    }
}
