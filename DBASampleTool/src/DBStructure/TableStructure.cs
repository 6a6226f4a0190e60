/*
 * Models one table's schema as arrays of columns, indexes, foreign keys and check constraints,
 * each item with its own Checked flag, and turns the checked items into SQL text. The nested
 * collection classes read the parent's arrays directly and count checked items, and the script
 * builders use those counts to decide where commas go. Convert builds a renamed copy by converting
 * every item, while Save and Load write and read XML child elements in matching order.
 * GenerateSqlScript writes CREATE TABLE, then either puts keys and indexes inline before optional
 * INSERT data, or inserts the data first and adds indexes, the primary key, constraints and
 * identity settings afterwards.
 */
using DBStructure.Exceptions;
using System;
using System.Text;
using System.Xml;
using System.Globalization;

namespace DBStructure {
	public class TableStructure {

		#region members

		/// <summary>
		/// Starts true in the constructor, so a new table is selected for scripting.
		/// </summary>
		private bool tableChecked;
		/// <summary>
		/// Starts false; when true, GenerateSqlScript appends INSERT statements read through a
		/// migration reader.
		/// </summary>
		private bool migrateData;

		/// <summary>
		/// Each collection wraps this instance and reads the arrays below on every access, so
		/// counts always reflect the current Checked flags.
		/// </summary>
		private ColumnCollection columnCollection;
		private IndexCollection indexCollection;
		private ForeignKeyCollection foreignKeyCollection;
		private ConstraintCollection constraintCollection;

		/// <summary>
		/// The constructor stores these arrays as given, and they may be null. Convert and the
		/// Count properties treat null as empty, but Save, Load, the checked counters and the
		/// script builders iterate them directly and expect non-null arrays.
		/// </summary>
		ColumnStructure[] columns = null;
		IndexStructure[] indexes = null;
		ForeignKeyStructure[] foreignKeys = null;
		ConstraintStructure[] constraints = null;

		/// <summary>
		/// Written only by HasPk, which sets it to the first checked primary-key index or to null.
		/// </summary>
		IndexStructure pkIdx = null;

		string tableName;
		/// <summary>
		/// Set only by the seven-argument constructor; otherwise it stays null.
		/// </summary>
		string schemaName;
		private string description;

		#endregion

		/// <summary>
		/// Stores the array references without copying them, marks the table checked and turns data
		/// migration off.
		/// </summary>
		public TableStructure(ColumnStructure[] columns, IndexStructure[] indexes, ForeignKeyStructure[] foreignKeys
			, ConstraintStructure[] constraints, string tableName, string description) {
			this.columns = columns;
			this.indexes = indexes;
			this.foreignKeys = foreignKeys;
			this.constraints = constraints;

			tableChecked = true;

			columnCollection = new ColumnCollection(this);
			indexCollection = new IndexCollection(this);
			foreignKeyCollection = new ForeignKeyCollection(this);
			constraintCollection = new ConstraintCollection(this);

			this.tableName = tableName;
			this.description = description;

			migrateData = false;
		}

		/// <summary>
		/// Runs the six-argument constructor first, then adds the schema name.
		/// </summary>
		public TableStructure(ColumnStructure[] columns, IndexStructure[] indexes, ForeignKeyStructure[] foreignKeys
			, ConstraintStructure[] constraints, string tableName, string schemaName, string description)
			: this(columns, indexes, foreignKeys, constraints, tableName, description) {

			this.schemaName = schemaName;
		}

		/// <summary>
		/// Removes a leading "dbo." and otherwise turns dots into underscores, e.g. "dbo.Orders"
		/// gives "Orders" and "sales.Orders" gives "sales_Orders". The length test makes sure the
		/// four-character Substring is in range.
		/// </summary>
		public static string ConvertTblName(string tblName) {
			if (tblName.Length > 3 && tblName.Substring(0, 4).CompareTo("dbo.") == 0)
				return tblName.Substring(4);

			return tblName.Replace('.', '_');
		}

		/// <summary>
		/// Brackets the schema and the part of the table name after its first dot, e.g. ("sales",
		/// "x.Orders") gives "[sales].[Orders]".
		/// </summary>
		public static string GetFullTableName(string schemaName, string tableName) {
			StringBuilder sb = new StringBuilder();

			sb.Append('[');
			sb.Append(schemaName);
			sb.Append("].[");
			sb.Append(GetShortTableName(tableName));
			sb.Append(']');

			return sb.ToString();
		}

