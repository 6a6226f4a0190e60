// Stand-in for the embedded database engine's DDA database and table objects: an open SQLite file,
// its tables, row cursor, nested transactions (savepoints) and the engine's own settings.
using System;
using System.Collections.Generic;
using System.Globalization;
using Mono.Data.Sqlite;
using VistaDB.Diagnostic;

namespace VistaDB.DDA
{
    internal class Table : IVistaDBTable
    {
        protected readonly Database db;
        protected readonly string tableName;
        List<long> rowIds;
        int position;
        protected bool closed;
        VistaDBDDAEventDelegate eventDelegate;

        internal Table(Database db, string tableName)
        {
            this.db = db;
            this.tableName = tableName;
        }

        internal static string Quote(string name)
        {
            return "[" + name.Replace("]", "]]") + "]";
        }

        protected string Q { get { return Quote(TableName()); } }

        string TableName()
        {
            if (tableName == null)
                throw DirectDataAccess.Error(0, "No table is open");
            return tableName;
        }

        public virtual bool IsClosed { get { return closed; } }

        public virtual void Close() { closed = true; }

        public void Dispose() { Close(); }

        public long RowCount
        {
            get { return Convert.ToInt64(db.Scalar("SELECT COUNT(*) FROM " + Q)); }
        }

        public void First()
        {
            rowIds = new List<long>();
            using (var cmd = db.Command("SELECT rowid FROM " + Q + " ORDER BY rowid"))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                    rowIds.Add(r.GetInt64(0));
            position = 0;
        }

        public bool EndOfTable
        {
            get { return rowIds == null || position >= rowIds.Count; }
        }

        // Deletes the current row and moves to the next one.
        public void Delete()
        {
            if (EndOfTable)
                throw DirectDataAccess.Error(0, "No current row in table " + tableName);
            db.Execute("DELETE FROM " + Q + " WHERE rowid = @p0", rowIds[position]);
            position++;
        }

        // Checks an expression against the table's columns; an invalid one is an engine error.
        public object Evaluate(string expression)
        {
            return db.Scalar("SELECT (" + expression + ") FROM " + Q + " LIMIT 1");
        }

        public void SetDDAEventDelegate(VistaDBDDAEventDelegate eventDelegate)
        {
            this.eventDelegate = eventDelegate;
        }

        internal void Notify()
        {
            if (eventDelegate != null)
            {
                Exception ex = eventDelegate(null, null);
                if (ex != null)
                    throw ex;
            }
        }

        public void CreateIndex(string name, string keyExpression, bool primary, bool unique)
        {
            db.Execute("CREATE " + (unique || primary ? "UNIQUE " : "") + "INDEX " + Quote(name) + " ON " + Q + " (" + keyExpression.Replace(';', ',') + ")");
            if (primary)
                db.SetMeta("primary:" + tableName, name);
        }

        public void CreateFTSIndex(string name, string keyExpression)
        {
            CreateIndex(name, keyExpression, false, false);
        }

        public void DropIndex(string name)
        {
            db.Execute("DROP INDEX " + Quote(name));
            if (string.Equals(db.GetMeta("primary:" + tableName), name, StringComparison.OrdinalIgnoreCase))
                db.SetMeta("primary:" + tableName, null);
        }

        public virtual void CreateConstraint(string name, string expression, string description, bool onInsert, bool onUpdate, bool onDelete)
        {
            throw NotYet();
        }

        public virtual void DropConstraint(string name) { throw NotYet(); }

        public virtual void CreateForeignKey(string name, string foreignKey, string primaryTable, VistaDBReferentialIntegrity onUpdate, VistaDBReferentialIntegrity onDelete, string description)
        {
            throw NotYet();
        }

        public virtual void DropForeignKey(string name) { throw NotYet(); }

        public virtual void CreateIdentity(string column, string seed, string step) { throw NotYet(); }

        public virtual void DropIdentity(string column) { throw NotYet(); }

        public virtual void CreateDefaultValue(string column, string expression, bool useInUpdate, string description) { throw NotYet(); }

        public virtual void DropDefaultValue(string column) { throw NotYet(); }

        protected static VistaDBException NotYet()
        {
            return DirectDataAccess.Error(0, "This schema change is not supported by the engine stand-in");
        }
    }

    internal sealed partial class Database : Table, IVistaDBDatabase
    {
        readonly string path;
        readonly VistaDBDatabaseOpenMode mode;
        internal SqliteConnection Connection;
        readonly Dictionary<string, string> meta;
        int transactionLevel;

        internal Database(string path, VistaDBDatabaseOpenMode mode, SqliteConnection conn, Dictionary<string, string> meta)
            : base(null, null)
        {
            this.path = path;
            this.mode = mode;
            Connection = conn;
            this.meta = meta;
        }

