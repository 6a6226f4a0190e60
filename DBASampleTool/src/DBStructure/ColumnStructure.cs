/*
 * Describes one table column for conversion into VistaDB, keeping its properties and an integer
 * type code. Each public constructor copies the shared properties through the private constructor,
 * then derives the type code from its own source: a SQL Server or MySQL type name looked up in a
 * static table, an OleDbType mapped by a switch, a VistaDBType value used as an index into an
 * array, or a code passed in directly. The static tables are filled once from the case-insensitive
 * VistaDB4TypeMap. Convert copies a column and widens unsized string and binary types, Save and
 * Load keep the checked flag and type code in XML attributes, and GenerateSQLScript emits a column
 * definition.
 */
using System;
using System.Xml;
using System.Text;
using System.Collections;
using System.Data.OleDb;

namespace DBStructure
{
	/// <summary>
	/// columnChecked starts true on every constructor path. It drops to false only when a SQL
	/// Server or MySQL type name is missing from its table, or when it is set through Checked or
	/// Load.
	/// </summary>
	public class ColumnStructure
	{
		#region Private members
		string columnName;
		string caption;
		int type;
		int width;
		bool identity;
		/// <summary>
		/// seedExpr and stepExpr are inserted verbatim into the IDENTITY (seed, step) text.
		/// </summary>
		string seedExpr;
		string stepExpr;
		string defaultValue;
		bool useDefaultInUpdate;
		bool allowNull;
		string description;
		/// <summary>
		/// Only the constructor that takes an int type code sets this field.
		/// </summary>
		string defValDescription;
		int codePage;
		bool readOnly;
		bool compressed;
		bool encrypted;
		bool hidden;
		bool columnChecked = false;
		#endregion
		
		/// <summary>
		/// Maps type names to integer codes without regard to case. Hashing and key comparison both
		/// uppercase the key, so "varchar", "VarChar" and "VARCHAR" find the same entry. Keys must
		/// be strings, because any other key type throws InvalidCastException.
		/// </summary>
		private class VistaDB4TypeMap : Hashtable
		{
			internal VistaDB4TypeMap() : base(32)
			{
				this.Add("Char", 1);
				this.Add("NChar", 2);
				this.Add("VarChar", 3);
				this.Add("NVarChar", 4);
				this.Add("Text", 5);
				this.Add("NText", 6);
				this.Add("TinyInt", 8);
				this.Add("SmallInt", 9);
				this.Add("Int", 10);
				this.Add("BigInt", 11);
				this.Add("Real", 12);
				this.Add("Float", 13);
				this.Add("Decimal", 14);
				this.Add("Money", 15);
				this.Add("SmallMoney", 16);
				this.Add("Bit", 17);
				this.Add("DateTime", 19);
				this.Add("SmallDateTime", 23);
				this.Add("Image", 20);
				this.Add("VarBinary", 21);
				this.Add("UniqueIdentifier", 22);
				this.Add("Timestamp", 24);
				this.Add("Unknown", 31);
			}

			/// <summary>
			/// The name is uppercased before the base lookup, and that lookup in turn uses the
			/// overridden GetHash and KeyEquals.
			/// </summary>
			public override bool ContainsKey(object key)
			{
				return base.ContainsKey(((string)key).ToUpper());
			}

			protected override int GetHash(object key)
			{
				return base.GetHash(((string)key).ToUpper());
			}

			protected override bool KeyEquals(object item, object key)
			{
				return base.KeyEquals(((string)item).ToUpper(), ((string)key).ToUpper());
			}

			internal int this [string name]
			{
				get 
				{ 
					// A name missing from the map yields the Unknown code, 31, rather than
					// throwing. For example, this["nvarchar"] gives 4 and this["xyz"] gives 31.
					// The fallback re-enters this indexer with "unknown", which is present, so the
					// recursion stops there.
					return this.Contains(name) ? (int)base[name] : vdbTypes["unknown"];
				}	
			}
		}

		#region Type conversion
		#region SQL2000
		/// <summary>
		/// Keys are uppercase SQL Server type names. The constructor uppercases its input to match,
		/// because this plain Hashtable compares keys exactly.
		/// </summary>
		static Hashtable SqlToVistaDBTypeConverter;
		/// <summary>
		/// Static field initializers run before the static constructor body, so vdbTypes is already
		/// filled when the converter tables read from it.
		/// </summary>
		static ColumnStructure.VistaDB4TypeMap vdbTypes = new VistaDB4TypeMap();
		#endregion