		/// <summary>
		/// Keeps letters, underscores, whitespace and digits that are not in first position, and
		/// replaces every other character with '_' so the length is kept. For example, "1st-col"
		/// gives "_st_col".
		/// </summary>
		public static string ValidateObjectName(string objectName) {
			StringBuilder sb = new StringBuilder();

			bool isFirst = true;
			foreach (char c in objectName) {
				if (Char.IsLetter(c) || c == '_' || (!isFirst && Char.IsNumber(c))
					|| Char.IsWhiteSpace(c))
					sb.Append(c);
				else
					sb.Append('_');
				isFirst = false;
			}

			return sb.ToString();
		}

		/// <summary>
		/// Returns the text after the first dot, or the whole name if there is none, e.g. "a.b.c"
		/// gives "b.c".
		/// </summary>
		public static string GetShortTableName(string tblName) {
			int idx = tblName.IndexOf('.');

			return (idx < 0) ? tblName : tblName.Substring(idx + 1);
		}

		// this method is being used when migrating database from
		// one type to another (MSAccess2007->VistaDB); resulting
		// structure has automatically checked tables/columns/indexes
		public TableStructure Convert() {

			// A null array counts as zero, so the converted table always gets empty arrays instead
			// of null.
			int columnCount = columns == null ? 0 : columns.Length;
			int indexCount = indexes == null ? 0 : indexes.Length;
			int foreignKeyCount = foreignKeys == null ? 0 : foreignKeys.Length;
			int constraintCount = constraints == null ? 0 : constraints.Length;

			ColumnStructure[] cs = new ColumnStructure[columnCount];
			IndexStructure[] ix = new IndexStructure[indexCount];
			ForeignKeyStructure[] fkeys = new ForeignKeyStructure[foreignKeyCount];
			ConstraintStructure[] cons = new ConstraintStructure[constraintCount];

			int i = 0;

			for (i = 0; i < columnCount; i++)
				cs[i] = columns[i].Convert();
			for (i = 0; i < indexCount; i++)
				ix[i] = indexes[i].Convert();
			for (i = 0; i < foreignKeyCount; i++)
				fkeys[i] = foreignKeys[i].Convert();
			for (i = 0; i < constraintCount; i++)
				cons[i] = constraints[i].Convert();

			// Only the table name is converted; the schema and description carry over. The new
			// instance is checked again and has data migration off, whatever this one had.
			return new TableStructure(cs, ix, fkeys, cons, ConvertTblName(tableName), schemaName, description);
		}

		/// <summary>
		/// Writes the name and schemaName attributes, then one child element for each item in the
		/// order columns, indexes, foreign keys, constraints, and lets each item fill its own
		/// element. The table's Checked, MigrateData and Description are not written.
		/// </summary>
		public void	Save(XmlDocument xmlDoc, XmlNode xmlTable) {
			XmlNode xmlChild;

			XmlAttribute xmlAttribute = xmlDoc.CreateAttribute("name");
			xmlAttribute.Value = this.tableName;
			xmlTable.Attributes.SetNamedItem(xmlAttribute);

			xmlAttribute = xmlDoc.CreateAttribute("schemaName");
			xmlAttribute.Value = this.schemaName;
			xmlTable.Attributes.SetNamedItem(xmlAttribute);

			for (int i = 0, j = this.columns.Length; i < j; i++) {
				xmlChild = xmlDoc.CreateNode(XmlNodeType.Element, "column", "");
				columns[i].Save(xmlDoc, xmlChild);
				xmlTable.AppendChild(xmlChild);
			}

			for (int i = 0, j = this.indexes.Length; i < j; i++) {
				xmlChild = xmlDoc.CreateNode(XmlNodeType.Element, "index", "");
				indexes[i].Save(xmlDoc, xmlChild);
				xmlTable.AppendChild(xmlChild);
			}

			for (int i = 0, j = this.foreignKeys.Length; i < j; i++) {
				xmlChild = xmlDoc.CreateNode(XmlNodeType.Element, "foreignKey", "");
				foreignKeys[i].Save(xmlDoc, xmlChild);
				xmlTable.AppendChild(xmlChild);
			}

			for (int i = 0, j = this.constraints.Length; i < j; i++) {
				xmlChild = xmlDoc.CreateNode(XmlNodeType.Element, "constraint", "");
				constraints[i].Save(xmlDoc, xmlChild);
				xmlTable.AppendChild(xmlChild);
			}
		}

