// Stand-in for the Advantage .NET Data Provider's AdsCommand. Written for this program from its callers:
// the text goes through SqlRewriter and runs on the connection's SQLite file; ? markers take the
// parameters in order, @name and :name markers the parameter of that name, and a marker with no
// parameter is NULL (as in SQLite). CREATE PROCEDURE and stored procedure calls go to Procedures.
// Errors come back as AdsException.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace Advantage.Data.Provider
{
    public sealed class AdsCommand : DbCommand
    {
        private readonly AdsParameterCollection _parameters = new AdsParameterCollection();

        public AdsCommand()
        {
        }

        public AdsCommand(string commandText, AdsConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public override string CommandText { get; set; } = "";
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }

        public new AdsConnection Connection { get; set; }

        public new AdsParameterCollection Parameters
        {
            get { return _parameters; }
        }

        protected override DbConnection DbConnection
        {
            get { return Connection; }
            set { Connection = (AdsConnection)value; }
        }

        protected override DbParameterCollection DbParameterCollection
        {
            get { return _parameters; }
        }

        protected override DbTransaction DbTransaction { get; set; }

        public new AdsParameter CreateParameter()
        {
            return new AdsParameter();
        }

        protected override DbParameter CreateDbParameter()
        {
            return CreateParameter();
        }

        public override int ExecuteNonQuery()
        {
            try
            {
                if (CommandType == CommandType.StoredProcedure) return Procedures.Run(this, Connection.Sqlite);
                if (Procedures.TryCreate(Connection.Sqlite, CommandText)) return 0;
            }
            catch (SqliteException e)
            {
                throw AdsException.FromSqlite(e);
            }
            using (SqliteCommand cmd = Build())
            {
                try
                {
                    return cmd.ExecuteNonQuery();
                }
                catch (Exception e) when (e is SqliteException || e is ArgumentException)
                {
                    throw AdsException.FromSqlite(e);
                }
            }
        }

        public override object ExecuteScalar()
        {
            using (SqliteCommand cmd = Build())
            {
                try
                {
                    return cmd.ExecuteScalar();
                }
                catch (Exception e) when (e is SqliteException || e is ArgumentException)
                {
                    throw AdsException.FromSqlite(e);
                }
            }
        }

        public new AdsDataReader ExecuteReader()
        {
            return ExecuteReader(CommandBehavior.Default);
        }

        public new AdsDataReader ExecuteReader(CommandBehavior behavior)
        {
            SqliteCommand cmd = Build();
            try
            {
                return new AdsDataReader(cmd.ExecuteReader(behavior), cmd);
            }
            catch (Exception e) when (e is SqliteException || e is ArgumentException)
            {
                cmd.Dispose();
                throw AdsException.FromSqlite(e);
            }
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            return ExecuteReader(behavior);
        }

        public override void Cancel()
        {
        }

        public override void Prepare()
        {
        }

        /// <summary>The SQLite command for the current text and parameter values.</summary>
        private SqliteCommand Build()
        {
            if (Connection == null) throw new InvalidOperationException("The command has no connection.");
            var slots = new List<Slot>();
            string sql = SqlRewriter.Rewrite(CommandText, slots);
            // Nothing left to run (no text, or only statements SQLite has no use for): an empty result.
            var cmd = new SqliteCommand(sql.Length == 0 ? "SELECT NULL WHERE 0" : sql, Connection.Sqlite);
            for (int i = 0; i < slots.Count; i++)
            {
                cmd.Parameters.Add(new SqliteParameter(SqlRewriter.SlotPrefix + i, Fill(slots[i])));
            }
            return cmd;
        }

        private object Fill(Slot slot)
        {
            AdsParameter p = null;
            switch (slot.Kind)
            {
                case SlotKind.Now:
                    return DateTime.Now;
                case SlotKind.Today:
                    return DateTime.Today;
                case SlotKind.Positional:
                    if (slot.Position < _parameters.Count) p = (AdsParameter)_parameters[slot.Position];
                    break;
                default:
                    int i = _parameters.IndexOf(slot.Name);
                    if (i >= 0) p = (AdsParameter)_parameters[i];
                    break;
            }
            return Bindable(p == null ? null : p.Value);
        }

        /// <summary>A parameter's value as SQLite binds it: NULL for none, an enum as its number.</summary>
        internal static object Bindable(object value)
        {
            if (value == null) return DBNull.Value;
            return value is Enum ? Convert.ChangeType(value, Enum.GetUnderlyingType(value.GetType())) : value;
        }
    }
}
