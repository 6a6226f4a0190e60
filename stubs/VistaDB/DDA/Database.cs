// Stand-in for the embedded database engine's DDA database and table objects: an open SQLite file,
// its tables, row cursor, nested transactions (savepoints) and the engine's own settings.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Mono.Data.Sqlite;
using VistaDB.Diagnostic;

namespace VistaDB.DDA
{
    /// <summary>
    /// Maps the engine's table and database calls onto an SQLite connection. A table's cursor works
    /// on a snapshot: First reads every row, in row id order, into memory, and Next, Seek, RowId
    /// and Get only walk that list; Insert reads it again and seeks to the new row. A schema change
    /// reads the current schema, edits it, rebuilds the table through TableBuilder and then calls
    /// the database's Notify. Database is itself a Table with no table name, so table-only members
    /// throw on it. It keeps the meta name/value pairs in a dictionary that matches the meta table,
    /// and reloads that dictionary after a rollback. Its first transaction level is an SQLite BEGIN
    /// and each deeper level is a savepoint; Close rolls back an open transaction before it
    /// disposes the connection.
    /// </summary>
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

        List<string> columns;
        List<object[]> rows;

        // Reads the rows (row id first) in row id order and stands on the first.
        public void First()
        {
            rowIds = new List<long>();
            rows = new List<object[]>();
            using (var cmd = db.Command("SELECT rowid, * FROM " + Q + " ORDER BY rowid"))
            using (var r = cmd.ExecuteReader())
            {
                columns = new List<string>();
                for (int i = 1; i < r.FieldCount; i++)
                    columns.Add(r.GetName(i));
                while (r.Read())
                {
                    var row = new object[r.FieldCount - 1];
                    for (int i = 1; i < r.FieldCount; i++)
                        row[i - 1] = r.IsDBNull(i) ? null : r.GetValue(i);
                    rowIds.Add(r.GetInt64(0));
                    rows.Add(row);
                }
            }
            position = 0;
        }

        public void Next()
        {
            if (!EndOfTable)
                position++;
        }

        public bool EndOfTable
        {
            get { return rowIds == null || position >= rowIds.Count; }
        }

        public long RowId
        {
            get
            {
                if (EndOfTable)
                    throw DirectDataAccess.Error(0, "No current row in table " + tableName);
                return rowIds[position];
            }
        }

        // The current row's value of a column; null for NULL.
        public object Get(string columnName)
        {
            long id = RowId;
            int i = columns.FindIndex(c => string.Equals(c, columnName, StringComparison.OrdinalIgnoreCase));
            if (i < 0)
                throw DirectDataAccess.Error(0, "Column not found: " + columnName);
            return rows[position][i];
        }

        public bool Seek(long rowId)
        {
            if (rowIds == null)
                First();
            int i = rowIds.IndexOf(rowId);
            position = i < 0 ? rowIds.Count : i;
            return i >= 0;
        }

        // Deletes the current row and moves to the next one.
        public void Delete()
        {
            db.Execute("DELETE FROM " + Q + " WHERE rowid = @p0", RowId);
            position++;
        }

        public long Insert(IDictionary<string, object> values)
        {
            var names = values.Keys.ToList();
            db.Execute(names.Count == 0 ? "INSERT INTO " + Q + " DEFAULT VALUES"
                : "INSERT INTO " + Q + " (" + string.Join(", ", names.Select(Quote)) + ") VALUES ("
                    + string.Join(", ", names.Select((n, i) => "@p" + i)) + ")", names.Select(n => values[n]).ToArray());
            long id = Convert.ToInt64(db.Scalar("SELECT last_insert_rowid()"));
            First();
            Seek(id);
            return id;
        }

        // Writes values into the current row.
        public void Put(IDictionary<string, object> values)
        {
            var names = values.Keys.ToList();
            var args = names.Select(n => values[n]).ToList();
            args.Add(RowId);
            if (names.Count > 0)
                db.Execute("UPDATE " + Q + " SET " + string.Join(", ", names.Select((n, i) => Quote(n) + " = @p" + i))
                    + " WHERE rowid = @p" + names.Count, args.ToArray());
        }