		/// <summary>
		/// Fills the existing items by position instead of creating new ones, so the XML must have
		/// exactly as many elements of each kind as the arrays hold. It returns false at the first
		/// count mismatch or failed item, and items loaded before that point keep their new values.
		/// The name attributes are not read.
		/// </summary>
		public bool Load(XmlNode xmlNode) {
			XmlNodeList xmlChildList = xmlNode.SelectNodes("column");
			if (xmlChildList.Count != this.columns.Length)
				return false;

			for (int i = 0, j = xmlChildList.Count; i < j; i++)
				if (false == columns[i].Load(xmlChildList[i]))
					return false;

			xmlChildList = xmlNode.SelectNodes("index");
			if (xmlChildList.Count != this.indexes.Length)
				return false;

			for (int i = 0, j = xmlChildList.Count; i < j; i++)
				if (false == indexes[i].Load(xmlChildList[i]))
					return false;

			xmlChildList = xmlNode.SelectNodes("foreignKey");
			if (xmlChildList.Count != this.foreignKeys.Length)
				return false;

			for (int i = 0, j = xmlChildList.Count; i < j; i++)
				if (false == foreignKeys[i].Load(xmlChildList[i]))
					return false;

			xmlChildList = xmlNode.SelectNodes("constraint");
			if (xmlChildList.Count != this.constraints.Length)
				return false;

			for (int i = 0, j = xmlChildList.Count; i < j; i++)
				if (false == constraints[i].Load(xmlChildList[i]))
					return false;

			return true;
		}

		/// <summary>
		/// Joins checked constraints with commas and no line breaks. A comma follows an item only
		/// when more checked items remain, e.g. with three constraints where the first two are
		/// checked and the count is 2, only the first gets a comma.
		/// </summary>
		private StringBuilder GenerateConstraintsScript(int checkedConstrCount) {
			int i = 0;
			int j = constraints.Length;
			int checkedCounter = 0;

			StringBuilder sb = new StringBuilder();

			while (i < j) {
				ConstraintStructure con = constraints[i];
				i++;

				if (!con.Checked)
					continue;

				sb.Append(con.GenerateSQLScript(true));
				checkedCounter++;

				if (i != j && checkedCounter < checkedConstrCount)
					sb.Append(',');
			}

			return sb;
		}

		/// <summary>
		/// Returns an empty builder when no checked column is an identity column. Otherwise it
		/// writes an ALTER TABLE header and one ALTER COLUMN line per checked identity column,
		/// separated by line breaks, ending in a single semicolon.
		/// </summary>
		private StringBuilder GenerateIdentityClauses() {
			StringBuilder sb = new StringBuilder();

			int checkedIdentCount = columnCollection.CheckedHasIdentity;
			if (checkedIdentCount == 0)
				return sb;

			sb.Append("ALTER");
			sb.Append(' ');
			sb.Append("TABLE");
			sb.Append(' ');
			sb.Append('[');
			sb.Append(tableName);
			sb.Append(']');
			sb.Append(Environment.NewLine);

			int checkedCounter = 0;
			int i = 0;
			int j = columns.Length;

			// Both paths through the loop advance i, so unchecked and non-identity columns are
			// skipped without stalling.
			while (i < j) {
				ColumnStructure col = columns[i];
				if (!col.Checked || !col.Identity) {
					i++;
					continue;
				}

				sb.Append("ALTER");
				sb.Append(' ');
				sb.Append("COLUMN");
				sb.Append(' ');
				sb.Append(col.GenerateSQLScript(true));
				checkedCounter++;

				if (checkedCounter < checkedIdentCount)
					sb.Append(Environment.NewLine);

				i++;
			}
			
			sb.Append(';');

			return sb;
		}

