/*
 * Holds a CHECK constraint's name, expression body and description, plus flags for the operations
 * it applies to, and renders them as a CONSTRAINT ... CHECK clause. Save and Load keep the checked
 * flag and body in XML attributes. Convert makes a copy under a validated name.
 */
using System;
using System.Xml;
using System.Text;

namespace DBStructure
{
	#region ConstraintStructure

	public class ConstraintStructure
	{
		#region Private members
		// constraint properties
		string constraintName;
		string body;
		string description;
		bool constraintChecked;
		bool affectDelete;
		bool affectInsert;
		bool affectUpdate;
		#endregion
		#region Constructors

		/// <summary>
		/// Both constructors mark the constraint checked. This one leaves all three affect flags
		/// false, so its script has no ON clauses.
		/// </summary>
		public ConstraintStructure(string constraintName,
			string body, string description)
		{
			this.constraintName = constraintName;
			this.body = body;
			this.description = description;
			constraintChecked = true;
		}

		/// <summary>
		/// The parameters come in the order update, delete, insert, but the script writes the
		/// clauses in the order insert, update, delete.
		/// </summary>
		public ConstraintStructure(string constrName, string body, string description,
			bool affectUpdate, bool affectDelete, bool affectInsert)
			: this(constrName, body, description)
		{
			this.affectDelete = affectDelete;
			this.affectInsert = affectInsert;
			this.affectUpdate = affectUpdate;
		}
		#endregion
		#region Save/Load members
		public void Save(XmlDocument xmlDoc, XmlNode xmlNode)
		{
			XmlAttribute constraintAttr;
			constraintAttr = xmlDoc.CreateAttribute("name");
			constraintAttr.Value = constraintName;
			xmlNode.Attributes.SetNamedItem(constraintAttr);
			constraintAttr = xmlDoc.CreateAttribute("checked");
			constraintAttr.Value = constraintChecked.ToString();
			xmlNode.Attributes.SetNamedItem(constraintAttr);
			constraintAttr = xmlDoc.CreateAttribute("body");
			constraintAttr.Value = body;
			xmlNode.Attributes.SetNamedItem(constraintAttr);
		}

		/// <summary>
		/// Only checked and body are read back, so the name and description keep their constructed
		/// values. A missing checked or body attribute throws NullReferenceException.
		/// </summary>
		public bool Load(XmlNode xmlNode)
		{
			constraintChecked = bool.Parse(xmlNode.Attributes["checked"].Value);
			body = xmlNode.Attributes["body"].Value;
			return true;
		}
		#endregion
		#region Public members
		public string ConstraintName{get {return constraintName;}}
		public string Body{get {return body;} set {body = value;}}
		public string Description
		{
			get {return description;}
			set {description = value;}
		}
		public bool Checked 
		{
			get{return constraintChecked;} 
			set {constraintChecked = value;}
		}
		/// <summary>
		/// The copy keeps the name (via ValidateObjectName), body, description and the affect
		/// flags, and Checked resets to true.
		/// </summary>
		public ConstraintStructure Convert()
		{
			return new ConstraintStructure(TableStructure.ValidateObjectName(constraintName), 
				body, description, affectUpdate, affectDelete, affectInsert);
		}
		#endregion
		#region Creation sql script generation members
		/// <summary>
		/// With insert and update set, the result is, for example, CONSTRAINT [Chk] CHECK ON INSERT
		/// ON UPDATE (Qty &gt; 0). The body is appended as given inside the parentheses, and a
		/// closing bracket in the name is doubled.
		/// </summary>
		public string GenerateSQLScript(bool useInCreateTable)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("CONSTRAINT");
			sb.Append(' ');
			sb.Append('[');
			sb.Append((constraintName ?? string.Empty).Replace("]", "]]"));
			sb.Append(']');
			sb.Append(' ');
			sb.Append("CHECK");
			sb.Append(' ');
			if(affectInsert)
			{
				sb.Append("ON");
				sb.Append(' ');
				sb.Append("INSERT");
				sb.Append(' ');
			}
			if(affectUpdate)
			{
				sb.Append("ON");
				sb.Append(' ');
				sb.Append("UPDATE");
				sb.Append(' ');
			}
			if(affectDelete)
			{
				sb.Append("ON");
				sb.Append(' ');
				sb.Append("DELETE");
				sb.Append(' ');
			}
			sb.Append('(');
			sb.Append(body);
			sb.Append(')');
			return sb.ToString();
		}
		#endregion
	}
	#endregion
}