		#region OLEDB
		/// <summary>
		/// Only BSTR and WChar look at fixedLen and isBlob, and isBlob takes precedence. WChar with
		/// isBlob true gives 6 (NText) whatever fixedLen is, with only fixedLen true gives 2
		/// (NChar), and with neither gives 4 (NVarChar). OleDbType values that are not listed fall
		/// to Unknown (31).
		/// </summary>
		private static int VistaTypeFromOleDBType(OleDbType oleDbTypeName, bool fixedLen, bool isBlob)
		{
			switch (oleDbTypeName)
			{
				case OleDbType.Char:
					return 1;
				case OleDbType.BSTR:
				case OleDbType.WChar:
					return isBlob ? 6 : fixedLen ? 2 : 4;
				case OleDbType.VarChar:
					return  3;
				case OleDbType.VarWChar:
					return  4;
				case OleDbType.LongVarChar:
					return  5;
				case OleDbType.LongVarWChar:
					return  6;
				case OleDbType.TinyInt:
				case OleDbType.UnsignedTinyInt:
					return  8;
				case OleDbType.SmallInt:
					return 9;
				case OleDbType.Integer:
				case OleDbType.Error:
				case OleDbType.UnsignedSmallInt:
					return 10;
				case OleDbType.UnsignedInt:
				case OleDbType.BigInt:
				case OleDbType.UnsignedBigInt:
					return 11;
				case OleDbType.Single:
					return 12;
				case OleDbType.Double:
					return 13;
				case OleDbType.Decimal:
				case OleDbType.Numeric:
				case OleDbType.VarNumeric:
					return 14;
				case OleDbType.Currency:
					return 15;
				case OleDbType.Boolean:
					return 17;
				// Date and DBDate become SmallDateTime (23). Filetime, DBTime and DBTimeStamp
				// become DateTime (19).
				case OleDbType.Date:
				case OleDbType.DBDate:
					return 23;
				case OleDbType.Filetime:
				case OleDbType.DBTime:
				case OleDbType.DBTimeStamp:
					return  19;
				// Fixed Binary maps to Image (20), while VarBinary and LongVarBinary map to
				// VarBinary (21).
				case OleDbType.Binary:
					return  20;
				case OleDbType.VarBinary:
				case OleDbType.LongVarBinary:
					return 21;
				case OleDbType.Guid:
					return 22;
				default:
					return vdbTypes["unknown"];
			}
		}

		#endregion

		#region MYSQL

		/// <summary>
		/// Keys are uppercase MySQL type names and are read the same way as the SQL Server table.
		/// </summary>
		static Hashtable mySql5ToVistaDBTypeConverter;

		#endregion

