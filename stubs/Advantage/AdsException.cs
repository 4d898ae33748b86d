// Stand-in for the Advantage .NET Data Provider's AdsException: an Advantage error with its number.
// Written for this program from its callers (they catch it, print Number and Message, and test the type).
using System;
using System.Data.Common;

namespace Advantage.Data.Provider
{
    public sealed class AdsException : DbException
    {
        // Numbers from the Advantage error guide.
        internal const int SqlError = 7200;
        internal const int FileNotFound = 7041;
        internal const int InvalidConnectionPath = 7056;

        private readonly int _number;

        internal AdsException(int number, string message, Exception inner = null)
            : base("Error " + number + ": " + message, inner)
        {
            _number = number;
        }

        public int Number
        {
            get { return _number; }
        }

        /// <summary>
        /// An SQL statement error (7200), with the native error and SQL state that fit SQLite's reason,
        /// e.g. "Error 7200: AQE Error: State = 42S02; NativeError = 7041; no such table: X".
        /// </summary>
        internal static AdsException FromSqlite(Exception e)
        {
            string[] lines = e.Message.Split('\n');
            string reason = lines[lines.Length - 1].Trim();
            string state = "HY000", native = "";
            if (reason.StartsWith("no such table", StringComparison.Ordinal))
            {
                state = "42S02";
                native = " NativeError = " + FileNotFound + ";";
            }
            else if (reason.StartsWith("no such column", StringComparison.Ordinal))
            {
                state = "42S22";
                native = " NativeError = 2121;";
            }
            else if (reason.StartsWith("ambiguous column name", StringComparison.Ordinal))
            {
                state = "42000";
                native = " NativeError = 2137;";
            }
            else if (reason.Contains("syntax error") || reason.Contains("incomplete input"))
            {
                state = "42000";
                native = " NativeError = 2115;";
            }
            return new AdsException(SqlError, "AQE Error: State = " + state + ";" + native + " " + reason, e);
        }
    }
}