        // Checks an expression (or a list of them) against the table's columns; an invalid one is
        // an engine error.
        public object Evaluate(string expression)
        {
            return db.Scalar("SELECT " + expression + " FROM " + Q + " LIMIT 1");
        }

        public void SetDDAEventDelegate(VistaDBDDAEventDelegate eventDelegate)
        {
            this.eventDelegate = eventDelegate;
        }

        internal virtual void Notify()
        {
            if (eventDelegate != null)
            {
                Exception ex = eventDelegate(null, null);
                if (ex != null)
                    throw ex;
            }
        }

        TableSchemaImpl Schema()
        {
            return TableSchemaReader.Read(db, TableName());
        }

        // Applies a change to the table's schema by rebuilding the table.
        void Change(Action<TableSchemaImpl> change)
        {
            TableSchemaImpl schema = Schema();
            change(schema);
            TableBuilder.Rebuild(db, schema.Name, schema);
            db.Notify();
        }

        static void Require<T>(VistaDBSchemaCollection<T> items, string name, string what) where T : class
        {
            if (items[name] == null)
                throw DirectDataAccess.Error(0, what + " not found: " + name);
        }

        public void CreateIndex(string name, string keyExpression, bool primary, bool unique)
        {
            Evaluate(keyExpression.Replace(';', ','));
            if (primary)
                Change(s =>
                {
                    foreach (var old in s.Indexes.Values.Where(i => i.Primary).ToList())
                        s.Indexes.Remove(old.Name);
                    s.Indexes[name] = new IndexImpl { Name = name, KeyExpression = keyExpression, Primary = true, Unique = true };
                });
            else
            {
                db.Execute("CREATE " + (unique ? "UNIQUE " : "") + "INDEX " + Quote(name) + " ON " + Q + " ("
                    + string.Join(", ", keyExpression.Split(';', ',').Select(c => c.Trim()).Where(c => c.Length > 0)) + ")");
                db.Notify();
            }
        }

        /// <summary>
        /// A full-text index in the engine supports word searches, but this stub makes only a
        /// plain, non-unique SQLite index over the same columns.
        /// </summary>
        public void CreateFTSIndex(string name, string keyExpression)
        {
            CreateIndex(name, keyExpression, false, false);
        }

        public void DropIndex(string name)
        {
            IVistaDBIndexInformation index = Schema().Indexes[name];
            if (index == null)
                throw DirectDataAccess.Error(0, "Index not found: " + name);
            if (index.Primary)
                Change(s => s.Indexes.Remove(name));
            else
            {
                db.Execute("DROP INDEX " + Quote(name));
                db.Notify();
            }
        }

        public void CreateConstraint(string name, string expression, string description, bool onInsert, bool onUpdate, bool onDelete)
        {
            Change(s => s.Constraints[name] = new ConstraintImpl
            {
                Name = name, Expression = expression, Description = description ?? "",
                AffectsInsertion = onInsert, AffectsUpdate = onUpdate, AffectsDelete = onDelete
            });
        }

        public void DropConstraint(string name)
        {
            Change(s => { Require(s.Constraints, name, "Constraint"); s.Constraints.Remove(name); });
        }

        public void CreateForeignKey(string name, string foreignKey, string primaryTable, VistaDBReferentialIntegrity onUpdate, VistaDBReferentialIntegrity onDelete, string description)
        {
            if (!db.TableExists(primaryTable))
                throw DirectDataAccess.Error(0, "Primary table not found: " + primaryTable);
            Change(s => s.ForeignKeys[name] = new RelationshipImpl
            {
                Name = name, ForeignTable = s.Name, ForeignKey = foreignKey, PrimaryTable = primaryTable,
                UpdateIntegrity = onUpdate, DeleteIntegrity = onDelete, Description = description ?? ""
            });
        }

        public void DropForeignKey(string name)
        {
            Change(s => { Require(s.ForeignKeys, name, "Foreign key"); s.ForeignKeys.Remove(name); });
        }

        public void CreateIdentity(string column, string seed, string step)
        {
            TableSchemaImpl schema = Schema();
            if (schema[column] == null)
                throw DirectDataAccess.Error(0, "Column not found: " + column);
            db.Scalar("SELECT (" + seed + ") + (" + step + ")");
            TableBuilder.DropIdentityTrigger(db, schema.Name, column);
            TableBuilder.CreateIdentityTrigger(db, schema.Name, column, seed, step);
            db.SetMeta(TableMeta.Key(schema.Name, "identity", column), seed + "\n" + step);
            db.Notify();
        }

