// Stand-in for the embedded database engine's connection over a database already opened through
// DDA (VistaDBConnection(IVistaDBDatabase)): it runs its commands on that database's own SQLite
// connection, so they see its open mode (read-only) and its transactions, and it is open from the
// start; closing it leaves the database open. The engine's SQL table functions (GetViews() ...)
// are registered on that connection.
using VistaDB.DDA;

namespace VistaDB.Provider
{
    public partial class VistaDBConnection
    {
        // The DDA database whose connection this one uses, or null
        readonly VistaDB.DDA.Database database;

        public VistaDBConnection(IVistaDBDatabase database)
        {
            TableFunctions.Register();
            this.database = (VistaDB.DDA.Database)database;
            sqlite = this.database.Connection;
            ConnectionString = "Data Source=\"" + database.Name + "\"";
        }

        // SQLite's count of changed rows stays at the connection's last INSERT/UPDATE/DELETE, and
        // Mono's reader adds it for each statement that is not a query; a command on a connection
        // of its own starts from 0, so one on the database's connection starts after a write of no
        // row (to a temporary table: the file may be read-only).
        internal void ResetChanges()
        {
            if (database != null)
                using (var cmd = new Mono.Data.Sqlite.SqliteCommand("CREATE TEMP TABLE IF NOT EXISTS __vdb_nochange (x); DELETE FROM __vdb_nochange", sqlite))
                    cmd.ExecuteNonQuery();
        }
    }
}
