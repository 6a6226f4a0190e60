/*
 * Holds a foreign key and renders it as a CONSTRAINT ... FOREIGN KEY ... REFERENCES clause. It
 * keeps the key's name, the referenced table, the referencing and referenced column lists, and
 * integer update and delete rules. Column lists are kept as ready-made strings and inserted as
 * given. Save and Load keep the checked flag in XML, and Convert makes a copy with a validated
 * name and a converted table name.
 */
using System;
using System.Xml;
using System.Text;
using System.Diagnostics;

namespace DBStructure
{
	#region ForeignKeyStructure

	public class ForeignKeyStructure
	{
		#region Private members
		// constraint properties
		string foreignKeyName;
		string primaryTable;
		string foreignTable;
		string foreignKeyColumns;
		string primaryTableColumns;
		string description;
		/// <summary>
		/// Both rules are compared with RuleActions members cast to int when the script is built.
		/// </summary>
		int updateRule;
		int deleteRule;
		bool foreignKeyChecked;
		#endregion
		#region Constructors

		/// <summary>
		/// This constructor leaves foreignTable and primaryTableColumns null. A script built from
		/// it has empty parentheses after REFERENCES, because appending a null string adds nothing.
		/// </summary>
		public ForeignKeyStructure(string foreignKeyName,
			string primaryTable, string foreignColumns, 
			string description, int updateRule, int deleteRule)
		{
			this.foreignKeyName = foreignKeyName;
			this.primaryTable = primaryTable;
			this.description = description;
			this.updateRule = updateRule;
			this.deleteRule = deleteRule;
			foreignKeyChecked = true;
			
			foreignKeyColumns = foreignColumns;
		}
		
		/// <summary>
		/// The argument order is primary table, foreign table, then the primary columns before the
		/// foreign columns.
		/// </summary>
		public ForeignKeyStructure(string foreignKeyName, string primaryTable, string foreignTable,
			string primaryTblCols, string foreignColumns, 
			string description, int updateRule, int deleteRule)
			: this(foreignKeyName, primaryTable, foreignColumns, description, updateRule, deleteRule)
		{
			this.foreignTable = foreignTable;
			this.primaryTableColumns = primaryTblCols;
		}
		#endregion
		#region Convert members
		/// <summary>
		/// Returns a copy with the name passed through ValidateObjectName and the referenced table
		/// name through ConvertTblName. Checked starts as true.
		/// </summary>
		public ForeignKeyStructure Convert()
		{
			return new ForeignKeyStructure(TableStructure.ValidateObjectName(foreignKeyName),
				TableStructure.ConvertTblName(primaryTable), foreignTable, primaryTableColumns,
				foreignKeyColumns, description, updateRule, deleteRule);
		}
		#endregion
		#region Save/Load members
		/// <summary>
		/// Writes only the name, checked and primaryTable attributes. The column lists and rules
		/// are not stored.
		/// </summary>
		public void Save(XmlDocument xmlDoc, XmlNode xmlNode)
		{
			XmlAttribute foreignKeyAttr;
			foreignKeyAttr = xmlDoc.CreateAttribute("name");
			foreignKeyAttr.Value = foreignKeyName;
			xmlNode.Attributes.SetNamedItem(foreignKeyAttr);
			foreignKeyAttr = xmlDoc.CreateAttribute("checked");
			foreignKeyAttr.Value = foreignKeyChecked.ToString();
			xmlNode.Attributes.SetNamedItem(foreignKeyAttr);
			foreignKeyAttr = xmlDoc.CreateAttribute("primaryTable");
			foreignKeyAttr.Value = primaryTable;
			xmlNode.Attributes.SetNamedItem(foreignKeyAttr);
		}

		public bool Load(XmlNode xmlNode)
		{
			// Only the checked flag is restored. A missing checked attribute throws
			// NullReferenceException, and a value that is not a boolean throws FormatException.
			foreignKeyChecked = bool.Parse(xmlNode.Attributes["checked"].Value);
			return true;
		}
		#endregion
		#region Creation sql script generation members
		/// <summary>
		/// Take a key named FK_A with columns CustId, table Cust, columns Id, update rule Cascade
		/// and delete rule NoAction. The result is CONSTRAINT [FK_A] FOREIGN KEY (CustId)
		/// REFERENCES [Cust] (Id) ON UPDATE CASCADE.
		/// </summary>
		public string GenerateSQLScript(bool useInCreateTable)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("CONSTRAINT");
			sb.Append(' ');
			sb.Append('[');
			sb.Append((foreignKeyName ?? string.Empty).Replace("]", "]]"));
			sb.Append(']');
			sb.Append(' ');
			sb.Append("FOREIGN KEY");
			sb.Append(' ');
			sb.Append('(');
			sb.Append(foreignKeyColumns);
			sb.Append(')');
			sb.Append(' ');
			sb.Append("REFERENCES");
			sb.Append(' ');
			sb.Append('[');
			sb.Append((primaryTable ?? string.Empty).Replace("]", "]]"));
			sb.Append(']');
			sb.Append(' ');
			sb.Append('(');
			sb.Append(primaryTableColumns);
			sb.Append(')');
			// NoAction adds no clause. Any other value besides Cascade, SetNull and SetDefault
			// reaches Debug.Assert, which acts only in builds with DEBUG defined.
			if(updateRule != (int)RuleActions.NoAction)
			{
				sb.Append(' ');
				sb.Append("ON UPDATE");
				sb.Append(' ');
				switch( updateRule)
				{
					case (int)RuleActions.Cascade:
						sb.Append("CASCADE");
						break;
					case (int)RuleActions.SetNull:
						sb.Append("SET NULL");
						break;
					case (int)RuleActions.SetDefault:
						sb.Append("SET DEFAULT");
						break;
					default:
						Debug.Assert(false, "Inconsistent value of the updateRule member in the ForeignKeyStructure object");
						break;
				}
			}
			if(deleteRule != (int)RuleActions.NoAction)
			{
				sb.Append(' ');
				sb.Append("ON DELETE");
				sb.Append(' ');
				switch( deleteRule)
				{
					case (int)RuleActions.Cascade:
						sb.Append("CASCADE");
						break;
					case (int)RuleActions.SetNull:
						sb.Append("SET NULL");
						break;
					case (int)RuleActions.SetDefault:
						sb.Append("SET DEFAULT");
						break;
					default:
						Debug.Assert(false, "Inconsistent value of the deleteRule member in the ForeignKeyStructure object");
						break;
				}
			}
			return sb.ToString();
		}
		#endregion
		#region Public members
		public string ForeignKeyName{get {return foreignKeyName;} set {foreignKeyName = value;}}
		public string PrimaryTable{get {return primaryTable;}}
		public string ForeignKeyColumns{get {return foreignKeyColumns;}}
		public string Description{get {return description;}}
		public int UpdateRule{get {return updateRule;}}
		public int DeleteRule{get {return deleteRule;}}
		public bool Checked
		{
			get {return foreignKeyChecked;}
			set {foreignKeyChecked = value;}
		}
		#endregion
	}
	#endregion
}