		/// <summary>
		/// Opens the source database and table, then pulls records with GetRecord until it returns
		/// null and writes one INSERT per record. The finally block closes the database even when
		/// formatting a value throws.
		/// </summary>
		private StringBuilder GenerateInsertClause(IMigrationDatabaseReader dbreader, CultureInfo cultureInfo) {
			StringBuilder sb = new StringBuilder();

			try {
				dbreader.OpenDatabase();
				IMigrationTableReader tbreader = dbreader.OpenTable(tableName);
				object[] objects = tbreader.GetRecord(this);

				// Inserting explicit values into identity columns needs IDENTITY_INSERT on in SQL
				// Server, so ON before the rows and OFF after them wrap every INSERT whenever a
				// checked identity column exists.
				if (Columns.CheckedHasIdentity > 0) {
					sb.Append("SET IDENTITY_INSERT ");
					sb.Append('[');
					sb.Append(tableName);
					sb.Append(']');
					sb.Append(' ');
					sb.Append("ON");
					sb.Append(';');
					sb.Append(Environment.NewLine);
				}

				while (objects != null) {
					sb.Append("INSERT");
					sb.Append(' ');
					sb.Append('[');
					sb.Append(tableName);
					sb.Append(']');
					sb.Append(' ');

					int i = 0;
					int j = columnCollection.Count;
					int k = columnCollection.CheckedCount;

					// A table with no checked columns cannot produce a VALUES list, so it fails
					// here on the first record.
					if (k == 0)
						throw new InvalidOperationException("Can't generate INSERT script for table with 0 columns");

					// get checked column types
					int[] columnTypes = new int[k];
					int idx = 0;

					// Types are taken from checked columns in array order, so each record must
					// hold one value per checked column, in that same order.
					foreach (ColumnStructure col in columns) {
						if (!col.Checked)
							continue;
						columnTypes[idx++] = col.Type;
					}

					idx = 0;

					// The column list is written only in identity mode, where SQL Server requires
					// it. Otherwise the values rely on position matching the created table's
					// checked columns.
					if (Columns.CheckedHasIdentity > 0) {
						sb.Append('(');
						while (i < j) {
							ColumnStructure col = columns[i];
							i++;

							if (!col.Checked)
								continue;

							sb.Append('[');
							sb.Append(col.ColumnName);
							sb.Append(']');
							idx++;
							if (idx < k)
								sb.Append(',');
						}

						sb.Append(')');
					}

					sb.Append(' ');
					sb.Append("VALUES");
					sb.Append(' ');
					sb.Append('(');

					idx = 0;

					for (int x = 0, y = objects.Length; x < y; x++) {
						var val = objects[x];

						// A null value becomes the literal NULL for any column type.
						if (val == null)
							sb.Append("NULL");
						else {
							// The formatter depends on the column's type code. Types not listed
							// here are appended through ToString unchanged.
							switch (columnTypes[idx]) {
							case (int)MigrationDataType.sqlChar:
							case (int)MigrationDataType.sqlNChar:
							case (int)MigrationDataType.sqlVarChar:
							case (int)MigrationDataType.sqlNVarChar:
							case (int)MigrationDataType.sqlText:
							case (int)MigrationDataType.sqlNText:
								val = SqlExpressions.ValidateNCharValue((string)val);
								break;
							case (int)MigrationDataType.sqlInt:
							case (int)MigrationDataType.sqlShortInt:
							case (int)MigrationDataType.sqlNumeric:
							case (int)MigrationDataType.sqlDouble:
							case (int)MigrationDataType.sqlDecimal:
								val = SqlExpressions.ValidateNumericValue(val, cultureInfo);
								break;
							case (int)MigrationDataType.sqlBoolean:
								// A boolean becomes 1 when its text is "True" (a boxed true or the
								// string); any other value becomes 0.
								val = Boolean.TrueString.Equals(val.ToString()) ? 1 : 0;
								break;
							case (int)MigrationDataType.sqlDateTime:
							case (int)MigrationDataType.sqlDBTimeStamp:
								val = SqlExpressions.ValidateDateTimeValue(val, cultureInfo);
								break;
							case (int)MigrationDataType.sqlImage:
							case (int)MigrationDataType.sqlBinary:
								val = SqlExpressions.ValidateBlobValue(val);
								break;
							// A GUID is written as character text through its string form.
							case (int)MigrationDataType.sqlGuid:
								val = SqlExpressions.ValidateNCharValue(val.ToString());
								break;
							}

							sb.Append(val.ToString());
						}

						// idx both selects the type of the next value and decides whether a comma
						// follows.
						if ((idx = idx + 1) < k)
							sb.Append(',');
					}

					sb.Append(')');
					sb.Append(';');
					sb.Append(Environment.NewLine);

					objects = tbreader.GetRecord(this);
				}

				if (Columns.CheckedHasIdentity > 0) {
					sb.Append("SET IDENTITY_INSERT ");
					sb.Append('[');
					sb.Append(tableName);
					sb.Append(']');
					sb.Append(' ');
					sb.Append("OFF");
					sb.Append(';');
					sb.Append(Environment.NewLine);
				}

			}
			finally {
				dbreader.CloseDatabase();
			}

			return sb;
		}

