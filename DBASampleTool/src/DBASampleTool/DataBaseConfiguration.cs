using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace DBASampleTool
{
    /// <summary>
    /// Per-database settings of the editor (the state of each table's data view), kept in a .vdc5
    /// file beside the database
    /// </summary>
    public class DataBaseConfiguration
    {
        /// <summary>
        /// One table's entry in the file
        /// </summary>
        public class TableEntry
        {
            public string Table;
            public TableConfigInfo Info;
        }

        private Dictionary<string, TableConfigInfo> tables = new Dictionary<string, TableConfigInfo>();

        /// <summary>
        /// Gets or sets the configuration of a table; a table with none gives the default
        /// </summary>
        public TableConfigInfo this[string tableName]
        {
            get
            {
                TableConfigInfo info;
                tables.TryGetValue(tableName, out info);
                return info;
            }
            set { tables[tableName] = value; }
        }

        /// <summary>
        /// Names of the tables that have a configuration
        /// </summary>
        public ICollection<string> Tables
        {
            get { return tables.Keys; }
        }

        public void LoadConfigurationFromFile(string fileName)
        {
            using (FileStream stream = File.OpenRead(fileName))
            {
                TableEntry[] entries = (TableEntry[])new XmlSerializer(typeof(TableEntry[])).Deserialize(stream);
                tables.Clear();
                foreach (TableEntry entry in entries)
                    tables[entry.Table] = entry.Info;
            }
        }

        public void SaveConfigurationToFile(string fileName)
        {
            List<TableEntry> entries = new List<TableEntry>();
            foreach (KeyValuePair<string, TableConfigInfo> pair in tables)
                entries.Add(new TableEntry { Table = pair.Key, Info = pair.Value });
            using (FileStream stream = File.Create(fileName))
                new XmlSerializer(typeof(TableEntry[])).Serialize(stream, entries.ToArray());
        }
    }
}
