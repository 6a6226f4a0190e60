// Stand-in for the embedded database engine's table definition work: creates a table from a
// schema and changes one by rebuilding it (SQLite's ALTER TABLE cannot change columns, keys or
// constraints); what SQLite cannot hold (captions, descriptions, constraint flags, identities) is
// kept in the file's __vdb_meta table under "t:<table>:<kind>:<object>".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using Mono.Data.Sqlite;

namespace VistaDB.DDA
{
    internal static class TableMeta
    {
        internal static string Key(string table, string kind, string item)
        {
            return "t:" + table.ToLowerInvariant() + ":" + kind + ":" + item.ToLowerInvariant();
        }

        static string Get(Database db, string table, string kind, string item)
        {
            return db.GetMeta(Key(table, kind, item));
        }

        // Puts what the file's own table keeps onto a schema read from SQLite.
        internal static void Apply(Database db, TableSchemaImpl schema)
        {
            string t = schema.Name;
            foreach (ColumnImpl c in schema.Columns)
            {
                c.Caption = Get(db, t, "caption", c.Name) ?? "";
                c.Description = Get(db, t, "coldesc", c.Name) ?? "";
                string identity = Get(db, t, "identity", c.Name);
                if (identity != null)
                {
                    string[] parts = identity.Split('\n');
                    schema.Identities[c.Name] = new IdentityImpl { SeedValue = parts[0], StepExpression = parts[1] };
                }
                var def = (DefaultValueImpl)schema.DefaultValues[c.Name];
                if (def != null)
                {
                    def.UseInUpdate = Get(db, t, "defupdate", c.Name) == "1";
                    def.Description = Get(db, t, "defdesc", c.Name) ?? "";
                }
            }
            foreach (ConstraintImpl c in schema.Constraints.Values)
            {
                c.Description = Get(db, t, "ckdesc", c.Name) ?? "";
                string flags = Get(db, t, "ckflags", c.Name);
                if (flags != null)
                {
                    c.AffectsInsertion = flags[0] == '1';
                    c.AffectsUpdate = flags[1] == '1';
                    c.AffectsDelete = flags[2] == '1';
                }
            }
            foreach (RelationshipImpl r in schema.ForeignKeys.Values)
                r.Description = Get(db, t, "fkdesc", r.Name) ?? "";
        }

        internal static void Delete(Database db, string table)
        {
            db.DeleteMetaPrefix("t:" + table.ToLowerInvariant() + ":");
        }

        internal static void Write(Database db, TableSchemaImpl schema)
        {
            string t = schema.Name;
            Delete(db, t);
            foreach (ColumnImpl c in schema.Columns)
            {
                if (!string.IsNullOrEmpty(c.Caption)) db.SetMeta(Key(t, "caption", c.Name), c.Caption);
                if (!string.IsNullOrEmpty(c.Description)) db.SetMeta(Key(t, "coldesc", c.Name), c.Description);
            }
            foreach (var pair in schema.Identities)
                db.SetMeta(Key(t, "identity", pair.Key), pair.Value.SeedValue + "\n" + pair.Value.StepExpression);
            foreach (var pair in schema.DefaultValues)
            {
                var def = (DefaultValueImpl)pair.Value;
                if (def.UseInUpdate) db.SetMeta(Key(t, "defupdate", pair.Key), "1");
                if (!string.IsNullOrEmpty(def.Description)) db.SetMeta(Key(t, "defdesc", pair.Key), def.Description);
            }
            foreach (IVistaDBConstraintInformation c in schema.Constraints.Values)
            {
                db.SetMeta(Key(t, "ckflags", c.Name), (c.AffectsInsertion ? "1" : "0") + (c.AffectsUpdate ? "1" : "0") + (c.AffectsDelete ? "1" : "0"));
                if (!string.IsNullOrEmpty(c.Description)) db.SetMeta(Key(t, "ckdesc", c.Name), c.Description);
            }
            foreach (IVistaDBRelationshipInformation r in schema.ForeignKeys.Values)
                if (!string.IsNullOrEmpty(r.Description)) db.SetMeta(Key(t, "fkdesc", r.Name), r.Description);
            foreach (IVistaDBIndexInformation i in schema.Indexes.Values)
                if (i.Primary) db.SetMeta(Key(t, "primary", ""), i.Name);
        }
    }

    internal static class TableBuilder
    {
        static string Q(string name) { return Table.Quote(name); }