		/// <summary>
		/// Works like the constraint joiner, but ends every foreign key with a line break,
		/// including the last.
		/// </summary>
		private StringBuilder GenerateFKScript(int checkedFKCount) {
			int i = 0;
			int j = foreignKeys.Length;
			int checkedCounter = 0;
			StringBuilder sb = new StringBuilder();

			while (i < j) {
				ForeignKeyStructure fk = foreignKeys[i];
				i++;

				if (!fk.Checked)
					continue;

				sb.Append(fk.GenerateSQLScript(true));
				checkedCounter++;

				if (i != j && checkedCounter < checkedFKCount)
					sb.Append(',');
				sb.Append(Environment.NewLine);
			}

			return sb;
		}

		/// <summary>
		/// Builds a standalone ALTER TABLE ... ADD statement holding every checked foreign key and
		/// ending with a semicolon. GenerateSqlScript never includes foreign keys.
		/// </summary>
		internal string GenerateFKSqlScript(int checkedFkCount) {
			StringBuilder sb = new StringBuilder();

			sb.Append("ALTER");
			sb.Append(' ');
			sb.Append("TABLE");
			sb.Append(' ');
			sb.Append('[');
			sb.Append(tableName);
			sb.Append(']');
			sb.Append(Environment.NewLine);
			sb.Append("ADD");
			sb.Append(Environment.NewLine);

			sb.Append(GenerateFKScript(foreignKeyCollection.CheckedCount));

			sb.Append(';');

			return sb.ToString();
		}

		/// <summary>
		/// Without data-first mode, keys and constraints go inside CREATE TABLE, plain indexes
		/// follow, and data comes last. In data-first mode the table holds only columns, then data,
		/// indexes, the primary key, constraints and identity settings follow.
		/// </summary>
		public string GenerateSqlScript(bool insertDataBeforeTableObjects, IMigrationDatabaseReader dbReader, CultureInfo cultureInfo) {
			if (insertDataBeforeTableObjects && dbReader == null)
				throw new ArgumentNullException("Database Reader can't be null");

			StringBuilder sb = new StringBuilder();

			int i = 0;
			int j;

			sb.Append("CREATE");
			sb.Append(' ');
			sb.Append("TABLE");
			sb.Append(' ');
			sb.Append('[');
			sb.Append(tableName);
			sb.Append(']');
			sb.Append(Environment.NewLine);
			sb.Append('(');
			sb.Append(Environment.NewLine);

			i = 0;
			j = columns.Length;

			// Counts checked primary-key and unique indexes together, since both are written
			// inside CREATE TABLE in inline mode.
			int checkedUnqIdxCount = indexCollection.UniqueIdxCount;
			int checkedConstraintCount = constraintCollection.CheckedCount;
			int checkedColCount = columnCollection.CheckedCount;
			int checkedPkCount = indexCollection.CheckedPKCount;
			int checkedCounter = 0;

			while (i < j) {
				ColumnStructure col = columns[i];
				i++;

				if (!col.Checked)
					continue;

				sb.Append(col.GenerateSQLScript(true));
				checkedCounter++;

				// The last checked column also gets a comma in inline mode when keys or
				// constraints follow. For example, with three checked columns, one unique index
				// and no constraints, all three columns end in commas and the index does not.
				if (i != j && checkedCounter < checkedColCount)
					sb.Append(',');
				else if (!insertDataBeforeTableObjects && (checkedConstraintCount + checkedUnqIdxCount) > 0)
					sb.Append(',');

				sb.Append(Environment.NewLine);
			}

			// Inline mode: keys and check constraints are written inside the parentheses before
			// the table is closed.
			if (!insertDataBeforeTableObjects) {
				i = 0;
				checkedCounter = 0;
				j = indexes.Length;

				// generate PRIMARY KEY or UNIQUE indexes
				while (i < j) {
					IndexStructure idx = indexes[i];
					i++;

					if (!idx.Checked)
						continue;

					if (!idx.PrimaryKey && !idx.Unique)
						continue;

					sb.Append(idx.GenerateSQLScript(true, tableName));
					checkedCounter++;

					if (i != j && checkedCounter < checkedUnqIdxCount)
						sb.Append(',');
					else if (checkedConstraintCount > 0)
						sb.Append(',');

					sb.Append(Environment.NewLine);
				}

				// generate check constraints
				sb.Append(GenerateConstraintsScript(checkedConstraintCount));

				sb.Append(')');
				sb.Append(';');

				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);

				// generate all remaining indexes
				i = 0;
				j = indexes.Length;
				while (i < j) {
					IndexStructure idx = indexes[i];
					i++;

					if (!idx.Checked)
						continue;

					if (idx.PrimaryKey || idx.Unique)
						continue;

					sb.Append(idx.GenerateSQLScript(false, tableName));
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
				}

				// Data is inserted last here, after all indexes exist.
				if (migrateData)
					sb.Append(GenerateInsertClause(dbReader, cultureInfo));
			}
			else {
				// Data-first mode closes the table with only its columns, so rows go in before any
				// key or index exists.
				sb.Append(')');
				sb.Append(';');
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);

