using System;
using System.Text;
using System.Xml;
using System.Globalization;

namespace DBStructure
{
	/// <summary>
	/// The tables and views of a source database (IMigrationDatabaseReader.GetDatabaseStructure).
	/// It keeps the user's selection in an XML file and writes the script of the whole database.
	/// </summary>
	public class DatabaseStructure
	{
		TableStructure[] tables;
		ViewStructure[] views;

		public DatabaseStructure(TableStructure[] tables, ViewStructure[] views)
		{
			this.tables = tables ?? new TableStructure[0];
			this.views = views ?? new ViewStructure[0];
		}

		public TableStructure[] Tables { get { return tables; } }
		public ViewStructure[] Views { get { return views; } }

		/// <summary>
		/// Writes the selection: each table's Checked and MigrateData flags with what the table
		/// saves itself, then the views.
		/// </summary>
		public void Save(string fileName)
		{
			XmlDocument xmlDoc = new XmlDocument();
			XmlNode root = xmlDoc.AppendChild(xmlDoc.CreateElement("database"));

			foreach (TableStructure table in tables)
			{
				XmlNode xmlTable = xmlDoc.CreateNode(XmlNodeType.Element, "table", "");
				table.Save(xmlDoc, xmlTable);

				XmlAttribute xmlAttribute = xmlDoc.CreateAttribute("checked");
				xmlAttribute.Value = table.Checked.ToString();
				xmlTable.Attributes.SetNamedItem(xmlAttribute);

				xmlAttribute = xmlDoc.CreateAttribute("migrateData");
				xmlAttribute.Value = table.MigrateData.ToString();
				xmlTable.Attributes.SetNamedItem(xmlAttribute);

				root.AppendChild(xmlTable);
			}

			foreach (ViewStructure view in views)
			{
				XmlNode xmlView = xmlDoc.CreateNode(XmlNodeType.Element, "view", "");
				view.Save(xmlDoc, xmlView);
				root.AppendChild(xmlView);
			}

			xmlDoc.Save(fileName);
		}

		/// <summary>
		/// Restores a selection saved by Save, by position. Returns false when the file holds
		/// another number of tables or views, or a table fails to load.
		/// </summary>
		public bool Load(string fileName)
		{
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.Load(fileName);

			XmlNodeList xmlTables = xmlDoc.DocumentElement.SelectNodes("table");
			XmlNodeList xmlViews = xmlDoc.DocumentElement.SelectNodes("view");
			if (xmlTables.Count != tables.Length || xmlViews.Count != views.Length)
				return false;

			for (int i = 0; i < tables.Length; i++)
			{
				tables[i].Checked = bool.Parse(xmlTables[i].Attributes["checked"].Value);
				tables[i].MigrateData = bool.Parse(xmlTables[i].Attributes["migrateData"].Value);
				if (!tables[i].Load(xmlTables[i]))
					return false;
			}

			for (int i = 0; i < views.Length; i++)
				if (!views[i].Load(xmlViews[i]))
					return false;

			return true;
		}

		/// <summary>
		/// The script of every checked table, then their foreign keys (once all the tables
		/// exist), then the checked views.
		/// </summary>
		public string GenerateSqlScript(bool insertDataBeforeTableObjects, IMigrationDatabaseReader dbReader, CultureInfo cultureInfo)
		{
			StringBuilder sb = new StringBuilder();

			foreach (TableStructure table in tables)
				if (table.Checked)
					sb.Append(table.GenerateSqlScript(insertDataBeforeTableObjects, dbReader, cultureInfo));

			foreach (TableStructure table in tables)
			{
				if (!table.Checked || table.ForeignKeys.Count == 0 || table.ForeignKeys.CheckedCount == 0)
					continue;

				sb.Append(table.GenerateFKSqlScript(table.ForeignKeys.CheckedCount));
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
			}

			foreach (ViewStructure view in views)
			{
				if (!view.Checked)
					continue;

				sb.Append(view.GenerateSqlScript());
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
				sb.Append(Environment.NewLine);
			}

			return sb.ToString();
		}
	}
}