        static string Columns(string keyExpression)
        {
            return string.Join(", ", keyExpression.Split(';', ',').Select(c => c.Trim()).Where(c => c.Length > 0)
                .Select(c => c.StartsWith("[") ? c : Q(c)));
        }

        static string TypeText(ColumnImpl c)
        {
            string type = c.Type.ToString().ToUpperInvariant();
            bool sized = c.Type == VistaDBType.Char || c.Type == VistaDBType.NChar || c.Type == VistaDBType.VarChar
                || c.Type == VistaDBType.NVarChar || c.Type == VistaDBType.VarBinary;
            return sized && c.MaxLength > 0 ? type + "(" + c.MaxLength.ToString(CultureInfo.InvariantCulture) + ")" : type;
        }

        static string Rule(VistaDBReferentialIntegrity rule)
        {
            switch (rule)
            {
                case VistaDBReferentialIntegrity.Cascade: return "CASCADE";
                case VistaDBReferentialIntegrity.SetNull: return "SET NULL";
                case VistaDBReferentialIntegrity.SetDefault: return "SET DEFAULT";
                default: return "NO ACTION";
            }
        }

        internal static string CreateTableSql(TableSchemaImpl schema, string name)
        {
            var parts = new List<string>();
            foreach (ColumnImpl c in schema.Columns)
            {
                var sb = new StringBuilder(Q(c.Name) + " " + TypeText(c));
                if (!c.AllowNull) sb.Append(" NOT NULL");
                IVistaDBDefaultValueInformation def = schema.DefaultValues[c.Name];
                if (def != null) sb.Append(" DEFAULT (" + def.Expression + ")");
                parts.Add(sb.ToString());
            }
            foreach (IVistaDBIndexInformation i in schema.Indexes.Values)
                if (i.Primary)
                    parts.Add("PRIMARY KEY (" + Columns(i.KeyExpression) + ")");
            foreach (IVistaDBConstraintInformation c in schema.Constraints.Values)
                parts.Add("CONSTRAINT " + Q(c.Name) + " CHECK (" + c.Expression + ")");
            foreach (IVistaDBRelationshipInformation r in schema.ForeignKeys.Values)
                parts.Add("CONSTRAINT " + Q(r.Name) + " FOREIGN KEY (" + Columns(r.ForeignKey) + ") REFERENCES " + Q(r.PrimaryTable)
                    + " ON UPDATE " + Rule(r.UpdateIntegrity) + " ON DELETE " + Rule(r.DeleteIntegrity));
            return "CREATE TABLE " + Q(name) + " (" + string.Join(", ", parts) + ")";
        }

        // Indexes other than the primary key, and the identity triggers.
        static void CreateDependents(Database db, TableSchemaImpl schema, string name)
        {
            foreach (IVistaDBIndexInformation i in schema.Indexes.Values)
                if (!i.Primary && !i.Name.StartsWith("sqlite_autoindex", StringComparison.OrdinalIgnoreCase))
                    db.Execute("CREATE " + (i.Unique ? "UNIQUE " : "") + "INDEX " + Q(i.Name) + " ON " + Q(name) + " (" + Columns(i.KeyExpression) + ")");
            foreach (var pair in schema.Identities)
                CreateIdentityTrigger(db, name, pair.Key, pair.Value.SeedValue, pair.Value.StepExpression);
        }

        // An identity gives a row inserted without a value the next one: the seed first, then the
        // highest value plus the step.
        internal static void CreateIdentityTrigger(Database db, string table, string column, string seed, string step)
        {
            db.Execute("CREATE TRIGGER " + Q("__vdb_identity_" + table + "_" + column) + " AFTER INSERT ON " + Q(table)
                + " FOR EACH ROW WHEN NEW." + Q(column) + " IS NULL BEGIN UPDATE " + Q(table) + " SET " + Q(column)
                + " = (SELECT COALESCE(MAX(" + Q(column) + ") + (" + step + "), (" + seed + ")) FROM " + Q(table)
                + ") WHERE rowid = NEW.rowid; END");
        }

        internal static void DropIdentityTrigger(Database db, string table, string column)
        {
            db.Execute("DROP TRIGGER IF EXISTS " + Q("__vdb_identity_" + table + "_" + column));
        }

