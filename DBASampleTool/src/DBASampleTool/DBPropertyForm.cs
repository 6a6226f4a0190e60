/*
 * Shows a two-column property list for MainForm's open database, refilled by UpdateInfo, with a
 * strip at the bottom holding a label and a progress bar for packing. ShowPackingStatus resets and
 * reveals the strip, OnPackInfo moves it as the engine reports progress, and HidePackingStatus
 * hides it again.
 */
using System;
using System.IO;
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Right-hand panel with the open database's information, and the pack status while packing
    /// </summary>
    public class DBPropertyForm : Form
    {
        private MainForm mainForm;
        private ListView listViewInfo;
        private Label labelPack;
        private ProgressBar progressPack;

        public DBPropertyForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            FormBorderStyle = FormBorderStyle.None;
            listViewInfo = new ListView { View = View.Details, Dock = DockStyle.Fill, FullRowSelect = true };
            listViewInfo.Columns.Add("Property", 160);
            listViewInfo.Columns.Add("Value", 400);
            Panel panelPack = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            labelPack = new Label { Text = "Packing database...", Left = 4, Top = 6, Width = 200, Visible = false };
            progressPack = new ProgressBar { Left = 210, Top = 4, Width = 200, Maximum = 100, Visible = false };
            panelPack.Controls.Add(labelPack);
            panelPack.Controls.Add(progressPack);
            // The list is added before the bottom-docked panel, so the panel takes its strip first
            // and the list fills what is left.
            Controls.Add(listViewInfo);
            Controls.Add(panelPack);
        }

        /// <summary>
        /// The rows shown: property and value
        /// </summary>
        internal ListView InfoList
        {
            get { return listViewInfo; }
        }

        public void UpdateInfo()
        {
            listViewInfo.Items.Clear();
            IVistaDBDatabase database = mainForm.database;
            // The list has already been cleared, so with no database or a closed one it stays
            // empty.
            if (database == null || database.IsClosed)
                return;
            AddRow("Name", database.Name);
            AddRow("Description", database.Description);
            // The size is read from the file at the path held in Name. N0 groups the digits, so
            // 1234567 shows as 1,234,567 under an English culture.
            AddRow("Size", new FileInfo(database.Name).Length.ToString("N0") + " bytes");
            AddRow("Page size", database.PageSize + " KB");
            AddRow("Culture", database.Culture.Name + " (" + database.Culture.LCID + ")");
            AddRow("Case sensitive", database.CaseSensitive.ToString());
            AddRow("Encrypted", mainForm.IsDbEncrypted.ToString());
            AddRow("Access mode", database.Mode.ToString());
            AddRow("Tables", database.GetTableNames().Count.ToString());
            AddRow("Transaction level", database.NestedTransactionLevel.ToString());
        }

        private void AddRow(string name, string value)
        {
            listViewInfo.Items.Add(new ListViewItem(new string[] { name, value }));
        }

        public void ShowPackingStatus()
        {
            progressPack.Value = 0;
            labelPack.Visible = progressPack.Visible = true;
            // Refresh paints the reset strip at once instead of waiting for the next pass of the
            // message loop.
            Refresh();
        }

        public void HidePackingStatus()
        {
            labelPack.Visible = progressPack.Visible = false;
        }

        /// <summary>
        /// The engine's progress callback while packing
        /// </summary>
        public void OnPackInfo(string operation, int progress)
        {
            labelPack.Text = operation + ": " + progress + "%";
            // The label shows the raw figure, but the bar is clamped to 0–100 because a
            // ProgressBar throws on a value outside its range. For example, 120 sets the bar to
            // 100 while the label reads 120%.
            progressPack.Value = Math.Max(0, Math.Min(100, progress));
            // Processes pending window messages so the label and bar repaint between callbacks.
            Application.DoEvents();
        }
    }
}
