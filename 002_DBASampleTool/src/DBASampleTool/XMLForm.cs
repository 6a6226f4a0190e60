using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;

namespace DBASampleTool
{
    /// <summary>
    /// Exports the chosen tables (schema and rows) to an XML file and imports such a file: a table
    /// the database lacks is created, and the rows are added
    /// </summary>
    public class XMLForm : Form
    {
        private IVistaDBDatabase database;
        private CheckedListBox listTables;
        private ArrayList availableTables;

        public XMLForm(IVistaDBDatabase database)
        {
            this.database = database;
            Text = "XML Import and Export";
            listTables = new CheckedListBox { Left = 12, Top = 12, Width = 300, Height = 200, CheckOnClick = true };
            Controls.Add(listTables);
            Button buttonExport = new Button { Text = "Export...", Left = 325, Top = 12, Width = 90 };
            buttonExport.Click += delegate { Browse(true); };
            Button buttonImport = new Button { Text = "Import...", Left = 325, Top = 45, Width = 90 };
            buttonImport.Click += delegate { Browse(false); };
            Button buttonClose = new Button { Text = "Close", DialogResult = DialogResult.Cancel, Left = 325, Top = 187, Width = 90 };
            Controls.AddRange(new Control[] { buttonExport, buttonImport, buttonClose });
            CancelButton = buttonClose;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(427, 224);
        }

        public ArrayList AvailableTables
        {
            get { return availableTables; }
            set
            {
                availableTables = value;
                listTables.Items.Clear();
                foreach (object table in value)
                    listTables.Items.Add(table, true);
            }
        }

        /// <summary>
        /// The tables checked for export
        /// </summary>
        internal CheckedListBox TablesList
        {
            get { return listTables; }
        }

        private void Browse(bool export)
        {
            using (FileDialog dlg = export ? (FileDialog)new SaveFileDialog() : new OpenFileDialog())
            {
                dlg.Filter = "XML files (*.xml)|*.xml|All Files (*.*)|*.*";
                if (dlg.ShowDialog(this) != DialogResult.OK)
                    return;
                try
                {
                    if (export)
                        Export(dlg.FileName);
                    else
                        Import(dlg.FileName);
                    MessageBox.Show(this, (export ? "Exported to " : "Imported from ") + dlg.FileName, Text);
                }
                catch (Exception ex)
                {
                    Extra.VistaDBErrorBox.Show(ex, Text);
                }
            }
        }

        internal void Export(string fileName)
        {
            DataSet data = new DataSet("Database");
            using (VistaDBConnection conn = new VistaDBConnection(database))
            {
                conn.Open();
                foreach (string table in listTables.CheckedItems)
                    using (VistaDBCommand cmd = new VistaDBCommand("SELECT * FROM [" + table.Replace("]", "]]") + "]", conn))
                    using (VistaDBDataAdapter adapter = new VistaDBDataAdapter(cmd))
                        adapter.Fill(data, table);
            }
            data.WriteXml(fileName, XmlWriteMode.WriteSchema);
        }

        private static string SqlType(Type type)
        {
            if (type == typeof(long)) return "BIGINT";
            if (type == typeof(int) || type == typeof(short) || type == typeof(byte)) return "INT";
            if (type == typeof(double) || type == typeof(float)) return "FLOAT";
            if (type == typeof(decimal)) return "DECIMAL";
            if (type == typeof(bool)) return "BIT";
            if (type == typeof(DateTime)) return "DATETIME";
            if (type == typeof(byte[])) return "IMAGE";
            return "NTEXT";
        }

        internal void Import(string fileName)
        {
            DataSet data = new DataSet();
            data.ReadXml(fileName, XmlReadMode.ReadSchema);
            List<string> existing = database.GetTableNames();
            using (VistaDBConnection conn = new VistaDBConnection(database))
            {
                conn.Open();
                foreach (DataTable table in data.Tables)
                {
                    string name = "[" + table.TableName.Replace("]", "]]") + "]";
                    List<string> columns = new List<string>();
                    foreach (DataColumn column in table.Columns)
                        columns.Add("[" + column.ColumnName.Replace("]", "]]") + "]");
                    if (!existing.Contains(table.TableName))
                    {
                        List<string> definitions = new List<string>();
                        foreach (DataColumn column in table.Columns)
                            definitions.Add(columns[column.Ordinal] + " " + SqlType(column.DataType));
                        using (VistaDBCommand cmd = new VistaDBCommand("CREATE TABLE " + name + " (" + string.Join(", ", definitions.ToArray()) + ")", conn))
                            cmd.ExecuteNonQuery();
                    }
                    List<string> parameters = new List<string>();
                    for (int i = 0; i < columns.Count; i++)
                        parameters.Add("@p" + i);
                    foreach (DataRow row in table.Rows)
                        using (VistaDBCommand cmd = new VistaDBCommand("INSERT INTO " + name + " (" + string.Join(", ", columns.ToArray())
                            + ") VALUES (" + string.Join(", ", parameters.ToArray()) + ")", conn))
                        {
                            for (int i = 0; i < columns.Count; i++)
                                cmd.Parameters.AddWithValue("@p" + i, row[i]);
                            cmd.ExecuteNonQuery();
                        }
                }
            }
        }
    }
}