        internal SqliteCommand Command(string sql, params object[] args)
        {
            if (closed)
                throw DirectDataAccess.Error(0, "Database is closed: " + path);
            return DirectDataAccess.Command(Connection, sql, args);
        }

        internal object Scalar(string sql, params object[] args)
        {
            try
            {
                using (var cmd = Command(sql, args))
                    return cmd.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, sql);
            }
        }

        internal int Execute(string sql, params object[] args)
        {
            try
            {
                using (var cmd = Command(sql, args))
                    return cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, sql);
            }
        }

        internal string GetMeta(string name)
        {
            string value;
            return meta.TryGetValue(name, out value) ? value : null;
        }

        internal void SetMeta(string name, string value)
        {
            if (value == null)
                Execute("DELETE FROM " + DirectDataAccess.MetaTable + " WHERE name = @p0", name);
            else
                Execute("INSERT OR REPLACE INTO " + DirectDataAccess.MetaTable + " (name, value) VALUES (@p0, @p1)", name, value);
            meta[name] = value;
        }

        public string Name { get { return path; } }

        public string Description
        {
            get { return GetMeta("description") ?? ""; }
            set { SetMeta("description", value ?? ""); }
        }

        public int PageSize
        {
            get { return Convert.ToInt32(Scalar("PRAGMA page_size")) / 1024; }
        }

        public CultureInfo Culture
        {
            get
            {
                int lcid;
                return int.TryParse(GetMeta("lcid"), out lcid) ? new CultureInfo(lcid) : CultureInfo.InvariantCulture;
            }
        }

        public bool CaseSensitive { get { return GetMeta("casesensitive") == "1"; } }

        public VistaDBDatabaseOpenMode Mode { get { return mode; } }

        public int NestedTransactionLevel { get { return transactionLevel; } }

        public List<string> GetTableNames()
        {
            var names = new List<string>();
            using (var cmd = Command("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\' AND name NOT LIKE '\\_\\_vdb\\_%' ESCAPE '\\' ORDER BY name"))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                    names.Add(r.GetString(0));
            return names;
        }

        internal bool TableExists(string name)
        {
            return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name = @p0 COLLATE NOCASE", name)) > 0;
        }

        public IVistaDBTableSchema TableSchema(string tableName)
        {
            if (tableName == null || !TableExists(tableName))
                throw DirectDataAccess.Error(0, "Table not found: " + tableName);
            return TableSchemaReader.Read(this, tableName);
        }

        public IVistaDBTableSchema NewTable(string tableName)
        {
            return new TableSchemaImpl(tableName);
        }

        public IVistaDBTable OpenTable(string tableName, bool exclusive, bool readOnly)
        {
            if (tableName == null || !TableExists(tableName))
                throw DirectDataAccess.Error(0, "Table not found: " + tableName);
            return new Table(this, tableName);
        }

        public IVistaDBTable CreateTable(IVistaDBTableSchema schema, bool exclusive, bool readOnly)
        {
            throw NotYet();
        }

        public void AlterTable(string oldName, IVistaDBTableSchema schema)
        {
            throw NotYet();
        }

        public void DropTable(string tableName)
        {
            Execute("DROP TABLE " + Quote(tableName));
            Notify();
        }

        public IVistaDBRelationshipCollection Relationships
        {
            get
            {
                var all = new RelationshipCollection();
                foreach (string t in GetTableNames())
                    foreach (var fk in TableSchemaReader.Read(this, t).ForeignKeys.Values)
                        all[fk.Name] = fk;
                return all;
            }
        }

        // The first level is an SQLite transaction, deeper ones are savepoints.
        public void BeginTransaction()
        {
            Execute(transactionLevel == 0 ? "BEGIN" : "SAVEPOINT level" + transactionLevel);
            transactionLevel++;
        }

        public void CommitTransaction()
        {
            if (transactionLevel == 0)
                throw DirectDataAccess.Error(0, "No transaction is active");
            transactionLevel--;
            Execute(transactionLevel == 0 ? "COMMIT" : "RELEASE level" + transactionLevel);
        }

        public void RollbackTransaction()
        {
            if (transactionLevel == 0)
                throw DirectDataAccess.Error(0, "No transaction is active");
            transactionLevel--;
            if (transactionLevel == 0)
                Execute("ROLLBACK");
            else
                Execute("ROLLBACK TO level" + transactionLevel + "; RELEASE level" + transactionLevel);
        }

        public override void Close()
        {
            if (closed)
                return;
            closed = true;
            try
            {
                if (transactionLevel > 0)
                    DirectDataAccess.Execute(Connection, "ROLLBACK");
            }
            finally
            {
                transactionLevel = 0;
                Connection.Dispose();
                DirectDataAccess.Released(path, mode);
                Logging.Info(Logging.LogCategoryEngine, "Close database", path);
            }
        }
    }
}
