// Stand-in for the embedded database engine's schema objects (table schema, columns, indexes,
// constraints, foreign keys, identities, default values), read from an SQLite file's own catalog.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace VistaDB.DDA
{
    internal sealed class ColumnImpl : IVistaDBColumnAttributes
    {
        public string Name { get; set; }
        public VistaDBType Type { get; set; }
        public Type SystemType { get { return TypeMap.SystemType(Type); } }
        public int MaxLength { get; set; }
        public int CodePage { get; set; }
        public bool AllowNull { get; set; }
        public bool ReadOnly { get; set; }
        public bool Encrypted { get; set; }
        public bool Packed { get; set; }
        public bool ExtendedType { get { return TypeMap.IsExtended(Type); } }
        public string Caption { get; set; }
        public string Description { get; set; }
        public int RowIndex { get; set; }
        // The column's name in the table as stored; null for a column not stored yet.
        public string OriginalName { get; set; }
    }

    internal sealed class KeyColumn : IVistaDBKeyColumn
    {
        public int RowIndex { get; set; }
    }

    internal sealed class IndexImpl : IVistaDBIndexInformation
    {
        public string Name { get; set; }
        public string KeyExpression { get; set; }
        public IVistaDBKeyColumn[] KeyStructure { get; set; }
        public bool Primary { get; set; }
        public bool Unique { get; set; }
        public bool FKConstraint { get; set; }
        public bool FullTextSearch { get; set; }
    }

    internal sealed class ConstraintImpl : IVistaDBConstraintInformation
    {
        public string Name { get; set; }
        public string Expression { get; set; }
        public string Description { get; set; }
        public bool AffectsInsertion { get; set; }
        public bool AffectsUpdate { get; set; }
        public bool AffectsDelete { get; set; }
    }

    internal sealed class IdentityImpl : IVistaDBIdentityInformation
    {
        public string SeedValue { get; set; }
        public string StepExpression { get; set; }
    }

    internal sealed class DefaultValueImpl : IVistaDBDefaultValueInformation
    {
        public string Expression { get; set; }
        public bool UseInUpdate { get; set; }
        public string Description { get; set; }
    }

    internal sealed class RelationshipImpl : IVistaDBRelationshipInformation
    {
        public string Name { get; set; }
        public string ForeignTable { get; set; }
        public string ForeignKey { get; set; }
        public string PrimaryTable { get; set; }
        public string Description { get; set; }
        public VistaDBReferentialIntegrity UpdateIntegrity { get; set; }
        public VistaDBReferentialIntegrity DeleteIntegrity { get; set; }
    }

    internal sealed class RelationshipCollection : VistaDBSchemaCollection<IVistaDBRelationshipInformation>, IVistaDBRelationshipCollection
    {
        ICollection<IVistaDBRelationshipInformation> IVistaDBRelationshipCollection.Values { get { return Values; } }
    }

    internal sealed class TableSchemaImpl : IVistaDBTableSchema
    {
        internal readonly List<ColumnImpl> Columns = new List<ColumnImpl>();

        internal TableSchemaImpl(string name)
        {
            Name = name;
            Indexes = new VistaDBSchemaCollection<IVistaDBIndexInformation>();
            Constraints = new VistaDBSchemaCollection<IVistaDBConstraintInformation>();
            ForeignKeys = new VistaDBSchemaCollection<IVistaDBRelationshipInformation>();
            Identities = new VistaDBSchemaCollection<IVistaDBIdentityInformation>();
            DefaultValues = new VistaDBSchemaCollection<IVistaDBDefaultValueInformation>();
        }

        public string Name { get; set; }
        public VistaDBSchemaCollection<IVistaDBIndexInformation> Indexes { get; private set; }
        public VistaDBSchemaCollection<IVistaDBConstraintInformation> Constraints { get; private set; }
        public VistaDBSchemaCollection<IVistaDBRelationshipInformation> ForeignKeys { get; private set; }
        public VistaDBSchemaCollection<IVistaDBIdentityInformation> Identities { get; private set; }
        public VistaDBSchemaCollection<IVistaDBDefaultValueInformation> DefaultValues { get; private set; }

        public IVistaDBColumnAttributes this[string columnName]
        {
            get { return Columns.Find(c => string.Equals(c.Name, columnName, StringComparison.OrdinalIgnoreCase)); }
        }

        ColumnImpl Column(string columnName)
        {
            ColumnImpl column = (ColumnImpl)this[columnName];
            if (column == null)
                throw DirectDataAccess.Error(0, "Column not found: " + columnName);
            return column;
        }

        public void DropColumn(string columnName)
        {
            Columns.Remove(Column(columnName));
            Identities.Remove(columnName);
            DefaultValues.Remove(columnName);
        }

        public IVistaDBColumnAttributes AddColumn(string columnName, VistaDBType type, int maxLength)
        {
            if (this[columnName] != null)
                throw DirectDataAccess.Error(0, "Column already exists: " + columnName);
            var column = new ColumnImpl { Name = columnName, Type = type, MaxLength = maxLength, AllowNull = true, Caption = "", Description = "", RowIndex = Columns.Count };
            Columns.Add(column);
            return column;
        }

        public void AlterColumnName(string oldName, string newName)
        {
            ColumnImpl column = Column(oldName);
            if (!string.Equals(oldName, newName, StringComparison.OrdinalIgnoreCase) && this[newName] != null)
                throw DirectDataAccess.Error(0, "Column already exists: " + newName);
            column.Name = newName;
            Move(Identities, oldName, newName);
            Move(DefaultValues, oldName, newName);
        }

        static void Move<T>(VistaDBSchemaCollection<T> items, string oldName, string newName) where T : class
        {
            T item = items[oldName];
            if (item == null)
                return;
            items.Remove(oldName);
            items[newName] = item;
        }

        public void AlterColumnType(string columnName, VistaDBType type, int maxLength)
        {
            ColumnImpl column = Column(columnName);
            column.Type = type;
            column.MaxLength = maxLength;
        }

        public void DefineColumnAttributes(string columnName, bool allowNull, string caption, string description)
        {
            ColumnImpl column = Column(columnName);
            column.AllowNull = allowNull;
            column.Caption = caption ?? "";
            column.Description = description ?? "";
        }

        public IEnumerator<IVistaDBColumnAttributes> GetEnumerator()
        {
            foreach (var c in Columns)
                yield return c;
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    internal static class TypeMap
    {
        // The engine type of an SQLite declared type ("NVARCHAR(50)" -> NVarChar, 50).
        internal static VistaDBType FromDeclared(string declared, out int length)
        {
            length = 0;
            declared = (declared ?? "").Trim();
            var m = Regex.Match(declared, @"^([A-Za-z ]+?)\s*(?:\(\s*(\d+)(?:\s*,\s*\d+)?\s*\))?$");
            string name = m.Success ? m.Groups[1].Value.Replace(" ", "") : declared;
            if (m.Success && m.Groups[2].Success)
                length = int.Parse(m.Groups[2].Value);
            VistaDBType type;
            if (Enum.TryParse(name, true, out type) && Enum.IsDefined(typeof(VistaDBType), type))
                return type;
            string upper = name.ToUpperInvariant();
            if (upper.Contains("INT")) return VistaDBType.Int;
            if (upper.Contains("CHAR") || upper.Contains("CLOB")) return VistaDBType.NVarChar;
            if (upper.Contains("TEXT")) return VistaDBType.NText;
            if (upper.Contains("BLOB") || upper.Length == 0) return VistaDBType.VarBinary;
            if (upper.Contains("REAL") || upper.Contains("FLOA") || upper.Contains("DOUB")) return VistaDBType.Float;
            if (upper.Contains("BOOL")) return VistaDBType.Bit;
            if (upper.Contains("DATE") || upper.Contains("TIME")) return VistaDBType.DateTime;
            if (upper.Contains("NUM") || upper.Contains("DEC")) return VistaDBType.Decimal;
            return VistaDBType.Unknown;
        }

        internal static Type SystemType(VistaDBType type)
        {
            switch (type)
            {
                case VistaDBType.TinyInt: return typeof(byte);
                case VistaDBType.SmallInt: return typeof(short);
                case VistaDBType.Int: return typeof(int);
                case VistaDBType.BigInt: return typeof(long);
                case VistaDBType.Real: return typeof(float);
                case VistaDBType.Float: return typeof(double);
                case VistaDBType.Decimal: case VistaDBType.Money: case VistaDBType.SmallMoney: return typeof(decimal);
                case VistaDBType.Bit: return typeof(bool);
                case VistaDBType.DateTime: case VistaDBType.SmallDateTime: return typeof(DateTime);
                case VistaDBType.Image: case VistaDBType.VarBinary: case VistaDBType.Timestamp: return typeof(byte[]);
                case VistaDBType.UniqueIdentifier: return typeof(Guid);
                case VistaDBType.Unknown: return typeof(object);
                default: return typeof(string);
            }
        }

        internal static bool IsExtended(VistaDBType type)
        {
            return type == VistaDBType.Text || type == VistaDBType.NText || type == VistaDBType.Image || type == VistaDBType.VarBinary;
        }
    }

    internal static class TableSchemaReader
    {
        internal static TableSchemaImpl Read(Database db, string table)
        {
            string q = Table.Quote(table);
            string sql = Convert.ToString(db.Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name = @p0 COLLATE NOCASE", table));
            table = Convert.ToString(db.Scalar("SELECT name FROM sqlite_master WHERE type='table' AND name = @p0 COLLATE NOCASE", table));
            var schema = new TableSchemaImpl(table);
            var pkColumns = new List<KeyValuePair<int, ColumnImpl>>();
            using (var cmd = db.Command("PRAGMA table_info(" + q + ")"))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                {
                    int length;
                    var col = new ColumnImpl
                    {
                        RowIndex = Convert.ToInt32(r["cid"]),
                        Name = Convert.ToString(r["name"]),
                        Type = TypeMap.FromDeclared(Convert.ToString(r["type"]), out length),
                        AllowNull = Convert.ToInt32(r["notnull"]) == 0,
                        OriginalName = Convert.ToString(r["name"]),
                        Caption = "",
                        Description = ""
                    };
                    col.MaxLength = length;
                    schema.Columns.Add(col);
                    if (!(r["dflt_value"] is DBNull))
                        schema.DefaultValues[col.Name] = new DefaultValueImpl { Expression = Convert.ToString(r["dflt_value"]) };
                    int pk = Convert.ToInt32(r["pk"]);
                    if (pk > 0)
                        pkColumns.Add(new KeyValuePair<int, ColumnImpl>(pk, col));
                }

            bool hasPrimaryIndex = false;
            var indexNames = new List<KeyValuePair<string, string>>();
            using (var cmd = db.Command("PRAGMA index_list(" + q + ")"))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                    indexNames.Add(new KeyValuePair<string, string>(Convert.ToString(r["name"]), Convert.ToInt32(r["unique"]) + Convert.ToString(r["origin"])));
            string primaryName = db.GetMeta(TableMeta.Key(table, "primary", ""));
            foreach (var pair in indexNames)
            {
                var keys = new List<IVistaDBKeyColumn>();
                var names = new List<string>();
                using (var cmd = db.Command("PRAGMA index_info(" + Table.Quote(pair.Key) + ")"))
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                    {
                        keys.Add(new KeyColumn { RowIndex = Convert.ToInt32(r["cid"]) });
                        names.Add(Convert.ToString(r["name"]));
                    }
                bool primary = pair.Value.EndsWith("pk") || string.Equals(pair.Key, primaryName, StringComparison.OrdinalIgnoreCase);
                hasPrimaryIndex |= primary;
                string indexName = primary && primaryName != null ? primaryName : pair.Key;
                schema.Indexes[indexName] = new IndexImpl
                {
                    Name = indexName,
                    KeyExpression = string.Join(";", names),
                    KeyStructure = keys.ToArray(),
                    Primary = primary,
                    Unique = pair.Value.StartsWith("1")
                };
            }
            // An INTEGER PRIMARY KEY is the row id itself and has no index of its own in SQLite.
            if (!hasPrimaryIndex && pkColumns.Count > 0)
            {
                pkColumns.Sort((a, b) => a.Key.CompareTo(b.Key));
                string pkName = primaryName ?? "PK_" + table;
                schema.Indexes[pkName] = new IndexImpl
                {
                    Name = pkName,
                    KeyExpression = string.Join(";", pkColumns.ConvertAll(p => p.Value.Name)),
                    KeyStructure = pkColumns.ConvertAll(p => (IVistaDBKeyColumn)new KeyColumn { RowIndex = p.Value.RowIndex }).ToArray(),
                    Primary = true,
                    Unique = true
                };
                if (pkColumns.Count == 1 && Regex.IsMatch(sql, @"\bAUTOINCREMENT\b", RegexOptions.IgnoreCase))
                    schema.Identities[pkColumns[0].Value.Name] = new IdentityImpl { SeedValue = "1", StepExpression = "1" };
            }

            ReadConstraints(schema, sql);
            ReadForeignKeys(db, schema, q, sql);
            TableMeta.Apply(db, schema);
            return schema;
        }

        // Named CHECK constraints of the CREATE TABLE text: CONSTRAINT name CHECK (expression).
        static void ReadConstraints(TableSchemaImpl schema, string sql)
        {
            foreach (Match m in Regex.Matches(sql, @"CONSTRAINT\s+(?:\[([^\]]+)\]|""([^""]+)""|(\w+))\s+CHECK\s*\(", RegexOptions.IgnoreCase))
            {
                string name = m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value;
                int start = m.Index + m.Length, depth = 1, i = start;
                for (; i < sql.Length && depth > 0; i++)
                    depth += sql[i] == '(' ? 1 : sql[i] == ')' ? -1 : 0;
                schema.Constraints[name] = new ConstraintImpl
                {
                    Name = name,
                    Expression = sql.Substring(start, Math.Max(0, i - start - 1)).Trim(),
                    Description = "",
                    AffectsInsertion = true,
                    AffectsUpdate = true
                };
            }
        }

        static void ReadForeignKeys(Database db, TableSchemaImpl schema, string q, string sql)
        {
            // Names given in the CREATE TABLE text, in order: CONSTRAINT name FOREIGN KEY.
            var names = new List<string>();
            foreach (Match m in Regex.Matches(sql, @"CONSTRAINT\s+(?:\[([^\]]+)\]|""([^""]+)""|(\w+))\s+FOREIGN\s+KEY", RegexOptions.IgnoreCase))
                names.Add(m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value);
            var byId = new SortedDictionary<int, RelationshipImpl>();
            using (var cmd = db.Command("PRAGMA foreign_key_list(" + q + ")"))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                {
                    int id = Convert.ToInt32(r["id"]);
                    RelationshipImpl rel;
                    if (!byId.TryGetValue(id, out rel))
                        byId[id] = rel = new RelationshipImpl
                        {
                            ForeignTable = schema.Name,
                            PrimaryTable = Convert.ToString(r["table"]),
                            Description = "",
                            UpdateIntegrity = Rule(Convert.ToString(r["on_update"])),
                            DeleteIntegrity = Rule(Convert.ToString(r["on_delete"]))
                        };
                    rel.ForeignKey = rel.ForeignKey == null ? Convert.ToString(r["from"]) : rel.ForeignKey + ";" + r["from"];
                }
            // SQLite lists a table's foreign keys last to first.
            var list = new List<RelationshipImpl>(byId.Values);
            list.Reverse();
            for (int i = 0; i < list.Count; i++)
            {
                list[i].Name = i < names.Count ? names[i] : "FK_" + schema.Name + "_" + list[i].PrimaryTable + (i + 1);
                schema.ForeignKeys[list[i].Name] = list[i];
            }
        }

        static VistaDBReferentialIntegrity Rule(string action)
        {
            switch (action.ToUpperInvariant())
            {
                case "CASCADE": return VistaDBReferentialIntegrity.Cascade;
                case "SET NULL": return VistaDBReferentialIntegrity.SetNull;
                case "SET DEFAULT": return VistaDBReferentialIntegrity.SetDefault;
                default: return VistaDBReferentialIntegrity.None;
            }
        }
    }

    // Assemblies, CLR procedures and CLR triggers kept in the database.
    internal sealed class ClrCollection : IVistaDBAssemblyCollection, IVistaDBClrProcedureCollection, IVistaDBClrTriggerCollection
    {
        public int Count { get { return 0; } }
        IVistaDBAssemblyInformation IVistaDBAssemblyCollection.this[string name] { get { return null; } }
        IVistaDBClrProcedureInformation IVistaDBClrProcedureCollection.this[string name] { get { return null; } }
        IVistaDBClrTriggerInformation IVistaDBClrTriggerCollection.this[string name] { get { return null; } }
        IEnumerator<IVistaDBAssemblyInformation> IEnumerable<IVistaDBAssemblyInformation>.GetEnumerator() { yield break; }
        IEnumerator<IVistaDBClrProcedureInformation> IEnumerable<IVistaDBClrProcedureInformation>.GetEnumerator() { yield break; }
        IEnumerator<IVistaDBClrTriggerInformation> IEnumerable<IVistaDBClrTriggerInformation>.GetEnumerator() { yield break; }
        IEnumerator IEnumerable.GetEnumerator() { yield break; }
    }
}
