/*
 * Borderless query pane. The toolbar button, or F5 in the query box, runs the query text against
 * the database passed to SetConnection, putting returned rows in the grid and a row count or error
 * text in the message box. Queries are loaded from and saved to files. queryFileName remembers the
 * current file, so later saves overwrite it without asking, and ClearForm forgets it. Hiding the
 * pane tells MainForm through OnHideSqlWnd.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;

namespace DBASampleTool
{
    /// <summary>
    /// Right-hand SQL window: query text, run, results grid and messages; queries are kept in
    /// .vsql5 files
    /// </summary>
    public class SQLForm : Form
    {
        private MainForm mainForm;
        private IVistaDBDatabase database;
        private DataBaseConfiguration dbConfig;
        /// <summary>
        /// Null until a file is loaded or saved; while it is null, SaveQuery asks for a name.
        /// </summary>
        private string queryFileName;
        private TextBox textBoxQuery;
        private DataGridView gridResults;
        private TextBox textBoxMessages;

        public SQLForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            FormBorderStyle = FormBorderStyle.None;
            ToolStrip toolStrip = new ToolStrip();
            toolStrip.Items.Add("Run (F5)", null, delegate { RunQuery(); });
            textBoxQuery = new TextBox { Multiline = true, Dock = DockStyle.Top, Height = 150, ScrollBars = ScrollBars.Both, AcceptsTab = true };
            gridResults = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
            textBoxMessages = new TextBox { Multiline = true, Dock = DockStyle.Bottom, Height = 60, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
            // The order of these adds matters for docking: the controls added last dock first. The
            // toolbar and query box therefore take the top, the messages the bottom, and the grid
            // fills what is left.
            Controls.Add(gridResults);
            Controls.Add(textBoxMessages);
            Controls.Add(textBoxQuery);
            Controls.Add(toolStrip);
            // VisibleChanged fires on both show and hide; only a hide is passed on to the main
            // form.
            VisibleChanged += delegate { if (!Visible) mainForm.OnHideSqlWnd(); };
            // F5 is caught only while the query box has focus; the toolbar button covers the other
            // cases.
            textBoxQuery.KeyDown += delegate(object sender, KeyEventArgs e) { if (e.KeyCode == Keys.F5) RunQuery(); };
        }

        /// <summary>
        /// The query text
        /// </summary>
        internal string QueryText
        {
            get { return textBoxQuery.Text; }
            set { textBoxQuery.Text = value; }
        }

        /// <summary>
        /// The messages of the last run
        /// </summary>
        internal string Messages
        {
            get { return textBoxMessages.Text; }
        }

        /// <summary>
        /// The rows the last query returned
        /// </summary>
        internal DataTable Results
        {
            // The as-cast yields null before any successful run and after ClearForm.
            get { return gridResults.DataSource as DataTable; }
        }

        /// <summary>
        /// This must be called before RunQuery, which otherwise reports that no database is open.
        /// </summary>
        public void SetConnection(IVistaDBDatabase database, DataBaseConfiguration dbConfig)
        {
            this.database = database;
            this.dbConfig = dbConfig;
        }

        public void ClearForm()
        {
            queryFileName = null;
            textBoxQuery.Clear();
            textBoxMessages.Clear();
            gridResults.DataSource = null;
        }

        public void LoadQueryFromFile(string fileName)
        {
            // File errors are not caught here and reach the caller; the file name is recorded only
            // after the read succeeds.
            textBoxQuery.Text = File.ReadAllText(fileName);
            queryFileName = fileName;
        }

        /// <summary>
        /// Cancelling the dialog leaves both the query text and the current file name unchanged.
        /// </summary>
        public void LoadQuery()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = "Query files (*.vsql5)|*.vsql5|All Files (*.*)|*.*";
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    LoadQueryFromFile(dlg.FileName);
            }
        }

        public void SaveQuery()
        {
            // The first save asks for a name, and DefaultExt appends .vsql5 when the name has no
            // extension. Cancelling returns without writing anything.
            if (queryFileName == null)
            {
                using (SaveFileDialog dlg = new SaveFileDialog())
                {
                    dlg.Filter = "Query files (*.vsql5)|*.vsql5|All Files (*.*)|*.*";
                    dlg.DefaultExt = "vsql5";
                    if (dlg.ShowDialog(this) != DialogResult.OK)
                        return;
                    queryFileName = dlg.FileName;
                }
            }
            // Replaces the whole file with the current query text.
            File.WriteAllText(queryFileName, textBoxQuery.Text);
        }

        /// <summary>
        /// Runs the query on the open database: rows go to the grid, the count to the messages
        /// </summary>
        internal void RunQuery()
        {
            // Cleared first so old output is never taken for this run's; the grid, by contrast,
            // keeps its old rows until a run succeeds.
            textBoxMessages.Clear();
            if (database == null)
            {
                textBoxMessages.Text = "No database is open.";
                return;
            }
            try
            {
                DataTable table = new DataTable();
                // Each run wraps the already open database object in a new connection and disposes
                // it when the run ends.
                using (VistaDBConnection conn = new VistaDBConnection(database))
                {
                    conn.Open();
                    using (VistaDBCommand cmd = new VistaDBCommand(textBoxQuery.Text, conn))
                    using (VistaDBDataReader reader = cmd.ExecuteReader())
                    {
                        // FieldCount is read before Load, which consumes the reader. A count of 0
                        // means the statement returned no result set, so the count of affected
                        // rows is reported instead, for example "3 row(s) affected" for an update
                        // of three rows. Math.Max turns a negative count into 0.
                        bool hasRows = reader.FieldCount > 0;
                        table.Load(reader);
                        textBoxMessages.Text = hasRows
                            ? table.Rows.Count + " row(s) returned"
                            : Math.Max(0, reader.RecordsAffected) + " row(s) affected";
                    }
                }
                // Reached only after success, so a failed query leaves the previous results on
                // show.
                gridResults.DataSource = table;
            }
            catch (VistaDBException ex)
            {
                // Only engine exceptions are shown as text in the messages box; any other
                // exception passes to the caller.
                textBoxMessages.Text = Extra.VistaDBErrorBox.Text(ex);
            }
        }
    }
}
