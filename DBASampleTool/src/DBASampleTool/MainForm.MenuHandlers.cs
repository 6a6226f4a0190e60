/*
 * Menu, toolbar and context-menu handlers for the main form. Each one checks for an open database
 * or a selected tree node, then calls the VistaDB database object, a child form or a helper, and
 * refreshes the UI. The transaction buttons share ShowTransactionLevel, which reads the nesting
 * level and sets the commit and rollback buttons from it. Rollback also rebuilds the tree and the
 * data grid. Label editing on the tree is switched on only by the view rename command. Printing
 * copies the right panel from the screen into the memoryImage field, which pd_PrintPage draws
 * while the preview dialog is open, and is disposed and nulled afterwards.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using DBASampleTool.Extra;
using System.Drawing.Printing;

namespace DBASampleTool
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Turns off both SQL save commands together. The save handlers also check that sqlForm is
        /// visible before saving.
        /// </summary>
        internal void OnHideSqlWnd()
        {
            saveQueryToolStripMenuItem.Enabled = false;
            toolStripButtonSaveSQL    .Enabled = false;
        }

        private void toolStripButtonOpenQuery_Click(object sender, EventArgs e) { OpenQuery();}

        private void toolStripButtonNewQuery_Click(object sender, EventArgs e) { NewQuery(); }

        private void toolStripButtonSaveSQL_Click(object sender, EventArgs e)
        {
            // When the SQL window is hidden the click is silently ignored.
            if (sqlForm.Visible)
                sqlForm.SaveQuery();
        }

        private void saveQueryToolStripMenuItem_Click_1(object sender, EventArgs e)
        {
            if (sqlForm.Visible)
                sqlForm.SaveQuery();
        }

        private void toolStripButtonStart_Click(object sender, EventArgs e)
        {
            // With no open database, each transaction button does nothing.
            if (database == null)
                return;

            try
            {
                database.BeginTransaction();
                // Refreshes the level label after a successful start, so a level of 0 becomes 1
                // and commit and rollback become enabled. If a VistaDBException is thrown, the
                // label is left unchanged.
                ShowTransactionLevel();
            }
            catch (VistaDBException vex)
            {
                VistaDBErrorBox.Show(vex, "Start Transaction");
            }
        }

        internal void ShowTransactionLevel()
        {
            if (database == null)
                return;
            
            int level = database.NestedTransactionLevel;
            toolStripLabelTransLevel.Text = level.ToString();
            // Level 0 means no open transaction, so both buttons are disabled. After two starts
            // the level is 2 and both stay enabled.
            toolStripButtonRollBack.Enabled = level != 0;
            toolStripButtonCommit.Enabled   = level != 0;
        }

        private void toolStripButtonCommit_Click(object sender, EventArgs e)
        {
            if (database == null)
                return;
            try
            {
                // Refreshes the level after commit, so committing the last open transaction
                // disables commit and rollback again.
                database.CommitTransaction();
                ShowTransactionLevel();
            }
            catch (VistaDBException vex)
            {
                VistaDBErrorBox.Show(vex, "Commit Transaction");
            }
        }

        private void toolStripButtonRollBack_Click(object sender, EventArgs e)
        {
            if (database == null)
                return;
            try
            {
                database.RollbackTransaction();
                ShowTransactionLevel();
                // The rollback may undo schema changes as well as data, so the whole tree is
                // rebuilt. The grid is refreshed only when the data view is the current one.
                FillTreeView();
                if ((currentInfo == TypeOfInfo.Data) && (dataForm != null))
                {
                    dataForm.Activate();                // no data refresh without
                    dataForm.RefreshGrid();
                }
            }
            catch (VistaDBException vex)
            {
                VistaDBErrorBox.Show(vex, "Rollback Transaction");
            }
        }

        private void cmRefresh_Click(object sender, EventArgs e)
        {
            TreeNode node = mainTreeView.SelectedNode;
            // Clears the child nodes first so that refilling them does not add duplicates. At the
            // database level the whole tree is rebuilt instead, and the root node is expanded.
            node.Nodes.Clear();

            if (this.currentInfo == TypeOfInfo.Database)
            {
                FillTreeView();
                if (mainTreeView.Nodes.Count > 0)
                    mainTreeView.Nodes[0].Expand();
            }
            else
                FillTreeViewNode(currentInfo, node);
        }

        private void cmNewDatabase_Click(object sender, EventArgs e) { CreateDatabase(); }
        private void cmAlterConstr_Click(object sender, EventArgs e)
        {
            string constrName = mainTreeView.SelectedNode.Text;
            // The table name is read from the node two levels above the constraint node.
            string tableName  = mainTreeView.SelectedNode.Parent.Parent.Text;
            tableObjectsManagerForm.InitializeForm(TypeOfInfo.Constraints, database, tableName, true, ReadOnly);
            // If the manager form cannot find the constraint by name, nothing is opened for
            // modification.
            if (!tableObjectsManagerForm.SelectCurrentObject(constrName))
                return;
            tableObjectsManagerForm.Modify();
        }
        private void cmAlterFK_Click(object sender, EventArgs e)
        {
            string constrName = mainTreeView.SelectedNode.Text;
            string tableName = null;
            TreeNode parentNode = mainTreeView.SelectedNode.Parent;
            // Under the foreign-key group node, the table is the group's parent. In any other
            // place in the tree, the table is taken from the relationship with the same name. An
            // unknown name aborts the command.
            if (parentNode.Name == KeyFKeys)
                tableName = parentNode.Parent.Text;
            else
            {
                IVistaDBRelationshipInformation rInfo = 
                    database.Relationships[constrName];
                if (rInfo == null)
                    return;
                tableName = rInfo.ForeignTable;
            }
            tableObjectsManagerForm.InitializeForm(TypeOfInfo.ForeignKeys, database, tableName, true, ReadOnly);
            if (!tableObjectsManagerForm.SelectCurrentObject(constrName))
                return;
            tableObjectsManagerForm.Modify();
        }
        private void cmAddColumn_Click(object sender, EventArgs e)
        {
            copySchemaFlag = false;
            // The as-cast yields null when the child form is not a CreateTableForm, and then no
            // column is added.
            CreateTableForm ctForm = (CreateChildForm(TypeOfInfo.Table, true) as CreateTableForm);
            if (ctForm == null)
                return;
            ctForm.AddColumn();
        }

        private void CreateTriggerForm(object sender, EventArgs e) { CreateChildForm(TypeOfInfo.Trigger, false); }
        private void cmDropTrigger_Click(object sender, EventArgs e)
        {
            // Acts only when the selected node is a trigger node; any other selection is ignored.
            if ((mainTreeView.SelectedNode == null) || 
                (mainTreeView.SelectedNode.Name != KeyTrigger))
                return;
            DropTrigger(mainTreeView.SelectedNode.Text);
        }

        private void listViewMain_BeforeLabelEdit(object sender, LabelEditEventArgs e)
        {
            ListView lv = sender as ListView;
            if (lv == null)
                return;
            if ((lv.SelectedItems == null) || (lv.SelectedItems.Count == 0))
                return;
            // Checked items cannot be renamed, so the edit is cancelled when the first selected
            // item is checked.
            e.CancelEdit = lv.SelectedItems[0].Checked;
        }

        private void listViewMain_KeyDown(object sender, KeyEventArgs e)
        {
            // F2 starts label editing by hand, under the same rules as BeforeLabelEdit: LabelEdit
            // must be on, an item must be selected, and it must not be checked.
            if (e.KeyCode != Keys.F2)
                return;

            ListView lv = sender as ListView;
            if ((lv == null) || !lv.LabelEdit)
                return;
            if ((lv.SelectedItems == null) || (lv.SelectedItems.Count == 0))
                return;

            ListViewItem lvi = lv.SelectedItems[0];
            if (lvi.Checked)
                return;

            lvi.BeginEdit();
        }

        // http://support.microsoft.com/default.aspx?scid=kb;EN-US;322160
        // print 
        private void printMainWindowToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Processes pending messages and waits 100 ms, so the window can repaint before its
            // pixels are copied from the screen.
            Application.DoEvents();
            System.Threading.Thread.Sleep(100);
            Graphics mainGraphics      = this.CreateGraphics();
            Size screenSize            = new Size();
            Point panelScreenLocation  = new Point();
            // Both the screen location and the size of the right panel are filled in through the
            // ref arguments.
            GetRightPanelSize(ref panelScreenLocation, ref screenSize);

            // The image is kept in a field, not a local, because pd_PrintPage reads it during
            // printing.
            memoryImage          = new Bitmap(screenSize.Width, screenSize.Height, mainGraphics);
            Graphics memoryGraph = Graphics.FromImage(memoryImage);
            memoryGraph.CopyFromScreen(
                panelScreenLocation.X,
                panelScreenLocation.Y,
                0,
                0,
                screenSize);

            PrintPreviewDialog printPre = new PrintPreviewDialog();
            printPre.TopLevel = true;

            PrintDocument pd = new PrintDocument();
            pd.PrintPage += new PrintPageEventHandler(pd_PrintPage);
            printPre.Document = pd;
            // ShowDialog blocks until the preview closes, and any page rendering in the meantime
            // calls pd_PrintPage. So the bitmap may only be disposed after this line.
            printPre.ShowDialog(this);

            memoryGraph.Dispose();
            mainGraphics.Dispose();
            memoryImage.Dispose();
            memoryImage = null;
            printPre.Close();
            printPre.Dispose();
            pd.Dispose();
        }

        private void pd_PrintPage(object sender, PrintPageEventArgs e)
        {
            // Draws the captured image at its own size, starting at the top-left corner of the
            // page graphics.
            e.Graphics.DrawImage(memoryImage, 0, 0);
        }

        private void cmRenameView_Click(object sender, EventArgs e)
        {
            // Label editing is enabled here, just before the edit starts, and AfterLabelEdit
            // switches it off again.
            mainTreeView.LabelEdit = true;
            TreeNode node          = mainTreeView.SelectedNode;
            if (node == null)
                return;
            node.BeginEdit(); 
        }

        private void mainTreeView_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // A failed rename cancels the edit, so the node keeps its old text. Label editing
            // ends here, so only the view rename command starts it.
            mainTreeView.LabelEdit = false;
            // At this point e.Node.Text still holds the old view name, and e.Label holds the text
            // the user entered.
            e.CancelEdit = !RenameView(e.Node.Text, e.Label);
        }
        private void cmCreateUdf_Click(object sender, EventArgs e) { CreateChildForm(TypeOfInfo.Udfs, false); }
        private void cmAlterUdf_Click(object sender, EventArgs e)  { CreateChildForm(TypeOfInfo.Udfs, true);  }
        /// <summary>
        /// The second argument picks a stored procedure (true) or a user-defined function (false),
        /// as these two handlers use it.
        /// </summary>
        private void cmDropUdf_Click(object sender, EventArgs e)   { DropStoredObject(mainTreeView.SelectedNode.Text, false); }
        private void cmDropSp_Click(object sender, EventArgs e)    { DropStoredObject(mainTreeView.SelectedNode.Text, true);  }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The about form receives the engine's runtime type, and the using block disposes the
            // form when the dialog closes.
            using (AboutForm aboutForm = new AboutForm(engine.GetType()))
            {
                aboutForm.ShowDialog();
            }
        }

        private void repairDatabaseToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // A repair is refused while a database is open, and the user is told to close it
            // first.
            if (database != null)
            {
                MessageBox.Show("Close current database before attempting a repair operation.", WindowTitle);
                return;
            }

            if (MessageBox.Show(
                "This will attempt to repair a database on disk.  This WILL drop constraints, indexes, etc in attempting to rescue the database.  Do not continue without a backup first. Continue?",
                WindowTitle,
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Exclamation) == DialogResult.No)
                return;

            // ClearDatabase runs once the repair call returns, to reset the form's database state.
            RepairDatabaseWithPassword();
            ClearDatabase();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose call (disposing is
            // true), not during finalization.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