        internal static void Create(Database db, TableSchemaImpl schema)
        {
            if (db.TableExists(schema.Name))
                throw DirectDataAccess.Error(DirectDataAccess.ErrorTableExists, "Table already exists: " + schema.Name);
            InSavepoint(db, () =>
            {
                db.Execute(CreateTableSql(schema, schema.Name));
                CreateDependents(db, schema, schema.Name);
                TableMeta.Write(db, schema);
            });
        }

        // Rebuilds a table to a changed schema, keeping the rows of the columns it keeps.
        internal static void Rebuild(Database db, string oldName, TableSchemaImpl schema)
        {
            const string temp = "__vdb_rebuild";
            if (!string.Equals(oldName, schema.Name, StringComparison.OrdinalIgnoreCase) && db.TableExists(schema.Name))
                throw DirectDataAccess.Error(DirectDataAccess.ErrorTableExists, "Table already exists: " + schema.Name);
            InSavepoint(db, () =>
            {
                // a new name is given by SQLite's own rename first, which carries the references
                // that other tables hold over to it (a change of letter case only is no rename to SQLite)
                string from = oldName;
                if (!string.Equals(oldName, schema.Name, StringComparison.OrdinalIgnoreCase))
                {
                    db.Execute("ALTER TABLE " + Q(oldName) + " RENAME TO " + Q(schema.Name));
                    from = schema.Name;
                }
                db.Execute("DROP TABLE IF EXISTS " + Q(temp));
                db.Execute(CreateTableSql(schema, temp));
                var kept = schema.Columns.Where(c => c.OriginalName != null).ToList();
                if (kept.Count > 0)
                    db.Execute("INSERT INTO " + Q(temp) + " (" + string.Join(", ", kept.Select(c => Q(c.Name))) + ") SELECT "
                        + string.Join(", ", kept.Select(c => Q(c.OriginalName))) + " FROM " + Q(from));
                // no key acts while the table is dropped and made again (its children would lose
                // their rows or refuse the drop); the keys that refer to it are checked after
                ForeignKeys(db, false);
                try
                {
                    db.Execute("DROP TABLE " + Q(from));
                    db.Execute("PRAGMA legacy_alter_table = ON");
                    db.Execute("ALTER TABLE " + Q(temp) + " RENAME TO " + Q(schema.Name));
                }
                finally { db.Execute("PRAGMA legacy_alter_table = OFF"); ForeignKeys(db, true); }
                if (Convert.ToInt32(db.Scalar("SELECT COUNT(*) FROM sqlite_master m, pragma_foreign_key_check(m.name) c WHERE m.type = 'table' AND m.name IN "
                    + "(SELECT t.name FROM sqlite_master t, pragma_foreign_key_list(t.name) k WHERE k.[table] COLLATE NOCASE IN (@p0, @p1))", schema.Name, oldName)) > 0)
                    throw DirectDataAccess.Error(0, "FOREIGN KEY constraint failed on the rows that refer to " + oldName);
                CreateDependents(db, schema, schema.Name);
                TableMeta.Delete(db, oldName);
                TableMeta.Write(db, schema);
            });
            foreach (ColumnImpl c in schema.Columns)
                c.OriginalName = c.Name;
        }

        // SQLite's own switch of foreign-key enforcement (SQLITE_DBCONFIG_ENABLE_FKEY), which unlike
        // PRAGMA foreign_keys also acts inside a transaction, on the native handle of the database's
        // connection (Mono.Data.Sqlite keeps it to itself).
        static void ForeignKeys(Database db, bool on)
        {
            const BindingFlags field = BindingFlags.Instance | BindingFlags.NonPublic;
            object sql = typeof(SqliteConnection).GetField("_sql", field).GetValue(db.Connection);
            object handle = sql.GetType().GetField("_sql", field).GetValue(sql);
            sqlite3_db_config((IntPtr)handle.GetType().GetField("handle", field).GetValue(handle), 1002, on ? 1 : 0, IntPtr.Zero);
        }

        [DllImport("sqlite3")] static extern int sqlite3_db_config(IntPtr db, int op, int value, IntPtr result);

        static void InSavepoint(Database db, Action work)
        {
            db.Execute("SAVEPOINT vdb_schema");
            try
            {
                work();
                db.Execute("RELEASE vdb_schema");
            }
            catch
            {
                db.Execute("ROLLBACK TO vdb_schema");
                db.Execute("RELEASE vdb_schema");
                db.ReloadMeta();
                throw;
            }
        }
    }
}
