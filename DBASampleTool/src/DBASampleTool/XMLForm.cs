/*
 * A dialog that copies tables between the open VistaDB database and an XML file. Export fills one
 * DataTable per checked list item through SELECT * and writes the DataSet together with its inline
 * schema. Import reads such a file back with that schema. It creates each table whose name the
 * database lacks, matching names without regard to case, and builds the columns from the column
 * types. It then inserts every row with positional parameters, all inside one database
 * transaction. The caller sets AvailableTables, and optionally FileName and CheckTables, before
 * showing the form; each button goes through Run, which reports the count or the error in a
 * message box.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;

namespace DBASampleTool
{
    /// <summary>
    /// Exports the chosen tables to an XML file (rows and schema) and imports such a file back:
    /// a table the database lacks is created, the rows are added
    /// </summary>
    public class XMLForm : Form
    {
        /// <summary>
        /// Every connection in Export and Import wraps this database object, and Import also
        /// begins, commits and rolls back its transaction on it directly.
        /// </summary>
        private IVistaDBDatabase database;
        /// <summary>
        /// Kept only so the getter returns what was set; Export reads the checked items of the list
        /// box, not this list.
        /// </summary>
        private ArrayList availableTables;
        private CheckedListBox listTables;
        private TextBox textBoxFile;

        public XMLForm(IVistaDBDatabase database)
        {
            this.database = database;
            Text = "XML Import and Export";
            Controls.Add(new Label { Text = "Tables to export:", Left = 12, Top = 12, Width = 200 });
            listTables = new CheckedListBox { Left = 12, Top = 32, Width = 400, Height = 160, CheckOnClick = true };
            Controls.Add(new Label { Text = "XML file:", Left = 12, Top = 205, Width = 70 });
            textBoxFile = new TextBox { Left = 85, Top = 202, Width = 290 };
            Button browse = new Button { Text = "...", Left = 382, Top = 201, Width = 30 };
            Button export = new Button { Text = "Export", Left = 162, Top = 240 };
            Button import = new Button { Text = "Import", Left = 247, Top = 240 };
            // A DialogResult of Cancel closes the modal dialog with no handler, and CancelButton
            // below makes Esc do the same.
            Button close = new Button { Text = "Close", Left = 332, Top = 240, DialogResult = DialogResult.Cancel };
            // The anonymous delegates ignore sender and event args; Run(true) exports and
            // Run(false) imports.
            browse.Click += delegate { Browse(); };
            export.Click += delegate { Run(true); };
            import.Click += delegate { Run(false); };
            Controls.AddRange(new Control[] { listTables, textBoxFile, browse, export, import, close });
            CancelButton = close;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(424, 276);
        }

        /// <summary>
        /// The tables offered for export (all checked at first)
        /// </summary>
        public ArrayList AvailableTables
        {
            get { return availableTables; }
            set
            {
                // Setting replaces every item and checks each new one, so all tables are selected
                // until CheckTables narrows them; a null list throws in the loop after the items
                // are already cleared.
                availableTables = value;
                listTables.Items.Clear();
                foreach (object table in value)
                    listTables.Items.Add(table, true);
            }
        }

        /// <summary>
        /// The XML file
        /// </summary>
        public string FileName
        {
            get { return textBoxFile.Text; }
            set { textBoxFile.Text = value; }
        }

        /// <summary>
        /// Checks the tables to export, and only these
        /// </summary>
        public void CheckTables(params string[] tables)
        {
            // Matches by exact, case-sensitive string equality on ToString: with items Orders,
            // orders and Lines, CheckTables("Orders") checks only the first. Names not in the list
            // are ignored, and a call with no arguments unchecks everything.
            for (int i = 0; i < listTables.Items.Count; i++)
                listTables.SetItemChecked(i, Array.IndexOf(tables, listTables.Items[i].ToString()) >= 0);
        }

        private void Browse()
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Filter = "XML files (*.xml)|*.xml|All Files (*.*)|*.*";
                // The same chosen path is used for import as well, so picking an existing file
                // must not raise an overwrite warning.
                dlg.OverwritePrompt = false;
                dlg.FileName = FileName;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    FileName = dlg.FileName;
            }
        }

        private void Run(bool export)
        {
            // Only an empty path is caught here; a missing or unreadable file surfaces as an
            // exception from Export or Import and is shown by the handlers below.
            if (FileName.Length == 0)
            {
                MessageBox.Show(this, "Choose the XML file first.", Text);
                return;
            }
            try
            {
                // Only one of Export or Import runs per click, and its count goes into the
                // message.
                string done = export ? "Exported " + Export() + " table(s)." : "Imported " + Import() + " row(s).";
                MessageBox.Show(this, done, Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (VistaDBException ex)
            {
                // The VistaDB handler must come before the general one; any other error, such as a
                // malformed XML file, shows only its message.
                Extra.VistaDBErrorBox.Show(ex, Text);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Writes the checked tables, schema and rows, to the file; the number of tables
        /// </summary>
        internal int Export()
        {
            // The DataSet name becomes the root element of the written XML.
            DataSet data = new DataSet("Database");
            using (VistaDBConnection conn = new VistaDBConnection(database))
                foreach (object table in listTables.CheckedItems)
                {
                    // Each DataTable is named after the list item, so an import of this file
                    // recreates or fills the table under the same name.
                    DataTable rows = data.Tables.Add(table.ToString());
                    // A closing bracket inside the name is doubled, so a table a]b is queried as
                    // [a]]b].
                    using (VistaDBCommand cmd = new VistaDBCommand("SELECT * FROM [" + table.ToString().Replace("]", "]]") + "]", conn))
                    using (VistaDBDataAdapter adapter = new VistaDBDataAdapter(cmd))
                        adapter.Fill(rows);
                }
            // WriteSchema embeds the XSD so that column types survive the round trip. The return
            // equals the number of checked items, and with none checked a file with no tables is
            // written and 0 is returned.
            data.WriteXml(FileName, XmlWriteMode.WriteSchema);
            return data.Tables.Count;
        }

        /// <summary>
        /// Adds the file's rows to the database, creating the tables it lacks, in one transaction;
        /// the number of rows
        /// </summary>
        internal int Import()
        {
            DataSet data = new DataSet();
            // ReadSchema applies the inline schema, so DataColumn.DataType is the exported type
            // rather than string; SqlType depends on that for new tables.
            data.ReadXml(FileName, XmlReadMode.ReadSchema);
            // Upper-cased with the invariant culture so that Orders in the file matches ORDERS in
            // the database.
            List<string> existing = new List<string>();
            foreach (string name in database.GetTableNames())
                existing.Add(name.ToUpperInvariant());
            int count = 0;
            // The transaction is begun on the database object while the commands run on a
            // connection wrapping it. A failure in any table's rows reaches the catch and rolls
            // back the rows of every table.
            database.BeginTransaction();
            try
            {
                using (VistaDBConnection conn = new VistaDBConnection(database))
                    foreach (DataTable table in data.Tables)
                    {
                        string quoted = "[" + table.TableName.Replace("]", "]]") + "]";
                        List<string> columns = new List<string>();
                        List<string> definitions = new List<string>();
                        List<string> names = new List<string>();
                        foreach (DataColumn column in table.Columns)
                        {
                            columns.Add("[" + column.ColumnName.Replace("]", "]]") + "]");
                            // Reuses the bracketed name just added, giving for example [Price]
                            // DECIMAL.
                            definitions.Add(columns[columns.Count - 1] + " " + SqlType(column.DataType));
                            // Parameters are named by position, @p0, @p1 and so on, matching the
                            // column order, so row[i] below feeds @p{i}.
                            names.Add("@p" + names.Count);
                        }
                        // An existing table gets the rows appended with no check of its columns;
                        // if they do not fit, the INSERT throws and everything rolls back.
                        if (!existing.Contains(table.TableName.ToUpperInvariant()))
                            using (VistaDBCommand create = new VistaDBCommand("CREATE TABLE " + quoted + " (" + string.Join(", ", definitions.ToArray()) + ")", conn))
                                create.ExecuteNonQuery();
                        // One command is built per row. The count adds the affected rows of each,
                        // so a file with tables of 3 and 4 rows returns 7.
                        foreach (DataRow row in table.Rows)
                            using (VistaDBCommand insert = new VistaDBCommand("INSERT INTO " + quoted + " (" + string.Join(", ", columns.ToArray())
                                + ") VALUES (" + string.Join(", ", names.ToArray()) + ")", conn))
                            {
                                for (int i = 0; i < names.Count; i++)
                                    insert.Parameters.AddWithValue(names[i], row[i]);
                                count += insert.ExecuteNonQuery();
                            }
                    }
                database.CommitTransaction();
            }
            catch
            {
                // Undoes the whole import, then rethrows with the original stack so Run can show
                // the error.
                database.RollbackTransaction();
                throw;
            }
            return count;
        }

        // The column type a new table gets for the values of a column of the file.
        private static string SqlType(Type type)
        {
            // Guid and byte[] have TypeCode.Object, so they fall through to the checks below. Any
            // type not listed, byte[] among them, becomes VARBINARY.
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Boolean: return "BIT";
                case TypeCode.Byte: return "TINYINT";
                case TypeCode.Int16: return "SMALLINT";
                case TypeCode.Int32: return "INT";
                case TypeCode.Int64: return "BIGINT";
                case TypeCode.Single: return "REAL";
                case TypeCode.Double: return "FLOAT";
                case TypeCode.Decimal: return "DECIMAL";
                case TypeCode.DateTime: return "DATETIME";
                case TypeCode.String: return "NVARCHAR";
            }
            if (type == typeof(Guid))
                return "UNIQUEIDENTIFIER";
            return "VARBINARY";
        }
    }
}
