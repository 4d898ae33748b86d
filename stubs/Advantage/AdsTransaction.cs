// Stand-in for the Advantage .NET Data Provider's AdsTransaction: a SQLite transaction on the connection's file.
// Written for this program from its callers (they begin one on a connection, set it on a command, commit or roll back).
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace Advantage.Data.Provider
{
    public sealed class AdsTransaction : DbTransaction
    {
        private readonly AdsConnection _connection;
        private readonly SqliteTransaction _sqlite;

        internal AdsTransaction(AdsConnection connection)
        {
            _connection = connection;
            _sqlite = connection.Sqlite.BeginTransaction();
        }

        public override IsolationLevel IsolationLevel
        {
            get { return _sqlite.IsolationLevel; }
        }

        protected override DbConnection DbConnection
        {
            get { return _connection; }
        }

        public override void Commit()
        {
            _sqlite.Commit();
        }

        public override void Rollback()
        {
            _sqlite.Rollback();
        }
    }
}