        public void DropIdentity(string column)
        {
            TableSchemaImpl schema = Schema();
            Require(schema.Identities, column, "Identity");
            TableBuilder.DropIdentityTrigger(db, schema.Name, column);
            db.SetMeta(TableMeta.Key(schema.Name, "identity", column), null);
            db.Notify();
        }

        public void CreateDefaultValue(string column, string expression, bool useInUpdate, string description)
        {
            Change(s =>
            {
                if (s[column] == null)
                    throw DirectDataAccess.Error(0, "Column not found: " + column);
                s.DefaultValues[column] = new DefaultValueImpl { Expression = expression, UseInUpdate = useInUpdate, Description = description ?? "" };
            });
        }

        public void DropDefaultValue(string column)
        {
            Change(s => { Require(s.DefaultValues, column, "Default value"); s.DefaultValues.Remove(column); });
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

        internal void DeleteMetaPrefix(string prefix)
        {
            Execute("DELETE FROM " + DirectDataAccess.MetaTable + " WHERE substr(name, 1, length(@p0)) = @p0", prefix);
            foreach (string key in meta.Keys.Where(k => k.StartsWith(prefix, StringComparison.Ordinal)).ToList())
                meta.Remove(key);
        }

        internal void ReloadMeta()
        {
            meta.Clear();
            foreach (var pair in DirectDataAccess.ReadMeta(Connection))
                meta[pair.Key] = pair.Value;
        }

        internal override void Notify()
        {
            if (!closed)
                base.Notify();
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
            if (value == null)
                meta.Remove(name);
            else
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

        // Creates a table from a schema (a new one, or one read from another table to copy it).
        public IVistaDBTable CreateTable(IVistaDBTableSchema schema, bool exclusive, bool readOnly)
        {
            var source = (TableSchemaImpl)schema;
            var copy = new TableSchemaImpl(source.Name);
            foreach (ColumnImpl c in source.Columns)
                copy.Columns.Add(new ColumnImpl { Name = c.Name, Type = c.Type, MaxLength = c.MaxLength, AllowNull = c.AllowNull, Caption = c.Caption, Description = c.Description, RowIndex = c.RowIndex });
            // index names are the database's: a copied one that is taken gets the table's name in front
            foreach (IVistaDBIndexInformation i in source.Indexes.Values)
            {
                string name = !i.Primary && Convert.ToInt32(Scalar("SELECT COUNT(*) FROM sqlite_master WHERE type='index' AND name = @p0 COLLATE NOCASE", i.Name)) > 0
                    ? copy.Name + "_" + i.Name : i.Name;
                copy.Indexes[name] = new IndexImpl { Name = name, KeyExpression = i.KeyExpression, KeyStructure = i.KeyStructure, Primary = i.Primary, Unique = i.Unique };
            }
            foreach (var pair in source.Constraints) copy.Constraints[pair.Key] = pair.Value;
            foreach (var pair in source.ForeignKeys) copy.ForeignKeys[pair.Key] = pair.Value;
            foreach (var pair in source.Identities) copy.Identities[pair.Key] = pair.Value;
            foreach (var pair in source.DefaultValues) copy.DefaultValues[pair.Key] = pair.Value;
            TableBuilder.Create(this, copy);
            Notify();
            return new Table(this, copy.Name);
        }

        public void AlterTable(string oldName, IVistaDBTableSchema schema)
        {
            if (!TableExists(oldName))
                throw DirectDataAccess.Error(0, "Table not found: " + oldName);
            TableBuilder.Rebuild(this, oldName, (TableSchemaImpl)schema);
            Notify();
        }

        public void DropTable(string tableName)
        {
            Execute("DROP TABLE " + Quote(tableName));
            TableMeta.Delete(this, tableName);
            DropClrTriggers(tableName);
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
            ReloadMeta();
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
                if (Logging.LogNormal) Logging.Info(Logging.LogCategoryEngine, "Close database", path);
            }
        }
    }
}
