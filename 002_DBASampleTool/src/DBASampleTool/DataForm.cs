using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;

namespace DBASampleTool
{
    /// <summary>
    /// Right-hand grid of a table's rows: rows added, edited or deleted in the grid are written to
    /// the table at once (through the database's own connection, so the toolbar's transactions
    /// hold them)
    /// </summary>
    public class DataForm : Form
    {
        private const string RowIdColumn = "__rowid";
        private MainForm mainForm;
        private DataGridView grid;
        private IVistaDBDatabase database;
        private string tableName;
        private DataBaseConfiguration dbConfig;
        private Font nullFont;
        private Color nullColor;
        private bool loading;

        public DataForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            FormBorderStyle = FormBorderStyle.None;
            grid = new DataGridView { Dock = DockStyle.Fill };
            grid.DataError += grid_DataError;
            grid.CellFormatting += grid_CellFormatting;
            Controls.Add(grid);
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
        /// Keeps the current row in the database configuration and unbinds the grid
        /// </summary>
        public void ClearDataBinding()
        {
            if (tableName != null && dbConfig != null && grid.CurrentCell != null)
            {
                TableConfigInfo info = dbConfig[tableName];
                info.RecNo = grid.CurrentCell.RowIndex;
                dbConfig[tableName] = info;
            }
            grid.DataSource = null;
        }

        public void SetDataSource(IVistaDBDatabase database, string tableName, bool isView, bool readOnly, bool optimisticLock,
            string nullText, Font nullFont, Color nullColor, int cacheSize, DataBaseConfiguration dbConfig)
        {
            this.database = database;
            this.tableName = tableName;
            this.dbConfig = dbConfig;
            this.nullFont = nullFont;
            this.nullColor = nullColor;
            grid.ReadOnly = readOnly;
            grid.AllowUserToAddRows = grid.AllowUserToDeleteRows = !readOnly;
            grid.DefaultCellStyle.NullValue = nullText;
            RefreshGrid();
            Show();
            int recNo = dbConfig == null ? 0 : dbConfig[tableName].RecNo;
            if (recNo > 0 && recNo < grid.Rows.Count && grid.Columns.Count > 1)
                grid.CurrentCell = grid.Rows[recNo].Cells[1];
        }

        /// <summary>
        /// Reads the table's rows again
        /// </summary>
        public void RefreshGrid()
        {
            if (database == null || tableName == null)
                return;
            try
            {
                loading = true;
                DataTable table = new DataTable(tableName);
                table.Columns.Add(RowIdColumn, typeof(long));
                foreach (IVistaDBColumnAttributes column in database.TableSchema(tableName))
                    table.Columns.Add(column.Name, column.SystemType);
                List<object[]> rows = new List<object[]>();
                using (IVistaDBTable data = database.OpenTable(tableName, false, true))
                    for (data.First(); !data.EndOfTable; data.Next())
                    {
                        object[] values = new object[table.Columns.Count];
                        values[0] = data.RowId;
                        for (int i = 1; i < values.Length; i++)
                            values[i] = data.Get(table.Columns[i].ColumnName) ?? DBNull.Value;
                        rows.Add(values);
                    }
                // a column holding values its type cannot take shows them as they are stored
                for (int i = 1; i < table.Columns.Count; i++)
                    foreach (object[] values in rows)
                        if (!Fits(values[i], table.Columns[i].DataType))
                        {
                            table.Columns[i].DataType = typeof(object);
                            break;
                        }
                foreach (object[] values in rows)
                    table.Rows.Add(values);
                table.AcceptChanges();
                table.RowChanged += table_RowChanged;
                table.RowDeleting += table_RowDeleting;
                grid.DataSource = table;
                grid.Columns[RowIdColumn].Visible = false;
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Load table data");
            }
            finally
            {
                loading = false;
            }
        }

        private static bool Fits(object value, Type type)
        {
            try
            {
                if (value != DBNull.Value && type != typeof(object))
                    Convert.ChangeType(value, type);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static Dictionary<string, object> Values(DataRow row, bool withNulls)
        {
            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (DataColumn column in row.Table.Columns)
                if (column.ColumnName != RowIdColumn && (withNulls || row[column] != DBNull.Value))
                    values[column.ColumnName] = row[column] == DBNull.Value ? null : row[column];
            return values;
        }

        private void table_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            if (loading || (e.Action != DataRowAction.Add && e.Action != DataRowAction.Change))
                return;
            try
            {
                using (IVistaDBTable data = database.OpenTable(tableName, false, false))
                {
                    if (e.Action == DataRowAction.Add)
                    {
                        loading = true;
                        e.Row[RowIdColumn] = data.Insert(Values(e.Row, false));
                    }
                    else if (data.Seek((long)e.Row[RowIdColumn]))
                        data.Put(Values(e.Row, true));
                }
                e.Row.AcceptChanges();
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Save row");
                BeginInvoke((Action)RefreshGrid);
            }
            finally
            {
                loading = false;
            }
        }

        private void table_RowDeleting(object sender, DataRowChangeEventArgs e)
        {
            if (loading || e.Row.RowState == DataRowState.Added)
                return;
            try
            {
                using (IVistaDBTable data = database.OpenTable(tableName, false, false))
                    if (data.Seek((long)e.Row[RowIdColumn]))
                        data.Delete();
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Delete row");
                BeginInvoke((Action)RefreshGrid);
            }
        }

        // A value that does not fit its column is reported, and the cell keeps being edited.
        private void grid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            MessageBox.Show(this, e.Exception.Message, "Wrong value in " + grid.Columns[e.ColumnIndex].HeaderText,
                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            e.ThrowException = false;
        }

        private void grid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.Value == DBNull.Value || e.Value == null)
            {
                e.CellStyle.Font = nullFont;
                e.CellStyle.ForeColor = nullColor;
            }
        }
    }
}
