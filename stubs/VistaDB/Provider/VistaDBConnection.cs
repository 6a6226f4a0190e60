// Stand-in for the embedded database engine's ADO.NET connection (VistaDB.Provider.VistaDBConnection).
// A connection string's data source names a database file, which here is an SQLite file opened
// through Mono.Data.Sqlite.
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;
using VistaDB.Diagnostic;

namespace VistaDB.Provider
{
    public partial class VistaDBConnection : DbConnection
    {
        string connectionString = "";
        internal SqliteConnection sqlite;

        public VistaDBConnection() { }

        public VistaDBConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return connectionString; }
            set { connectionString = value ?? ""; }
        }

        // The file named by "Data Source" (quoted or not), with |DataDirectory| expanded.
        public override string DataSource
        {
            get
            {
                var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
                object value;
                if (!builder.TryGetValue("Data Source", out value))
                    return "";
                return ExpandDataDirectory(Convert.ToString(value));
            }
        }

        internal static string ExpandDataDirectory(string path)
        {
            const string token = "|DataDirectory|";
            if (!path.StartsWith(token, StringComparison.OrdinalIgnoreCase))
                return path;
            string dir = AppDomain.CurrentDomain.GetData("DataDirectory") as string;
            if (string.IsNullOrEmpty(dir))
                dir = AppDomain.CurrentDomain.BaseDirectory;
            return Path.Combine(dir, path.Substring(token.Length).TrimStart('\\', '/'));
        }

        public override string Database { get { return Path.GetFileNameWithoutExtension(DataSource); } }

        /// <summary>
        /// Reports the SQLite library's version here, unlike the engine's own connection, which
        /// reports the engine's version and not SQLite's.
        /// </summary>
        public override string ServerVersion { get { return "SQLite " + SqliteConnection.SQLiteVersion; } }

        public override ConnectionState State
        {
            get { return sqlite == null ? ConnectionState.Closed : sqlite.State; }
        }

        public override void Open()
        {
            if (database != null)
                return;
            if (State == ConnectionState.Open)
                throw new InvalidOperationException("The connection is already open.");
            string file = DataSource;
            try
            {
                if (file.Length == 0)
                    throw new ArgumentException("The connection string names no data source.");
                if (!File.Exists(file))
                    throw new FileNotFoundException("Database file not found: " + file, file);
                sqlite = VistaDB.DDA.DirectDataAccess.Connect(file, false);
                sqlite.DefaultTimeout = 30;
            }
            catch (Exception ex)
            {
                sqlite = null;
                throw VistaDBException.From(ex, "Cannot open database " + file);
            }
        }

        public override void Close()
        {
            if (sqlite != null && database == null)
                sqlite.Close();
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException("ChangeDatabase is not supported.");
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            if (State != ConnectionState.Open)
                throw new InvalidOperationException("The connection is not open.");
            return new VistaDBTransaction(this, sqlite.BeginTransaction());
        }

        public new VistaDBCommand CreateCommand()
        {
            return new VistaDBCommand(null, this);
        }

        protected override DbCommand CreateDbCommand()
        {
            return CreateCommand();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && sqlite != null)
            {
                if (database == null)
                    sqlite.Dispose();
                sqlite = null;
            }
            base.Dispose(disposing);
        }
    }
}