		/// <summary>
		/// Each value is read from vdbTypes rather than written as a literal, so both tables follow
		/// the codes in VistaDB4TypeMap. Hashtable.Add throws on a repeated key, so adding a name
		/// that is already present would make type initialization fail.
		/// </summary>
		static ColumnStructure()
		{
			SqlToVistaDBTypeConverter = new Hashtable(20);
			SqlToVistaDBTypeConverter.Add("CHAR", vdbTypes["char"]);
			SqlToVistaDBTypeConverter.Add("NCHAR", vdbTypes["nchar"]);
			SqlToVistaDBTypeConverter.Add("VARCHAR", vdbTypes["varchar"]);
			SqlToVistaDBTypeConverter.Add("NVARCHAR", vdbTypes["nvarchar"]);
			SqlToVistaDBTypeConverter.Add("TEXT", vdbTypes["text"]);
			// XML is stored as NText, NUMERIC as Decimal, and BINARY as VarBinary.
			SqlToVistaDBTypeConverter.Add("XML", vdbTypes["ntext"]);
			SqlToVistaDBTypeConverter.Add("NTEXT", vdbTypes["ntext"]);
			SqlToVistaDBTypeConverter.Add("TINYINT", vdbTypes["tinyint"]);
			SqlToVistaDBTypeConverter.Add("SMALLINT", vdbTypes["smallint"]);
			SqlToVistaDBTypeConverter.Add("INT", vdbTypes["int"]);
			SqlToVistaDBTypeConverter.Add("BIGINT", vdbTypes["bigint"]);
			SqlToVistaDBTypeConverter.Add("REAL", vdbTypes["real"]);
			SqlToVistaDBTypeConverter.Add("FLOAT", vdbTypes["float"]);
			SqlToVistaDBTypeConverter.Add("NUMERIC", vdbTypes["decimal"]);
			SqlToVistaDBTypeConverter.Add("DECIMAL", vdbTypes["decimal"]);
			SqlToVistaDBTypeConverter.Add("MONEY", vdbTypes["money"]);
			SqlToVistaDBTypeConverter.Add("SMALLMONEY", vdbTypes["smallmoney"]);
			SqlToVistaDBTypeConverter.Add("BIT", vdbTypes["bit"]);
			SqlToVistaDBTypeConverter.Add("DATETIME", vdbTypes["datetime"]);
			SqlToVistaDBTypeConverter.Add("IMAGE", vdbTypes["image"]);
			SqlToVistaDBTypeConverter.Add("VARBINARY", vdbTypes["varbinary"]);
			SqlToVistaDBTypeConverter.Add("BINARY", vdbTypes["varbinary"]);
			SqlToVistaDBTypeConverter.Add("UNIQUEIDENTIFIER", vdbTypes["uniqueidentifier"]);
			SqlToVistaDBTypeConverter.Add("SMALLDATETIME", vdbTypes["smalldatetime"]);
			SqlToVistaDBTypeConverter.Add("TIMESTAMP", vdbTypes["timestamp"]);
			
			// MySQL 4.1 and 5.0
			mySql5ToVistaDBTypeConverter = new Hashtable(30);

			mySql5ToVistaDBTypeConverter.Add("CHAR", vdbTypes["char"]);
			mySql5ToVistaDBTypeConverter.Add("VARCHAR", vdbTypes["varchar"]);
			mySql5ToVistaDBTypeConverter.Add("NVARCHAR", vdbTypes["nvarchar"]);
			mySql5ToVistaDBTypeConverter.Add("XML", vdbTypes["ntext"]);
			mySql5ToVistaDBTypeConverter.Add("NTEXT", vdbTypes["ntext"]);
			mySql5ToVistaDBTypeConverter.Add("TINYINT", vdbTypes["tinyint"]);
			mySql5ToVistaDBTypeConverter.Add("SMALLINT", vdbTypes["smallint"]);
			mySql5ToVistaDBTypeConverter.Add("INT", vdbTypes["int"]);
			// YEAR and MEDIUMINT become Int (10), and SERIAL becomes BigInt (11).
			mySql5ToVistaDBTypeConverter.Add("YEAR", vdbTypes["int"]);
			mySql5ToVistaDBTypeConverter.Add("MEDIUMINT", vdbTypes["int"]);
			mySql5ToVistaDBTypeConverter.Add("SERIAL", vdbTypes["bigint"]);
			mySql5ToVistaDBTypeConverter.Add("BIGINT", vdbTypes["bigint"]);
			mySql5ToVistaDBTypeConverter.Add("REAL", vdbTypes["real"]);
			mySql5ToVistaDBTypeConverter.Add("FLOAT", vdbTypes["float"]);
			mySql5ToVistaDBTypeConverter.Add("NUMERIC", vdbTypes["decimal"]);
			mySql5ToVistaDBTypeConverter.Add("DECIMAL", vdbTypes["decimal"]);
			mySql5ToVistaDBTypeConverter.Add("DEC", vdbTypes["decimal"]);
			mySql5ToVistaDBTypeConverter.Add("MONEY", vdbTypes["money"]);
			mySql5ToVistaDBTypeConverter.Add("SMALLMONEY", vdbTypes["smallmoney"]);
			mySql5ToVistaDBTypeConverter.Add("BIT", vdbTypes["bit"]);
			mySql5ToVistaDBTypeConverter.Add("DATETIME", vdbTypes["datetime"]);
			mySql5ToVistaDBTypeConverter.Add("BLOB", vdbTypes["image"]);
			mySql5ToVistaDBTypeConverter.Add("TINYBLOB", vdbTypes["image"]);
			mySql5ToVistaDBTypeConverter.Add("MEDIUMBLOB", vdbTypes["image"]);
			mySql5ToVistaDBTypeConverter.Add("LONGBLOB", vdbTypes["image"]);
			mySql5ToVistaDBTypeConverter.Add("TEXT", vdbTypes["text"]);
			mySql5ToVistaDBTypeConverter.Add("TINYTEXT", vdbTypes["text"]);
			mySql5ToVistaDBTypeConverter.Add("MEDIUMTEXT", vdbTypes["text"]);
			mySql5ToVistaDBTypeConverter.Add("LONGTEXT", vdbTypes["text"]);
			mySql5ToVistaDBTypeConverter.Add("VARBINARY", vdbTypes["varbinary"]);
			mySql5ToVistaDBTypeConverter.Add("BINARY", vdbTypes["varbinary"]);
			mySql5ToVistaDBTypeConverter.Add("UNIQUEIDENTIFIER", vdbTypes["uniqueidentifier"]);
			mySql5ToVistaDBTypeConverter.Add("SMALLDATETIME", vdbTypes["smalldatetime"]);
			// MySQL TIMESTAMP maps to DateTime (19), while the SQL Server table maps TIMESTAMP to
			// the Timestamp code (24).
			mySql5ToVistaDBTypeConverter.Add("TIMESTAMP", vdbTypes["datetime"]);
			mySql5ToVistaDBTypeConverter.Add("ENUM", vdbTypes["varchar"]);
			// SET maps explicitly to Unknown, so unlike a name that is absent from the table, it
			// leaves the column checked.
			mySql5ToVistaDBTypeConverter.Add("SET", vdbTypes["unknown"]);
		}

