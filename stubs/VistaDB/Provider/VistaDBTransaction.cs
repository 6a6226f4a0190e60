// Stand-in for the embedded database engine's transaction (VistaDB.Provider.VistaDBTransaction),
// an SQLite transaction on the connection's file.
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace VistaDB.Provider
{
    public partial class VistaDBTransaction : DbTransaction
    {
        readonly VistaDBConnection connection;
        internal readonly SqliteTransaction sqlite;

        internal VistaDBTransaction(VistaDBConnection connection, SqliteTransaction sqlite)
        {
            this.connection = connection;
            this.sqlite = sqlite;
        }

        protected override DbConnection DbConnection { get { return connection; } }

        public override IsolationLevel IsolationLevel { get { return sqlite.IsolationLevel; } }

        public override void Commit() { sqlite.Commit(); }

        public override void Rollback() { sqlite.Rollback(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                sqlite.Dispose();
            base.Dispose(disposing);
        }
    }
}
