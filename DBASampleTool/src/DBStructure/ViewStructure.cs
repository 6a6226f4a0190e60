/*
 * Holds one view's name, SQL text, description and two flags, converts it for a target database,
 * and saves or loads it as XML attributes. Convert renames the view through
 * TableStructure.ConvertTblName, and for the SQL Server target wraps the stored text in a CREATE
 * VIEW statement; other targets keep the text. Save writes name, checked and sql, while Load reads
 * back only checked and sql into an existing instance.
 */
using System;
using System.Text;
using System.Xml;
using DBStructure.Exceptions;

namespace DBStructure
{
    public class ViewStructure
    {
        #region Members
        private string viewName;
        private string sqlStatement;
        private string description;
        private bool check;
        private bool compatible;
        #endregion

        #region Constructor
        /// <summary>
        /// A new view starts checked and compatible.
        /// </summary>
        public ViewStructure(string viewName, string sqlStatement, string description)
        {
            this.viewName = viewName;
            this.sqlStatement = sqlStatement;
            this.description = description;
            this.check = true;
            this.compatible = true;
        }
        #endregion

        #region Functions
        /// <summary>
        /// Returns a new instance and leaves this one unchanged, so the result is checked and
        /// compatible again.
        /// </summary>
        public ViewStructure Convert(int migrationType)
        {
            return new ViewStructure(TableStructure.ConvertTblName(viewName),
				(migrationType == (int)MigrationDataType.sqlServer) ? ParseToSqlSyntax() :
				sqlStatement, description);
        }

        /// <summary>
        /// Returns the body wrapped in a CREATE VIEW header. sqlStatement on this instance is left
        /// as it is.
        /// </summary>
        private string ParseToSqlSyntax()
        {
            StringBuilder sb = new StringBuilder("CREATE VIEW [");
            sb.Append(TableStructure.ConvertTblName(viewName)); sb.Append("] ");
            // When a description is present, it is written in brackets right after the view name.
            if (!String.IsNullOrEmpty(description)){
                sb.Append("DESCRIPTION ");
                sb.Append('[');
                sb.Append(description);
                sb.Append(']');
            }
            sb.Append("\r\nAS\r\n");
            sb.Append(sqlStatement);
            return sb.ToString();
        }


        public void Save(XmlDocument xmlDoc, XmlNode xmlNode)
        {
            XmlAttribute xmlAttr = xmlDoc.CreateAttribute("name");
            xmlAttr.Value = viewName;
            xmlNode.Attributes.SetNamedItem(xmlAttr);
            
            xmlAttr = xmlDoc.CreateAttribute("checked");
            xmlAttr.Value = check.ToString();
            xmlNode.Attributes.SetNamedItem(xmlAttr);

            xmlAttr = xmlDoc.CreateAttribute("sql");
            xmlAttr.Value = sqlStatement;
            xmlNode.Attributes.SetNamedItem(xmlAttr);
        }

        /// <summary>
        /// Returns true or throws: bool.Parse rejects text other than "True" or "False" (in any
        /// letter case), and a missing attribute gives null from the indexer. The name is not read
        /// back.
        /// </summary>
        public bool Load(XmlNode xmlNode)
        {
            this.check = bool.Parse(xmlNode.Attributes["checked"].Value);
            this.sqlStatement = xmlNode.Attributes["sql"].Value;
            return true;
        }

        /// <summary>
        /// Appends a semicolon to the stored text as is. After a SQL Server conversion, that text
        /// already includes the CREATE VIEW header.
        /// </summary>
        public string GenerateSqlScript(){
            StringBuilder sb = new StringBuilder(sqlStatement);

            sb.Append(';');

            return sb.ToString();
        }
        #endregion

        #region Properties
        public string Name
        {
            get { return viewName; }
            set { viewName = value; }
        }

        public string SqlState
        {
            get { return sqlStatement; }
            set { sqlStatement = value; }
        }

        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        public bool Checked
        {
            get { return check; }
            set { check = value; }
        }

        /// <summary>
        /// Set to true by the constructor; no code in this class changes it.
        /// </summary>
        public bool Compatible
        {
            get { return compatible; }
            set { compatible = value; }
        }
        #endregion
    }
}
