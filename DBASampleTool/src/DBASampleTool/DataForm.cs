using System;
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
    /// Right-hand grid of a table's rows, through the engine's row access: a value changed or a row
    /// deleted in the grid is written to the table at once, a row added (Add Row) when the grid
    /// leaves it; null cells show the chosen text, font and colour
    /// </summary>
    public class DataForm : Form
    {
        private MainForm mainForm;
        private DataGridView grid;
        private ToolStripButton addRowButton;
        private ToolStripButton deleteRowButton;
        private IVistaDBDatabase database;
        private string tableName;
        private DataBaseConfiguration dbConfig;
        private string nullText;
        private Font nullFont;
        private Color nullColor;

        /// <summary>
        /// The row id of each row read from the table, by which changes find their row; a row
        /// not in it is new
        /// </summary>
        private Dictionary<DataRow, long> rowIds = new Dictionary<DataRow, long>();
        private bool saving;

        public DataForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            FormBorderStyle = FormBorderStyle.None;
            // Rows are added and deleted from the tool strip, not from the grid's new row and Delete
            // key (which Mono's grid mishandles on a bound table).
            grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false };
            grid.DataError += GridDataError;
            grid.CellPainting += GridCellPainting;
            grid.RowEnter += delegate(object sender, DataGridViewCellEventArgs e) { InsertNewRows(e.RowIndex); };
            // leaving the data view (another tree node, closing the database) writes a new row too
            // and keeps the current row
            VisibleChanged += delegate { if (!Visible && Rows != null) { grid.EndEdit(); SaveChanges(); KeepCurrentRow(); } };
            ToolStrip toolStrip = new ToolStrip();
            addRowButton = new ToolStripButton("Add Row", null, delegate { AddRow(); });
            deleteRowButton = new ToolStripButton("Delete Row", null, delegate { DeleteRow(); });
            toolStrip.Items.Add(addRowButton);
            toolStrip.Items.Add(deleteRowButton);
            Controls.Add(grid);
            Controls.Add(toolStrip);
        }

        /// <summary>
        /// The rows shown
        /// </summary>
        internal DataTable Rows
        {
            get { return grid.DataSource as DataTable; }
        }

        internal DataGridView Grid
        {
            get { return grid; }
        }

        /// <summary>
        /// Writes what is pending and unbinds the grid; the current row is kept in the database
        /// configuration
        /// </summary>
        public void ClearDataBinding()
        {
            if (Rows != null)
            {
                grid.EndEdit();
                SaveChanges();
                KeepCurrentRow();
            }
            grid.DataSource = null;
        }

        private void KeepCurrentRow()
        {
            if (dbConfig != null && grid.CurrentCell != null)
            {
                TableConfigInfo info = dbConfig[tableName];
                info.RecNo = grid.CurrentCell.RowIndex;
                dbConfig[tableName] = info;
            }
        }

        public void SetDataSource(IVistaDBDatabase database, string tableName, bool isView, bool readOnly, bool optimisticLock,
            string nullText, Font nullFont, Color nullColor, int cacheSize, DataBaseConfiguration dbConfig)
        {
            this.database = database;
            this.tableName = tableName;
            this.dbConfig = dbConfig;
            this.nullText = nullText;
            this.nullFont = nullFont;
            this.nullColor = nullColor;
            grid.ReadOnly = readOnly || isView;
            addRowButton.Enabled = !grid.ReadOnly;
            deleteRowButton.Enabled = !grid.ReadOnly;
            RefreshGrid();
            Show();
            if (dbConfig != null && Rows != null)
            {
                int recNo = dbConfig[tableName].RecNo;
                if (recNo > 0 && recNo < grid.Rows.Count)
                    grid.CurrentCell = grid.Rows[recNo].Cells[grid.CurrentCell == null ? 0 : grid.CurrentCell.ColumnIndex];
            }
        }

        /// <summary>
        /// Reads the table's rows again (through the engine's row access; the column types come
        /// from the table's SQL)
        /// </summary>
        public void RefreshGrid()
        {
            if (database == null || tableName == null)
                return;
            try
            {
                DataTable table = new DataTable(tableName);
                using (VistaDBConnection conn = new VistaDBConnection(database))
                using (VistaDBCommand cmd = new VistaDBCommand("SELECT * FROM " + QuotedTable + " WHERE 0 = 1", conn))
                using (VistaDBDataAdapter adapter = new VistaDBDataAdapter(cmd))
                    adapter.Fill(table);
                rowIds = new Dictionary<DataRow, long>();
                using (IVistaDBTable data = database.OpenTable(tableName, false, true))
                    for (data.First(); !data.EndOfTable; data.Next())
                    {
                        DataRow row = table.NewRow();
                        foreach (DataColumn column in table.Columns)
                            row[column] = data.Get(column.ColumnName) ?? DBNull.Value;
                        table.Rows.Add(row);
                        rowIds[row] = data.RowId;
                    }
                table.AcceptChanges();
                table.ColumnChanging += TableColumnChanging;
                table.RowDeleting += TableRowDeleting;
                grid.DataSource = table;
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Load table data");
            }
        }

        private string QuotedTable
        {
            get { return "[" + tableName.Replace("]", "]]") + "]"; }
        }

        /// <summary>
        /// Adds an empty row at the end of the grid and makes it current
        /// </summary>
        internal void AddRow()
        {
            if (Rows == null || grid.ReadOnly)
                return;
            Rows.Rows.Add(Rows.NewRow());
            grid.CurrentCell = grid.Rows[grid.Rows.Count - 1].Cells[0];
        }

        /// <summary>
        /// Deletes the current row from the grid and the table; the engine's message when it
        /// refuses
        /// </summary>
        internal void DeleteRow()
        {
            if (Rows == null || grid.ReadOnly || grid.CurrentRow == null || !(grid.CurrentRow.DataBoundItem is DataRowView))
                return;
            try
            {
                ((DataRowView)grid.CurrentRow.DataBoundItem).Delete();
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Delete row");
            }
        }

        // A value changed in a row read from the table is written at once; a value the engine
        // refuses is not taken (the grid's error handler shows the engine's message).
        private void TableColumnChanging(object sender, DataColumnChangeEventArgs e)
        {
            long rowId;
            if (saving || !rowIds.TryGetValue(e.Row, out rowId))
                return;
            using (IVistaDBTable data = database.OpenTable(tableName, false, false))
                if (data.Seek(rowId))
                    data.Put(new Dictionary<string, object> { { e.Column.ColumnName, e.ProposedValue == DBNull.Value ? null : e.ProposedValue } });
        }

        // A row deleted in the grid is deleted from the table; a refused delete keeps the row.
        private void TableRowDeleting(object sender, DataRowChangeEventArgs e)
        {
            long rowId;
            if (saving || !rowIds.TryGetValue(e.Row, out rowId))
                return;
            using (IVistaDBTable data = database.OpenTable(tableName, false, false))
                if (data.Seek(rowId))
                    data.Delete();
            rowIds.Remove(e.Row);
        }

        /// <summary>
        /// Writes the rows added in the grid (when it leaves them, and before the grid is unbound)
        /// </summary>
        internal void SaveChanges()
        {
            InsertNewRows(-1);
        }

        // Inserts each new row with a value but the one at the grid's current row; a row the engine refuses
        // stays in the grid, with the engine's message shown.
        private void InsertNewRows(int currentRow)
        {
            DataTable table = Rows;
            if (saving || table == null || database == null || database.IsClosed)
                return;
            DataRow current = currentRow >= 0 && currentRow < grid.Rows.Count && grid.Rows[currentRow].DataBoundItem is DataRowView
                ? ((DataRowView)grid.Rows[currentRow].DataBoundItem).Row : null;
            saving = true;
            try
            {
                using (IVistaDBTable data = database.OpenTable(tableName, false, false))
                    foreach (DataRow row in table.Select())
                        if (row != current && !rowIds.ContainsKey(row) && Array.Exists(row.ItemArray, value => value != DBNull.Value))
                            try
                            {
                                Insert(data, row);
                            }
                            catch (VistaDBException ex)
                            {
                                Extra.VistaDBErrorBox.Show(ex, "Save table data");
                            }
            }
            finally
            {
                saving = false;
            }
        }

        // Inserts the row's non-null values, then reads the row back (identity and default values).
        private void Insert(IVistaDBTable data, DataRow row)
        {
            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (DataColumn column in row.Table.Columns)
                if (row[column] != DBNull.Value)
                    values[column.ColumnName] = row[column];
            rowIds[row] = data.Insert(values);
            foreach (DataColumn column in row.Table.Columns)
                row[column] = data.Get(column.ColumnName) ?? DBNull.Value;
            row.AcceptChanges();
        }

        // Null cells show the chosen text, in the chosen font and colour.
        private void GridCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || e.Value != DBNull.Value)
                return;
            e.Paint(e.ClipBounds, e.PaintParts & ~DataGridViewPaintParts.ContentForeground);
            TextRenderer.DrawText(e.Graphics, nullText, nullFont ?? e.CellStyle.Font, e.CellBounds, nullColor,
                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            e.Handled = true;
        }

        // A value the column cannot take (wrong type, or refused by the engine) is reported, and
        // the cell stays in edit.
        private void GridDataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            string column = e.ColumnIndex >= 0 ? grid.Columns[e.ColumnIndex].HeaderText : string.Empty;
            MessageBox.Show(this, "Invalid value for column " + column + ": " + Extra.VistaDBErrorBox.Text(e.Exception), "Table data",
                MessageBoxButtons.OK, MessageBoxIcon.Error);
            e.Cancel = true;
        }
    }
}
