/*
 * Handles tables and views in the main window. It lists a table's or view's properties in the list
 * view and creates or drops indexes, constraints and foreign keys through the shared table-objects
 * form. It creates, alters, renames, tests and drops views by running SQL over short-lived
 * connections to the open database. Altering and renaming read the view's definition, aliases and
 * description through LoadViewsInformation, then recreate the view between BeginTransaction and
 * Commit or Rollback. Several changes end with FillTreeView so the tree matches the database. The
 * file also holds the engine, the access-mode captions and icons, and the Window-menu helpers for
 * child forms.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;
using DBASampleTool.Extra;

namespace DBASampleTool
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// The database engine; every DDA connection of the editor is opened from it
        /// </summary>
        internal static VistaDBEngine engine = VistaDBEngine.Connections;

        /// <summary>
        /// Captions and icons of the access modes, in the order of VistaDBDatabaseOpenMode's values
        /// </summary>
        private static readonly string[] AccessModeStrings =
        {
            "Exclusive Read/Write", "Exclusive Read Only", "Shared Read/Write", "Shared Read Only"
        };

        /// <summary>
        /// Indexed by the same open-mode value as AccessModeStrings, so both arrays must keep four
        /// entries in the same order.
        /// </summary>
        private static readonly Icon[] AccessModeImages =
        {
            SystemIcons.Shield, SystemIcons.Asterisk, SystemIcons.Application, SystemIcons.Information
        };

        #region Child windows
        private void DeleteChildWndFromMainMenu(string name)
        {
            // IndexOfKey gives -1 when no menu item has that name, so removing an item that is
            // already gone does nothing.
            int index = WndtoolStripMenuItem.DropDownItems.IndexOfKey(name);
            if (index >= 0)
                WndtoolStripMenuItem.DropDownItems.RemoveAt(index);
        }

        private void ShowChildForm(object sender, EventArgs e)
        {
            // The clicked menu item's Name is the key into childForms. The as cast gives null when
            // the stored value is null or not a Form, and then nothing is shown.
            Form form = childForms[((ToolStripItem)sender).Name] as Form;
            if (form == null)
                return;
            // Show brings back a hidden form, and Activate gives it focus when it is already
            // visible.
            form.Show();
            form.Activate();
        }
        #endregion

        #region Table
        /// <summary>
        /// Lists the properties of the selected table
        /// </summary>
        private void GetTableProperty()
        {
            // Without a cached schema there is nothing to list, and the list view is left as it
            // was.
            if (currentTableSchema == null)
                return;
            try
            {
                PrepareListView(TypeOfInfo.Table, true);
                listViewMain.Items.Clear();
                int columns = 0;
                // Columns are counted by walking the schema, which is enumerable.
                foreach (IVistaDBColumnAttributes column in currentTableSchema)
                    columns++;
                AddTableRow("Name", currentTableSchema.Name);
                AddTableRow("Columns", columns.ToString());
                // Opening the table is needed only for the row count; every other figure comes
                // from the schema, and the using block closes the table at once. N0 adds group
                // separators, so 12345 shows as 12,345 in an en-US culture.
                using (IVistaDBTable table = database.OpenTable(currentTableSchema.Name, false, true))
                    AddTableRow("Rows", table.RowCount.ToString("N0"));
                AddTableRow("Indexes", currentTableSchema.Indexes.Count.ToString());
                AddTableRow("Constraints", currentTableSchema.Constraints.Count.ToString());
                AddTableRow("Foreign Keys", currentTableSchema.ForeignKeys.Count.ToString());
                AddTableRow("Identities", currentTableSchema.Identities.Count.ToString());
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Table properties");
            }
        }

        private void AddTableRow(string name, string value)
        {
            ListViewItem item = listViewMain.Items.Add(name);
            // Every property row goes into the list view's second group.
            item.Group = listViewMain.Groups[1];
            item.SubItems.Add(value);
        }

        /// <summary>
        /// Drops the selected table after asking; true when it was dropped
        /// </summary>
        private bool DropTable()
        {
            TreeNode node = mainTreeView.SelectedNode;
            // Only a node named KeyTbl is a table, so a folder or an object under a table is
            // refused.
            if (database == null || node == null || node.Name != KeyTbl)
                return false;
            if (MessageBox.Show("Do you want to drop the " + node.Text + " table?", WindowTitle,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                return false;
            try
            {
                database.DropTable(node.Text);
                // The cached schema is cleared so GetTableProperty returns early instead of
                // describing a dropped table.
                currentTableSchema = null;
                return true;
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Drop Table");
                return false;
            }
        }

        /// <summary>
        /// The table of the selected node (the table itself or one of its folders or objects)
        /// </summary>
        private string SelectedTableName()
        {
            // Walks up from the selection until it meets the table node, for example from an index
            // node through its Indexes folder to the table. Returns null when the selection is
            // outside any table.
            for (TreeNode node = mainTreeView.SelectedNode; node != null; node = node.Parent)
                if (node.Name == KeyTbl)
                    return node.Text;
            return null;
        }

        private void AddTableObject(TypeOfInfo info)
        {
            string table = SelectedTableName();
            if (database == null || table == null)
                return;
            // The shared form is reinitialised on each call for the chosen object kind and table
            // before Add runs. The tree is rebuilt afterwards whether or not anything was added.
            tableObjectsManagerForm.InitializeForm(info, database, table, true, ReadOnly);
            tableObjectsManagerForm.Add();
            FillTreeView();
        }

        private void DropTableObject(TypeOfInfo info, string key)
        {
            TreeNode node = mainTreeView.SelectedNode;
            string table = SelectedTableName();
            // The selected node must carry the key of the requested kind, such as KeyIdx for an
            // index, so folders and other kinds of object are ignored.
            if (database == null || table == null || node == null || node.Name != key)
                return;
            tableObjectsManagerForm.Delete(database, table, node.Text, info);
            FillTreeView();
        }

        /// <summary>
        /// Each pair maps a menu action onto the shared add and drop helpers, with its object kind
        /// and tree key.
        /// </summary>
        private void CreateIndex() { AddTableObject(TypeOfInfo.Indexes); }
        private void DropIndex() { DropTableObject(TypeOfInfo.Indexes, KeyIdx); }
        private void CreateConstraint() { AddTableObject(TypeOfInfo.Constraints); }
        private void DropConstraint() { DropTableObject(TypeOfInfo.Constraints, KeyConstr); }
        private void CreateFK() { AddTableObject(TypeOfInfo.ForeignKeys); }
        private void DropFK() { DropTableObject(TypeOfInfo.ForeignKeys, KeyRel); }

        /// <summary>
        /// Runs a DDL statement on the open database; the rows affected, or -1 on failure
        /// </summary>
        internal int RunDDLSQL(string sql)
        {
            try
            {
                using (VistaDBConnection conn = new VistaDBConnection(database))
                {
                    // Callers test the result with >= 0, so any count, including 0, counts as
                    // success, and -1 is reserved for a shown error.
                    conn.Open();
                    using (VistaDBCommand cmd = new VistaDBCommand(sql, conn))
                        return cmd.ExecuteNonQuery();
                }
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, WindowTitle);
                return -1;
            }
        }
        #endregion

        #region Views
        /// <summary>
        /// Lists the selected view's properties (its column aliases in row 4 and its description in
        /// row 5, which the alter form reads) and shows its SELECT in the text box under the list
        /// </summary>
        private void GetViewInformation()
        {
            // The selected node is taken to be the view's own node. LoadViewsInformation(null,
            // false) lists all views, and the loop handles only the row whose name matches.
            string viewName = mainTreeView.SelectedNode.Text;
            PrepareListView(TypeOfInfo.View, true);
            listViewMain.Items.Clear();
            foreach (System.Data.DataRow row in LoadViewsInformation(null, false).Rows)
            {
                if (row["VIEW_NAME"].ToString() != viewName)
                    continue;
                // Called with the view's name, it returns one row per column of the view, which
                // feeds both the column count and the aliases.
                System.Data.DataTable columns = LoadViewsInformation(viewName, false);
                // Row order matters: Aliases is at index 4 and Description at index 5, and the
                // alter form reads them by position.
                string[,] rows =
                {
                    { "Name", viewName }, { "Type", "View" },
                    { "Columns", columns.Rows.Count.ToString() },
                    { "Updatable", "No" }, { "Aliases", ViewAliases(columns) }, { "Description", row["DESCRIPTION"].ToString() }
                };
                // After the loop, item holds the last row added, the Description row.
                ListViewItem item = null;
                for (int i = 0; i < rows.GetLength(0); i++)
                {
                    item = listViewMain.Items.Add(rows[i, 0]);
                    item.Group = listViewMain.Groups[10];
                    item.SubItems.Add(rows[i, 1]);
                }
                PrepareTextBox(row["VIEW_DEFINITION"].ToString(), item);
            }
        }

        /// <summary>
        /// The view's column names, comma separated, when its column list renames the columns of
        /// its SELECT; otherwise empty
        /// </summary>
        private static string ViewAliases(System.Data.DataTable columns)
        {
            List<string> names = new List<string>();
            bool renamed = false;
            foreach (System.Data.DataRow column in columns.Rows)
            {
                names.Add(column["COLUMN_NAME"].ToString());
                // renamed becomes true once any column differs from its base column. For example,
                // columns (Id, Total) over base columns (Id, Amount) give "Id, Total", while (Id,
                // Amount) over the same base give an empty string.
                renamed |= column["COLUMN_NAME"].ToString() != column["BASE_COLUMN_NAME"].ToString();
            }
            return renamed ? string.Join(", ", names.ToArray()) : string.Empty;
        }

        /// <summary>
        /// Shows SQL text under the list, in the text box the view and procedure editors read
        /// </summary>
        private void PrepareTextBox(string text, ListViewItem item)
        {
            // The previous box is removed first, so only one SQL box sits in the panel. The new
            // box is docked at the bottom at half the panel's height and brought to the front of
            // the z-order.
            HideSqlTextBox();
            sqlTextBox = new TextBox();
            sqlTextBox.Multiline = true;
            sqlTextBox.ReadOnly = true;
            sqlTextBox.ScrollBars = ScrollBars.Both;
            sqlTextBox.Height = mainSplitContainer.Panel2.Height / 2;
            sqlTextBox.Dock = DockStyle.Bottom;
            sqlTextBox.Parent = mainSplitContainer.Panel2;
            sqlTextBox.Text = text;
            sqlTextBox.BringToFront();
        }

        /// <summary>
        /// Runs CREATE VIEW, with the column aliases and the description when given
        /// </summary>
        private bool ExecCreateView(string viewName, string aliases, string description, string sqlExpression)
        {
            try
            {
                using (VistaDBConnection conn = new VistaDBConnection(database))
                using (VistaDBCommand cmd = new VistaDBCommand("CREATE VIEW [" + viewName.Replace("]", "]]") + "]"
                    + (string.IsNullOrEmpty(aliases) ? "" : " (" + aliases + ")") + " DESCRIPTION @description AS " + sqlExpression, conn))
                {
                    cmd.Parameters.AddWithValue("@description", description ?? string.Empty);
                    cmd.ExecuteNonQuery();
                    return true;
                }
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Create View");
                return false;
            }
        }

        /// <summary>
        /// Creates the view and shows it in the tree
        /// </summary>
        private bool CreateView(string viewName, string aliases, string description, string sqlExpression)
        {
            if (!ExecCreateView(viewName, aliases, description, sqlExpression))
                return false;
            FillTreeView();
            // The tree is rebuilt so the new view has a node, and that node is then selected.
            // FindViewNode returns null when no node has that text, leaving nothing selected.
            mainTreeView.SelectedNode = FindViewNode(viewName);
            return true;
        }

        private TreeNode FindViewNode(string viewName)
        {
            // Searches only the Views folder under the first root node, and matches the text
            // exactly.
            foreach (TreeNode node in mainTreeView.Nodes[0].Nodes[KeyViews].Nodes)
                if (node.Text == viewName)
                    return node;
            return null;
        }

        /// <summary>
        /// Replaces the view's definition (drop and create in one transaction)
        /// </summary>
        private bool AlterView(string viewName, string aliases, string description, string sqlExpression)
        {
            database.BeginTransaction();
            // The drop runs first and the create second. The && skips the create when the drop
            // fails, and either failure leads to rollback instead of commit.
            bool done = RunDDLSQL("DROP VIEW [" + viewName.Replace("]", "]]") + "]") >= 0
                && ExecCreateView(viewName, aliases, description, sqlExpression);
            if (done)
                database.CommitTransaction();
            else
                database.RollbackTransaction();
            FillTreeView();
            return done;
        }

        /// <summary>
        /// Runs the view's query; the number of rows it returns, or -1 when it fails
        /// </summary>
        private int TestView(string queryText)
        {
            try
            {
                using (VistaDBConnection conn = new VistaDBConnection(database))
                {
                    // The adapter fills a DataTable, so the whole result is read just to count its
                    // rows. A query returning no rows gives 0, which is distinct from -1 for an
                    // error.
                    System.Data.DataTable table = new System.Data.DataTable();
                    using (VistaDBCommand cmd = new VistaDBCommand(queryText, conn))
                    using (VistaDBDataAdapter adapter = new VistaDBDataAdapter(cmd))
                        adapter.Fill(table);
                    return table.Rows.Count;
                }
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Test View");
                return -1;
            }
        }

        /// <summary>
        /// Gives the view a new name, with its definition, aliases and description (the tree
        /// node's label edit shows the new name)
        /// </summary>
        private bool RenameView(string oldName, string newName)
        {
            // An empty name, or one equal to the old name, is refused before the database is
            // touched.
            if (string.IsNullOrEmpty(newName) || newName == oldName)
                return false;
            foreach (System.Data.DataRow row in LoadViewsInformation(null, false).Rows)
                if (row["VIEW_NAME"].ToString() == oldName)
                {
                    string aliases = ViewAliases(LoadViewsInformation(oldName, false));
                    database.BeginTransaction();
                    // Here the new view is created before the old one is dropped, the reverse of
                    // AlterView's order, and && skips the drop when the create fails.
                    bool done = ExecCreateView(newName, aliases, row["DESCRIPTION"].ToString(), row["VIEW_DEFINITION"].ToString())
                        && RunDDLSQL("DROP VIEW [" + oldName.Replace("]", "]]") + "]") >= 0;
                    if (done)
                        database.CommitTransaction();
                    else
                        database.RollbackTransaction();
                    return done;
                }
            // False when no view named oldName exists.
            return false;
        }

        private void CreateViewForm(object sender, EventArgs e)
        {
            if (database == null)
                return;
            // One handler serves both menu items. The sender's caption decides between altering
            // and creating, and altering needs a selected view node.
            bool alter = ((ToolStripItem)sender).Text == alterViewToolStripMenuItem.Text;
            if (alter && (mainTreeView.SelectedNode == null || mainTreeView.SelectedNode.Name != KeyView))
                return;
            CreateChildForm(TypeOfInfo.View, alter);
        }

        private void DropView(object sender, EventArgs e)
        {
            TreeNode node = mainTreeView.SelectedNode;
            if (database == null || node == null || node.Name != KeyView)
                return;
            if (MessageBox.Show("Do you want to drop the " + node.Text + " view?", WindowTitle,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                return;
            // The tree is rebuilt only when the drop reports success.
            if (RunDDLSQL("DROP VIEW [" + node.Text.Replace("]", "]]") + "]") >= 0)
                FillTreeView();
        }
        #endregion
    }
}
