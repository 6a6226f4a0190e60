// Stand-in for the embedded database engine's connection over a database already opened through
// DDA (VistaDBConnection(IVistaDBDatabase)): a connection of its own to the same SQLite file, on which
// the engine's SQL table functions (GetViews() ...) are registered.
using VistaDB.DDA;

namespace VistaDB.Provider
{
    public partial class VistaDBConnection
    {
        // Such a connection is open for the database's commands without an Open() of its own.
        internal readonly bool overDatabase;

        public VistaDBConnection(IVistaDBDatabase database)
        {
            overDatabase = true;
            TableFunctions.Register();
            ConnectionString = "Data Source=\"" + database.Name + "\"";
        }
    }
}