		#endregion

		/// <summary>
		/// Indexed by the numeric value of the VistaDBType passed to the VDB4 constructor, and each
		/// entry is a VistaDB4TypeMap code. For example, index 1 yields 23 (SmallDateTime) and
		/// index 11 yields 3 (VarChar).
		/// </summary>
		private static int[] vista20TypeMap = new int[] {1, 23, 19, 17, 5, 20, 20, 15, 10, 11, 13, 3, 22 };

		#region Constructors

		/// <summary>
		/// Every public constructor goes through here. It copies everything except type and
		/// defValDescription and marks the column checked. type stays 0 until the calling
		/// constructor assigns it.
		/// </summary>
		ColumnStructure(string columnName, string caption, 
			int width, int codePage, bool identity, string stepExpr, string seedExpr, 
			string defaultValue, bool useDefInUpdate, bool allowNull, string description,
			bool readOnly, bool compressed, bool encrypted, bool hidden)
		{
			this.columnName = columnName;
			this.codePage = codePage;
			this.caption = caption;
            this.width = width;
			this.identity = identity;
			this.stepExpr = stepExpr;
			this.defaultValue = defaultValue;
			this.useDefaultInUpdate = useDefInUpdate;
			this.allowNull = allowNull;
			this.description = description;
			this.readOnly = readOnly;
			this.compressed = compressed;
			this.encrypted = encrypted;
			this.hidden = hidden;
			this.seedExpr = seedExpr;
			columnChecked = true;
		}

		// VDB4
		public ColumnStructure(string columnName, string caption, VistaDB.VistaDBType type, 
			int width, int codePage, bool identity, string stepExpr, 
			string defaultValue, bool useDefaultInUpdate, bool allowNull, string description,
			bool readOnly, bool compressed, bool encrypted, bool hidden) : 
			this(columnName, caption,  width, codePage, identity, stepExpr, "1", defaultValue,
			useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden)
		{
			// The source gives no identity seed, so an identity starts at 1.
			// The enum value is used directly as an array index. A value outside 0..12 throws
			// IndexOutOfRangeException.
			this.type = vista20TypeMap[(int)type];
		}

		/// <summary>
		/// Stores an already mapped type code as given, without checking it. Convert builds its
		/// copy with this overload.
		/// </summary>
		public ColumnStructure(string columnName, string caption, 
			int type,  int width, int codePage, bool identity, string seedExpr, string stepExpr, 
			string defaultValue, string defValueDescription,	bool useDefaultInUpdate, bool allowNull, 
			string description, bool readOnly, bool compressed, bool encrypted, bool hidden) : 
			this(columnName, caption,  width, codePage, identity, stepExpr, seedExpr, defaultValue,
			useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden)
		{
			this.type = type;
            defValDescription = defValueDescription;
		}

		public ColumnStructure(string columnName, string caption, 
			string sqlType,  int width, int codePage, bool identity, string seedExpr, string stepExpr, 
			string defaultValue, bool useDefaultInUpdate, bool allowNull, string description,
			bool readOnly, bool compressed, bool encrypted, bool hidden) : 
			this(columnName, caption,  width, codePage, identity, stepExpr, seedExpr, defaultValue,
			useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden)
		{
			// Uppercasing lets "nvarchar" match the NVARCHAR key, and a null sqlType throws
			// NullReferenceException here. An unmapped name such as "sql_variant" gets Unknown
			// (31) and leaves the column unchecked.
			object type = SqlToVistaDBTypeConverter[sqlType.ToUpper()];
			if(type == null) 
			{
				this.type = vdbTypes["unknown"];
				columnChecked = false;
			}
			else
				this.type = (int)type;
		}