				if (migrateData) {
					sb.Append(GenerateInsertClause(dbReader, cultureInfo));
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
				}

				// Unique and plain indexes are added after the data; the primary key is left for
				// the ALTER TABLE below.
				foreach (IndexStructure idx in indexes) {
					if (!idx.Checked || idx.PrimaryKey)
						continue;

					sb.Append(idx.GenerateSQLScript(false, tableName));
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
				}

				// HasPk() also sets pkIdx, so it must run before pkIdx is read. If no checked
				// index is primary, pkIdx is null.
				if (HasPk() || checkedConstraintCount > 0) {
					sb.Append("ALTER");
					sb.Append(' ');
					sb.Append("TABLE");
					sb.Append(' ');
					sb.Append('[');
					sb.Append(tableName);
					sb.Append(']');
					sb.Append(Environment.NewLine);
					sb.Append("ADD");
					sb.Append(Environment.NewLine);

					i = 0;

					// A comma follows the primary key only when constraints come after it in the
					// same ADD list.
					if (pkIdx != null) {
						sb.Append(pkIdx.GenerateSQLScript(true, tableName));
						if (checkedConstraintCount > 0) {
							sb.Append(',');
							sb.Append(Environment.NewLine);
						}
					}

					sb.Append(GenerateConstraintsScript(checkedConstraintCount));

					sb.Append(';');
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
					sb.Append(Environment.NewLine);
				}

				// Identity settings are changed last, after the data and every key has been added.
				sb.Append(GenerateIdentityClauses());
			}

