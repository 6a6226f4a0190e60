/*
 * Holds an index's name, key expressions and flags. It renders the index either as a standalone
 * CREATE INDEX statement or as a PRIMARY KEY or UNIQUE constraint inside CREATE TABLE. Save and
 * Load keep the checked flag in XML, and Convert makes a copy with a validated name.
 */
using System;
using System.Xml;
using System.Text;

namespace DBStructure
{
	#region IndexStructure
	public class IndexStructure
	{
		#region Private members
		// index properties
		string indexName;
		string expression;
		/// <summary>
		/// Scripts use this expression, not expression.
		/// </summary>
		string sqlCompatibleKeyExpr;
		bool unique;
		bool primaryKey;
		bool descending;
		bool fts;
		bool indexChecked;
		bool fkConstraint;		
		#endregion
		#region Constructors

		/// <summary>
		/// Starts checked and not marked as a foreign-key index. sqlCompatibleKeyExpr stays null,
		/// so a script from an index built this way has empty key parentheses.
		/// </summary>
		internal IndexStructure(string indexName, string expression, 
			bool unique, bool primaryKey, bool descending, bool fts) 
		{
			this.indexName = indexName;
			this.expression= expression;
			this.unique = unique;
			this.primaryKey = primaryKey;
			this.descending = descending;
			this.fts = fts;
			indexChecked = true;
			fkConstraint = false;
		}

		internal IndexStructure(string indexName, string expression, string sqlCompatibleExpr,
			bool unique, bool primaryKey, bool descending, bool fts, bool fkConstraint) 
			: this(indexName, expression, unique, primaryKey, descending, fts)
		{
			this.sqlCompatibleKeyExpr = sqlCompatibleExpr;
			this.fkConstraint = fkConstraint;
		}

		#endregion

		#region Convert members
		#region Convert to Sql8
		public IndexStructure Convert()
		{
			// Every field except the name is copied unchanged. The copy starts checked whatever
			// this index's Checked value is.
			return new IndexStructure(TableStructure.ValidateObjectName(indexName),
									this.expression, sqlCompatibleKeyExpr, unique, primaryKey, descending, fts, fkConstraint);
		}
		#endregion
		#endregion
		#region Save/Load members
		public void Save(XmlDocument xmlDoc, XmlNode xmlNode)
		{
			XmlAttribute xmlAttr;
			xmlAttr = xmlDoc.CreateAttribute("name");
			xmlAttr.Value = indexName;
			xmlNode.Attributes.SetNamedItem(xmlAttr);
			xmlAttr = xmlDoc.CreateAttribute("checked");
			xmlAttr.Value = indexChecked.ToString();
			xmlNode.Attributes.SetNamedItem(xmlAttr);
		}

		public bool Load(XmlNode xmlNode)
		{
			// Only the checked flag is restored. A missing attribute throws
			// NullReferenceException.
			indexChecked = bool.Parse(xmlNode.Attributes["checked"].Value);
			return true;
		}
		#endregion

		#region Creation sql script generation members

		#region Sql2000
		/// <summary>
		/// useInCreateTable picks the form. False gives, for example, CREATE UNIQUE INDEX [IX_Name]
		/// ON [Cust] (Name); with a trailing semicolon. True gives CONSTRAINT [IX_Name] UNIQUE
		/// (Name) with none.
		/// </summary>
		public string GenerateSQLScript(bool useInCreateTable, string tblName)
		{
			StringBuilder sb = new StringBuilder();
			if(!useInCreateTable) 
			{
				sb.Append("CREATE");
				sb.Append(' ');
				if (unique)
				{
					sb.Append("UNIQUE");
					sb.Append(' ');
				}
				if (fts)
				{
					sb.Append("FULLTEXT");
					sb.Append(' ');
				}
				sb.Append("INDEX");
				sb.Append(' ');
				sb.Append('[');
				sb.Append((indexName ?? string.Empty).Replace("]", "]]"));
				sb.Append(']');
				sb.Append(' ');
				sb.Append("ON");
				sb.Append(' ');
				sb.Append('[');
				sb.Append((tblName ?? string.Empty).Replace("]", "]]"));
				sb.Append(']');
				sb.Append(' ');
				sb.Append('(');
				sb.Append(sqlCompatibleKeyExpr);
				sb.Append(')');
				sb.Append(';');
			}
			else
			{
				sb.Append("CONSTRAINT");
				sb.Append(' ');
				sb.Append('[');
				sb.Append((indexName ?? string.Empty).Replace("]", "]]"));
				sb.Append(']');
				sb.Append(' ');
				// PRIMARY KEY wins when both flags are set. An index that is neither throws
				// ArgumentException, since only these two kinds are written inside CREATE TABLE.
				if (primaryKey)
					sb.Append("PRIMARY KEY");
				else if (Unique)
					sb.Append("UNIQUE");
				else
					throw new ArgumentException("Can't generate SQL script for non unique and non PK index in CREATE TABLE clause");
				sb.Append(' ');
				sb.Append('(');
				sb.Append(sqlCompatibleKeyExpr);
				sb.Append(')');
			}
			return sb.ToString();
		}
		#endregion

		#endregion

		#region Public members
		public string IndexName{get {return indexName;}}
		public string Expression{get{return expression;}}
		public bool Unique{get{return unique;}}
		public bool PrimaryKey{get{return primaryKey;}}
		public bool Descending{get{return descending;}}
		public bool FTS{get{return fts;}}
		public bool Checked 
		{
			get{return indexChecked;} 
			set {indexChecked = value;}
		}
		public bool FKConstraint{get{return fkConstraint;}}
		#endregion
	}
	#endregion
}