		public ColumnStructure(string columnName, string caption, 
			 OleDbType oledbType, bool fixedLength, bool isBLOB, int width, int codePage, bool identity, string seedExpr, string stepExpr, 
			string defaultValue, bool useDefaultInUpdate, bool allowNull, string description,
			bool readOnly, bool compressed, bool encrypted, bool hidden) : 
			this(columnName, caption,  width, codePage, identity, stepExpr, seedExpr, defaultValue,
			useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden)
		{
			// The column stays checked even when the mapping falls back to Unknown.
			this.type = VistaTypeFromOleDBType(oledbType, fixedLength, isBLOB);
		}

		public ColumnStructure(string columnName, string caption, 
			 string mySQLStringType, 
			bool fixedLength, bool isBLOB, 
		 	int width, int codePage, bool identity, string seedExpr, string stepExpr, 
			string defaultValue, bool useDefaultInUpdate, bool allowNull, string description,
			bool readOnly, bool compressed, bool encrypted, bool hidden) : 
			this(columnName, caption,  width, codePage, identity, stepExpr, seedExpr, defaultValue,
			useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden)
		{
			// For example, "mediumtext" becomes Text (5), while "geometry" is not in the table, so
			// it gets Unknown and unchecks the column.
			object type = mySql5ToVistaDBTypeConverter[mySQLStringType.ToUpper()];

			if(type == null)
			{
				this.type = vdbTypes["unknown"];
				columnChecked = false;
			}
			else
				this.type = (int)type;
		}		

		#endregion

		/// <summary>
		/// True only for codes 1 to 4 (Char, NChar, VarChar, NVarChar). These are the types whose
		/// width Save and Load keep in maxLength.
		/// </summary>
		private bool IsRestrictedLength
		{
			get
			{ 
				return (type == vdbTypes["Char"] || type == vdbTypes["NChar"] || 
							type == vdbTypes["VarChar"] || type == vdbTypes["NVarChar"]); 
			}
		}

		#region Convert methods
		#region Convert To VistaDB3
		public ColumnStructure Convert()
		{
			int nType = type;

			// for Char, VarChar, NChar, NVarChar and VarBinary - map columns without a width to text, ntext and image
			if(width <= 0)
			{
				// For example, a VarChar of width 0 becomes Text (5) and a VarBinary of width -1
				// becomes Image (20). Any column with a positive width, and any other type, keeps
				// its code.
				if(type == vdbTypes["Char"] || type == vdbTypes["VarChar"])
					nType = vdbTypes["Text"];
				if(type == vdbTypes["NChar"] || type == vdbTypes["NVarChar"])
					nType = vdbTypes["NText"];
				if(type == vdbTypes["VarBinary"])
					nType = vdbTypes["Image"];
			}

			// The int-type constructor resets columnChecked to true and receives null for the
			// default-value description. The checked flag is therefore copied back afterwards, and
			// defValDescription is not carried over.
			ColumnStructure structure = new ColumnStructure(columnName, caption, nType, width, codePage, identity, seedExpr, stepExpr, defaultValue, null,
				useDefaultInUpdate, allowNull, description, readOnly, compressed, encrypted, hidden);
				structure.columnChecked = columnChecked;
			return structure;
		}
		#endregion

		#endregion

		#region Save/Load methods
		/// <summary>
		/// SetNamedItem replaces an attribute of the same name, so saving twice onto one node still
		/// leaves a single name, checked, dataType and maxLength attribute.
		/// </summary>
		public void Save(XmlDocument xmlDoc, XmlNode xmlNode)
		{
			XmlAttribute columnAttr;
			columnAttr = xmlDoc.CreateAttribute("name");		
			columnAttr.Value = columnName;
			xmlNode.Attributes.SetNamedItem(columnAttr);

			columnAttr = xmlDoc.CreateAttribute("checked");
			columnAttr.Value = columnChecked.ToString();
			xmlNode.Attributes.SetNamedItem(columnAttr);

			columnAttr = xmlDoc.CreateAttribute("dataType");
			columnAttr.Value = type.ToString();
			xmlNode.Attributes.SetNamedItem(columnAttr);
			
			if(IsRestrictedLength) 
			{
				columnAttr = xmlDoc.CreateAttribute("maxLength");
				columnAttr.Value = width.ToString();
				xmlNode.Attributes.SetNamedItem(columnAttr);
			}
		}