			return sb.ToString();
		}

		/// <summary>
		/// Resets pkIdx, then stores the first checked primary-key index and returns true. Returns
		/// false with pkIdx left null when none is found.
		/// </summary>
		private bool HasPk() {
			pkIdx = null;
			foreach (IndexStructure idx in indexes) {
				if (!idx.Checked)
					continue;

				if (idx.PrimaryKey) {
					pkIdx = idx;
					return true;
				}
			}

			return false;
		}

		public ColumnCollection Columns {
			get { return columnCollection; }
		}

		public IndexCollection Indexes {
			get { return indexCollection; }
		}

		public ForeignKeyCollection ForeignKeys {
			get { return foreignKeyCollection; }
		}

		public ConstraintCollection Constraints {
			get { return constraintCollection; }
		}

		public bool Checked {
			get { return this.tableChecked; }
			set { this.tableChecked = value; }
		}

		public string TableName {
			get { return tableName; }
		}

		public string SchemaName {
			get { return schemaName; }
		}

		/// <summary>
		/// With no schema the result is just "[tableName]".
		/// </summary>
		public string FullSQLName {
			get {
				StringBuilder fullName = new StringBuilder();

				if (!String.IsNullOrEmpty(schemaName)) {
					fullName.Append('[');
					fullName.Append(schemaName);
					fullName.Append("].[");
					// Drops schemaName plus one separator character from the start of tableName, e.g.
					// "sales.Orders" with schema "sales" gives "[sales].[Orders]". A name converted
					// from "dbo.Orders" is "Orders", which has no schema to drop.
					fullName.Append(tableName.StartsWith(schemaName + ".") || tableName.StartsWith(schemaName + "_")
						? tableName.Substring(schemaName.Length + 1) : tableName);
				}
				else {
					fullName.Append('[');
					fullName.Append(tableName);
				}

				fullName.Append(']');

				return fullName.ToString();
			}
		}

		public bool MigrateData {
			get { return migrateData; }
			set { this.migrateData = value; }
		}

		public string Description {
			get { return description; }
			set { description = value; }
		}

		/// <summary>
		/// Read-only view over the parent's column array. Checked counts are recomputed by a full
		/// scan on every read.
		/// </summary>
		public class ColumnCollection {

			private TableStructure parent;

			public ColumnCollection(TableStructure parent) {
				this.parent = parent;
			}

			public ColumnStructure this[int i] {
				get { return parent.columns[i]; }
			}

			public int Count {
				get {
					return (this.parent.columns == null) ? 0 : this.parent.columns.Length;
				}
			}

			public int CheckedCount {
				get {
					int result = 0;

					foreach (ColumnStructure col in parent.columns)
						if (col.Checked)
							result++;

					return result;
				}
			}

			/// <summary>
			/// GenerateIdentityClauses and GenerateInsertClause use this count to decide whether
			/// identity handling is needed.
			/// </summary>
			public int CheckedHasIdentity {
				get {
					int result = 0;

					foreach (ColumnStructure col in parent.columns)
						if (col.Checked && col.Identity)
							result++;

					return result;
				}
			}
		}

		public class IndexCollection {

			private TableStructure parent;

			public IndexCollection(TableStructure parent) {
				this.parent = parent;
			}

			public IndexStructure this[int i] {
				get { return parent.indexes[i]; }
			}

			public int Count {
				get {
					return (this.parent.indexes == null) ? 0 : this.parent.indexes.Length;
				}
			}

			/// <summary>
			/// Includes primary keys as well as unique indexes.
			/// </summary>
			public int UniqueIdxCount {
				get {
					int result = 0;

					foreach (IndexStructure ix in parent.indexes) {
						if (!ix.Checked)
							continue;

						if (ix.PrimaryKey || ix.Unique)
							result++;
					}

					return result;
				}
			}

			/// <summary>
			/// Counts indexes flagged as foreign-key constraints whether or not they are checked.
			/// </summary>
			public int FKConstraintsCount {
				get {
					int result = 0;

					foreach (IndexStructure ix in parent.indexes) {
						if (ix.FKConstraint)
							result++;
					}

					return result;
				}
			}

			public int CheckedPKCount {
				get {
					int result = 0;

					foreach (IndexStructure ix in parent.indexes) {
						if (!ix.Checked)
							continue;

						if (ix.PrimaryKey)
							result++;
					}

					return result;
				}
			}
		}

		/// <summary>
		/// Read-only view over the parent's foreign key array; CheckedCount drives comma placement
		/// in GenerateFKScript.
		/// </summary>
		public class ForeignKeyCollection {

			private TableStructure parent;

			public ForeignKeyCollection(TableStructure parent) {
				this.parent = parent;
			}

			public ForeignKeyStructure this[int i] {
				get { return parent.foreignKeys[i]; }
			}

			public int Count {
				get {
					return (this.parent.foreignKeys == null) ? 0 : this.parent.foreignKeys.Length;
				}
			}

			public int CheckedCount {
				get {
					int result = 0;

					foreach (ForeignKeyStructure fkey in parent.foreignKeys)
						if (fkey.Checked)
							result++;

					return result;
				}
			}
		}

		/// <summary>
		/// Read-only view over the parent's constraint array; CheckedCount drives comma placement
		/// in the constraint joiner.
		/// </summary>
		public class ConstraintCollection {

			private TableStructure parent;

			public ConstraintCollection(TableStructure parent) {
				this.parent = parent;
			}

			public ConstraintStructure this[int i] {
				get { return parent.constraints[i]; }
			}

			public int Count {
				get {
					return (this.parent.constraints == null) ? 0 : this.parent.constraints.Length;
				}
			}

			public int CheckedCount {
				get {
					int result = 0;

					foreach (ConstraintStructure ck in parent.constraints)
						if (ck.Checked)
							result++;

					return result;
				}
			}
		}
	}
}
