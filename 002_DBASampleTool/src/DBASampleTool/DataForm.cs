using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;

namespace DBASampleTool
{
    /// <summary>
    /// Right-hand grid of a table's rows
    /// </summary>
    public class DataForm : Form
    {
        private MainForm mainForm;
        private DataGridView grid;
        private IVistaDBDatabase database;
        private string tableName;

        public DataForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            FormBorderStyle = FormBorderStyle.None;
            grid = new DataGridView { Dock = DockStyle.Fill };
            Controls.Add(grid);
        }

        /// <summary>
        /// The rows shown
        /// </summary>
        internal DataTable Rows
        {
            get { return grid.DataSource as DataTable; }
        }

        public void ClearDataBinding()
        {
            grid.DataSource = null;
        }

        public void SetDataSource(IVistaDBDatabase database, string tableName, bool isView, bool readOnly, bool optimisticLock,
            string nullText, Font nullFont, Color nullColor, int cacheSize, DataBaseConfiguration dbConfig)
        {
            this.database = database;
            this.tableName = tableName;
            grid.ReadOnly = readOnly;
            grid.DefaultCellStyle.NullValue = nullText;
            RefreshGrid();
            Show();
        }

        public void RefreshGrid()
        {
            if (database == null || tableName == null)
                return;
            try
            {
                DataTable table = new DataTable(tableName);
                using (VistaDBConnection conn = new VistaDBConnection(database))
                {
                    conn.Open();
                    using (VistaDBCommand cmd = new VistaDBCommand("SELECT * FROM [" + tableName.Replace("]", "]]") + "]", conn))
                    using (VistaDBDataAdapter adapter = new VistaDBDataAdapter(cmd))
                        adapter.Fill(table);
                }
                grid.DataSource = table;
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Load table data");
            }
        }
    }
}
