/*
 * A child window that edits a table schema in a grid, one row per column, and hands the result to
 * a create or an alter delegate; the form closes itself only when the delegate returns true. When
 * altering, each existing column's row carries its original name in Tag. Save uses these tags to
 * tell renamed or retyped columns from new ones, and to drop columns whose rows were removed. The
 * closing form reports itself through the close delegate.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Creates a table, or alters (or copies) the structure of one: its name and a grid of its
    /// columns (child window)
    /// </summary>
    public class CreateTableForm : Form
    {
        private CreateTableDelegate createTable;
        private AlterTableDelegate alterTable;
        private IVistaDBDatabase database;
        private IVistaDBTableSchema schema;
        private bool alter;
        private TextBox textBoxName;
        private DataGridView gridColumns;

        public CreateTableForm(CreateTableDelegate createTable, AlterTableDelegate alterTable, CloseChildFormDelegate closeForm,
            IVistaDBDatabase database, IVistaDBTableSchema schema, bool isEncrypted, bool alter)
        {
            this.createTable = createTable;
            this.alterTable = alterTable;
            this.database = database;
            this.schema = schema;
            this.alter = alter;
            // alter must be set before this call, because the title and the OK button's caption
            // depend on it.
            InitializeComponent();
            FormClosed += delegate { closeForm(this); };

            textBoxName.Text = schema.Name;
            if (alter)
                foreach (IVistaDBColumnAttributes column in schema)
                {
                    int row = gridColumns.Rows.Add(column.Name, column.Type.ToString(), column.MaxLength, column.AllowNull, column.Caption, column.Description);
                    // The Tag keeps the original name, so a column renamed in the grid can still
                    // be matched to its schema column.
                    gridColumns.Rows[row].Tag = column.Name;
                }
        }

        /// <summary>
        /// Builds a top panel holding the name box and the buttons over a grid that fills the rest;
        /// the panel is added after the grid so that it docks first. DefaultValuesNeeded gives a
        /// row the user starts the values Int, length 0 and nullable.
        /// </summary>
        private void InitializeComponent()
        {
            Text = alter ? "Alter Table" : "Create Table";
            Width = 760;
            Height = 420;
            Panel top = new Panel { Dock = DockStyle.Top, Height = 36 };
            top.Controls.Add(new Label { Text = "Table name:", Left = 8, Top = 10, Width = 80 });
            textBoxName = new TextBox { Left = 90, Top = 6, Width = 250 };
            top.Controls.Add(textBoxName);
            Button buttonOK = new Button { Text = alter ? "Alter" : "Create", Left = 360, Top = 5 };
            buttonOK.Click += delegate { Save(); };
            Button buttonCancel = new Button { Text = "Cancel", Left = 445, Top = 5 };
            buttonCancel.Click += delegate { Close(); };
            top.Controls.Add(buttonOK);
            top.Controls.Add(buttonCancel);

            gridColumns = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = true };
            gridColumns.Columns.Add("ColumnName", "Name");
            DataGridViewComboBoxColumn type = new DataGridViewComboBoxColumn { Name = "Type", HeaderText = "Type" };
            foreach (string name in Enum.GetNames(typeof(VistaDBType)))
                type.Items.Add(name);
            gridColumns.Columns.Add(type);
            gridColumns.Columns.Add("MaxLength", "Max Length");
            gridColumns.Columns.Add(new DataGridViewCheckBoxColumn { Name = "AllowNull", HeaderText = "Allow Null" });
            gridColumns.Columns.Add("Caption", "Caption");
            gridColumns.Columns.Add("Description", "Description");
            gridColumns.DefaultValuesNeeded += delegate (object sender, DataGridViewRowEventArgs e)
            {
                e.Row.Cells["Type"].Value = VistaDBType.Int.ToString();
                e.Row.Cells["MaxLength"].Value = 0;
                e.Row.Cells["AllowNull"].Value = true;
            };
            Controls.Add(gridColumns);
            Controls.Add(top);
        }

        /// <summary>
        /// The table's name in the form
        /// </summary>
        internal string TableName
        {
            get { return textBoxName.Text; }
            set { textBoxName.Text = value; }
        }

        /// <summary>
        /// The column rows: name, type, max length, allow null, caption, description
        /// </summary>
        internal DataGridView ColumnsGrid
        {
            get { return gridColumns; }
        }

        /// <summary>
        /// Selects a column's row
        /// </summary>
        public void SelectColumn(string columnName)
        {
            // Matching ignores case; if several rows match, the last one ends up as the current
            // cell.
            foreach (DataGridViewRow row in gridColumns.Rows)
                if (string.Equals(row.Cells["ColumnName"].Value as string, columnName, StringComparison.OrdinalIgnoreCase))
                    gridColumns.CurrentCell = row.Cells["ColumnName"];
        }

        /// <summary>
        /// Adds a row for a new column and selects it
        /// </summary>
        public void AddColumn()
        {
            // Rows.Count includes the empty placeholder row, so with two columns listed the name
            // is NewColumn3. The row has no Tag, so Save treats it as a new column.
            int row = gridColumns.Rows.Add("NewColumn" + gridColumns.Rows.Count, VistaDBType.Int.ToString(), 0, true, "", "");
            gridColumns.CurrentCell = gridColumns.Rows[row].Cells["ColumnName"];
        }

        private static string Cell(DataGridViewRow row, string cell)
        {
            return Convert.ToString(row.Cells[cell].Value);
        }

        /// <summary>
        /// Creates or alters the table as the form shows it; closes the form when that succeeded
        /// </summary>
        internal bool Save()
        {
            // Commits a cell that is still being edited, so that its value is read below.
            gridColumns.EndEdit();
            try
            {
                IVistaDBTableSchema target = alter ? schema : database.NewTable(TableName);
                List<string> kept = new List<string>();
                List<DataGridViewRow> rows = new List<DataGridViewRow>();
                // Rows without a name are ignored, as the placeholder row is; the tagged rows
                // record which original columns stay.
                foreach (DataGridViewRow row in gridColumns.Rows)
                    if (!row.IsNewRow && Cell(row, "ColumnName").Length > 0)
                    {
                        rows.Add(row);
                        if (row.Tag != null)
                            kept.Add((string)row.Tag);
                    }
                if (alter)
                {
                    // Names are collected first and dropped afterwards, so the schema is not
                    // changed while it is being enumerated.
                    List<string> dropped = new List<string>();
                    foreach (IVistaDBColumnAttributes column in target)
                        if (!kept.Contains(column.Name))
                            dropped.Add(column.Name);
                    foreach (string name in dropped)
                        target.DropColumn(name);
                }
                foreach (DataGridViewRow row in rows)
                {
                    string name = Cell(row, "ColumnName");
                    VistaDBType type = (VistaDBType)Enum.Parse(typeof(VistaDBType), Cell(row, "Type"));
                    // A typed length arrives as text, so "50" gives 50; text that is not a number
                    // throws and ends in the error box.
                    int length = Convert.ToInt32(row.Cells["MaxLength"].Value ?? 0);
                    if (row.Tag == null)
                        target.AddColumn(name, type, length);
                    else
                    {
                        target.AlterColumnName((string)row.Tag, name);
                        target.AlterColumnType(name, type, length);
                    }
                    // An AllowNull cell that was never touched counts as true.
                    target.DefineColumnAttributes(name, Convert.ToBoolean(row.Cells["AllowNull"].Value ?? true),
                        Cell(row, "Caption"), Cell(row, "Description"));
                }
                // The name in the box is passed along with the schema to whichever delegate
                // applies.
                bool done = alter ? alterTable(target, TableName) : createTable(target, TableName);
                if (done)
                    Close();
                return done;
            }
            catch (Exception ex)
            {
                Extra.VistaDBErrorBox.Show(ex, Text);
                return false;
            }
        }
    }
}