		public bool Load(XmlNode xmlNode)
		{			
			// Only checked, type and possibly width are restored, and the name attribute is not
			// read back. A missing checked or dataType attribute throws NullReferenceException,
			// and text that cannot be parsed throws FormatException.
			columnChecked = bool.Parse(xmlNode.Attributes["checked"].Value);
			type = int.Parse(xmlNode.Attributes["dataType"].Value);
			// type must be assigned first because IsRestrictedLength reads it. A node without
			// maxLength leaves the current width unchanged.
			if(IsRestrictedLength)
			{
				XmlAttribute lenAttribute = xmlNode.Attributes["maxLength"];
				if(lenAttribute != null) 
					width = int.Parse(lenAttribute.Value);
			}
			return true;
		}
		#endregion

		#region Creation scripts generation

		/// <summary>
		/// Builds one column definition in this order: bracketed name, type name, width, NOT NULL,
		/// READ ONLY, ENCRYPTED, DEFAULT, IDENTITY. For example, a NOT NULL column named a]b with
		/// code 3 and width 20 gives "[a]]b] ", then the type name, then " (20) NOT NULL".
		/// </summary>
		public string GenerateSQLScript(bool useInAlterClause)
		{
			StringBuilder sb = new StringBuilder();

			sb.Append('[');
			// Closing brackets are doubled so the whole name stays one bracketed identifier, and a
			// null name gives [].
			sb.Append((columnName ?? string.Empty).Replace("]", "]]"));
			sb.Append(']');
			sb.Append(' ');
			// Enum.GetName returns null for a code that has no VistaDBType member, and ToUpper
			// then throws NullReferenceException.
			sb.Append(Enum.GetName(typeof(VistaDB.VistaDBType), type).ToUpper());
			// Only codes below Text (5), which are the four string types, get a width in
			// parentheses.
			if(type < vdbTypes["Text"])
			{
				sb.Append(' ');
				sb.Append('(');
				sb.Append(width);
				sb.Append(')');
			}
			if (!allowNull)
			{
				sb.Append(' ');
				sb.Append("NOT NULL");
			}
			if (readOnly)
			{
				sb.Append(' ');
				sb.Append("READ ONLY");
			}
			if (encrypted)
			{
				sb.Append(' ');
				sb.Append("ENCRYPTED");
			}
			// A null or empty default adds nothing to the definition.
			if (defaultValue != null && defaultValue != string.Empty)
			{
				sb.Append(' ');
				sb.Append("DEFAULT");
				sb.Append(' ');
				sb.Append(SqlExpressions.ValidateNCharValue(defaultValue));
			}
			// IDENTITY is written only when useInAlterClause is true, with the seed and step
			// inserted as given. For example, seed "1" and step "1" give "IDENTITY (1, 1)".
			if (useInAlterClause && identity)
			{
				sb.Append(' ');
				sb.Append("IDENTITY");
				sb.Append(' ');
				sb.Append('(');
				sb.Append(seedExpr);
				sb.Append(',');
				sb.Append(' ');
				sb.Append(stepExpr);
				sb.Append(')');
			}
			return sb.ToString();
		}

		#endregion

		#region Public accessors

		public string ColumnName
		{
			get { return columnName; }
			set { columnName = value; }
		}
		public string Caption { get { return caption; } }
		/// <summary>
		/// Setting Type or Width skips all mapping and checks. A new Type changes whether Save
		/// writes maxLength and whether GenerateSQLScript adds a width.
		/// </summary>
		public int Type
		{
			get { return type; }
			set { type = value; }
		}
		public int Width
		{
			get { return width; }
			set { width = value; }
		}
		public bool Identity{get {return identity;}}
		public string IncrementStep{get {return stepExpr;}}
		public string DefaultValue{get {return defaultValue;}}
		public bool UseDefaultInUpdate{get {return useDefaultInUpdate;}}
		public bool AllowNull{get {return allowNull;}}
		public string Description{get {return description;}}
		public bool ReadOnly{get {return readOnly;}}
		public bool Compressed{get {return compressed;} }
		public bool Encrypted{get {return encrypted;} }
		public bool Hidden{get {return hidden;}}
		public string SeedExpr {get {return seedExpr;}}
		public bool Checked 
		{
			get {return columnChecked;} 
			set {columnChecked = value;}
		}
		public int CodePage {get {return codePage;}}
		#endregion
	}
}
