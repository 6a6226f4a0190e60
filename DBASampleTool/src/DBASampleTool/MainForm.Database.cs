/*
 * Handles the database side of the main window: opening, creating, packing, repairing and
 * re-opening a VistaDB database through the shared `connection`. It also switches the right-hand
 * panel between the property list, data, SQL, view and table-object editors, and routes menu and
 * toolbar clicks to these operations. The open database, file name, password, access mode and
 * isolated-storage flag live in form fields that every operation reads. The recent-files list, the
 * `childForms` dictionary and `currentInfo` (which panel is showing) are kept in step as databases
 * open and close. `SetDDAConnectionParameters` or a file dialog must fill `fileName` before
 * `OpenDatabase(false)` or a repair can use it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;
using Syst=System.Diagnostics;
using System.Security;


namespace DBASampleTool
{   
    public partial class MainForm : Form
    {      
        /// <summary>
        /// Repairs a database file chosen by the user, but only when no database is open. It first
        /// opens the file in a loop to settle on a working password, then hands the file name and
        /// that password to `RepairDatabase`.
        /// </summary>
        public void RepairDatabaseWithPassword()
        {
            // A repair needs the file to itself, so any database already held by the form blocks
            // it.
            if (database != null)
            {
                MessageBox.Show("Close current database before attempting a repair operation.", WindowTitle);
                return;
            }

            using (OpenFileDialog openDialog = new OpenFileDialog())
            {
                openDialog.Title = "Choose Database to attempt Repair";
                openDialog.FileName = string.Empty;
                openDialog.Filter = "Database files (*.vdb5)|*.vdb5|All Files (*.*)|*.*";
                openDialog.FilterIndex = 0;
                openDialog.InitialDirectory = Directory.GetCurrentDirectory();
                if (openDialog.ShowDialog() != DialogResult.OK)
                {
                    MessageBox.Show("Canceled without selecting a database.  No pack operation will be performed", WindowTitle);
                    return;
                }
                // The extension test is exact and case-sensitive, so a file named "X.VDB5" is
                // rejected as well.
                if (Path.GetExtension(openDialog.FileName) != ".vdb5")
                {
                    MessageBox.Show("Not a VistaDB database.  No pack operation will be performed", "Error");
                    return;
                }   
                fileName = openDialog.FileName;
            }

            // The open loop exists only to find a usable password. Error 116 prompts for one and
            // tries again; error 50 reports the format change and gives up. Any other failure
            // leaves the loop with the password as it stands, and the repair is still attempted.
            bool OpenDb = false;
            while (!OpenDb)
            {
                try
                {
                    if (isolatedStorage)
                        database = connection.OpenIsolatedDatabase(fileName, AccessMode, password);
                    else
                        database = connection.OpenDatabase(fileName, AccessMode, password);
                    OpenDb = true;
                }
                catch (VistaDBException ex)
                {
                    if (ex.Contains(116))
                    {
                        using (PasswordInputForm PasswordForm = new PasswordInputForm())
                        {
                            if (PasswordForm.ShowDialog() != DialogResult.OK)
                                return;
                            // An empty entry is stored as null, so "no password" is passed as null
                            // rather than "".
                            password = PasswordForm.Password.Equals(string.Empty) ? null : PasswordForm.Password;
                        }
                    }
                    else if (ex.Contains(50))
                    {
                        Extra.VistaDBErrorBox.Show(ex, this, "Open database first - format has changed.");
                        return;
                    }
                    else
                        break;
                }
                catch
                {
                    break;
                }
            }

            // Runs after the open attempt, whether or not it succeeded, and before the repair.
            this.ClearDatabase(true);

            this.CloseAllWindows();

            // The result only chooses which message to show. Nothing here reopens the repaired
            // database.
            bool bSucceeded = RepairDatabase(fileName, password);
            if (!bSucceeded)
                MessageBox.Show("Database could not be repaired.", WindowTitle);
            else
                MessageBox.Show("Database appears to be repaired, some indexes or other non table data may have been dropped to repair the database.", WindowTitle);

            this.ClearDatabase(false);
        }
        
        /// <summary>
        /// Packs the database. With nothing open, it passes control to
        /// `PackDatabaseHandlePassword`. With a database open, it reuses that database's page size,
        /// culture, case sensitivity and description, and passes the current password as both old
        /// and new, so only the file layout changes.
        /// </summary>
        public void PackDatabase()
        {
            if (database == null)
            {
                PackDatabaseHandlePassword();
                return;
            }

            // The file can disappear while the form still holds a database object; in that case
            // nothing is packed.
            if (!File.Exists(fileName))
                return;

            this.CloseAllWindows();

            // Selecting the root node before packing moves the view off any table node that refers
            // to objects inside the file.
            if (mainTreeView.Nodes.Count > 0)
                mainTreeView.SelectedNode = mainTreeView.Nodes[0];

            this.PackDatabase(fileName, password, password, database.PageSize, database.Culture.LCID, database.CaseSensitive, database.Description, true);
        }

        /// <summary>
        /// Shows the create-database dialog in edit mode, filled from the open database, then
        /// applies the edited settings by packing the file with them. The description is written to
        /// the open database directly, while page size, culture and case sensitivity take effect
        /// only through the pack.
        /// </summary>
        public void ChangeDBProperties()
        {
            try
            {
                // Needs both a connection and an open database; otherwise nothing happens.
                if (connection == null || database == null) return;

                mainTreeView.SelectedNode = mainTreeView.Nodes[0];
                using (CreateDBForm createDB = new CreateDBForm())
                {
                    createDB.SetEditMode();
                    createDB.FileName = fileName;
                    createDB.PageSize = database.PageSize;
                    createDB.Description = database.Description;
                    createDB.CaseSensitive = database.CaseSensitive;
                    createDB.Password = password;
                    createDB.LCID = database.Culture.LCID;

                    if (createDB.ShowDialog() == DialogResult.Cancel)
                        return;

                    database.Description = createDB.Description;
                    // The password is passed unchanged as both old and new, so this path never
                    // changes it. The last argument is false here, while `PackDatabase()` passes
                    // true.
                    PackDatabase (fileName, password, password, createDB.PageSize, createDB.LCID, createDB.CaseSensitive, createDB.Description, false);
                    MessageBox.Show("Database properties was successfully changed", WindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (VistaDBException ve)
            {
                Extra.VistaDBErrorBox.Show(ve, WindowTitle);
            }
            catch (Exception ex)
            {
                Syst.Debug.Assert(false, "Unhandled exception happened in ChangeDBProperties  method");
                ClearDatabase();
            }
        }

        /// <summary>
        /// Stores connection settings for a later `OpenDatabase(false)` without opening anything.
        /// The name is turned into a full path against the current working directory at the time of
        /// the call.
        /// </summary>
        public void SetDDAConnectionParameters(string dbName, string pwd, VistaDBDatabaseOpenMode mode, bool isolatedStorage)
        {
            fileName = Path.GetFullPath(dbName);
            password = pwd;
            AccessMode = mode;
            this.isolatedStorage = isolatedStorage;
        }


        /// <summary>
        /// Opens the database and, on success, wires it into the UI. Returns true only when the
        /// open and the follow-up setup both finish. With `showDialog` false the dialog is never
        /// shown, its file name stays empty and passes the ".vsql5" check, and the path already in
        /// `fileName` is used.
        /// </summary>
        public bool OpenDatabase(bool showDialog)
        {
            bool firstAttempt, result = false;
            using (OpenFileDialog openDialog = new OpenFileDialog())
            {
                openDialog.FileName = string.Empty;
                openDialog.Filter = "Database files (*.vdb5)|*.vdb5|All Files (*.*)|*.*";
                openDialog.FilterIndex = 0;
                openDialog.InitialDirectory = Directory.GetCurrentDirectory();

                if (showDialog && openDialog.ShowDialog() != DialogResult.OK)
                    return result;

                // A ".vsql5" file selected in the dialog makes the method return false without
                // touching the current database.
                if (Path.GetExtension(openDialog.FileName) == ".vsql5")
                    return result;

                if (showDialog)
                    fileName = openDialog.FileName;

                // The previous database is cleared before any open attempt, so a failed open
                // leaves the form with no database.
                ClearDatabase();

                firstAttempt = true;
                // Loops until the open succeeds or an error path breaks out. Password prompts and
                // the pack-and-retry path both come back here for another attempt.
                while (true)
                {
                    try
                    {
                        if (isolatedStorage)
                            database = connection.OpenIsolatedDatabase(fileName, AccessMode, password);
                        else
                            database = connection.OpenDatabase(fileName, AccessMode, password);                        

                        // These setup steps are inside the try, so a VistaDB error thrown by any
                        // of them is handled like an open error.
                        UpdateAccessModeComboBox();
                        this.Text = Path.GetFileName(fileName) + " - VistaDB Table Editor";

                        // Attaches `eventHandler` to the new database before the tree and
                        // configuration are loaded.
                        database.SetDDAEventDelegate(eventHandler);

                        ShowTransactionLevel();

                        OnDatabaseManipulation(true, ReadOnly);

                        if (autoOpenConfigFile)
                            LoadDBConfiguration(false);

                        FillTreeView();

                        // Moves the path to the front of the recent-files menu only after
                        // everything above succeeded.
                        UpdateLastPathsArray(fileName, true);

                        // Makes the database folder the working directory, which relative paths in
                        // later dialogs and file actions then use.
                        try
                        {
                            Directory.SetCurrentDirectory (Path.GetDirectoryName(Path.GetFullPath(fileName)));
                        }
                        catch (ArgumentException e1)
                        {                            
                            // `Environment.CurrentDirectory` returns the current working
                            // directory, so this sets the directory to the value it already has
                            // and leaves it unchanged.
                            Directory.SetCurrentDirectory(Environment.CurrentDirectory);
                        }

                        result = true;
                        break;
                    }
                    catch (VistaDBException ex)
                    {
                        // Error 116 is a logon failure. firstAttempt is true on the first pass, so the
                        // error box is skipped then and the password prompt appears directly.
                        // After a rejected password it is false, and each retry first shows the
                        // error.
                        if (ex.Contains(116))
                        {
                            if (!firstAttempt)
                                Extra.VistaDBErrorBox.Show(ex, "Logon error");

                            using (PasswordInputForm PasswordForm = new PasswordInputForm())
                            {
                                if (PasswordForm.ShowDialog() != DialogResult.OK)
                                {
                                    result = false;
                                    break;
                                }
                                // An empty password is stored as null, as in the repair path.
                                password = PasswordForm.Password.Equals(string.Empty) ? null : PasswordForm.Password;
                            }
                            firstAttempt = false;
                        }
                        else if (ex.Contains(50))
                        {
                            // Error 50 means the file format changed. If the user agrees and
                            // `PackDatabase(fileName, password)` succeeds, the loop runs again and
                            // opens the packed file.
                            if (MessageBox.Show("Database format has changed. Database should be packed. Pack now?", WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                            {
                                result = false;
                                break;
                            }
                            if (!PackDatabase(fileName, password))
                            {
                                result = false;
                                break;
                            }
                        }
                        else
                        {
                            Extra.VistaDBErrorBox.Show(ex, "Open database");
                            // A failed open removes the path from the recent-files list so the
                            // menu stops offering it.
                            UpdateLastPathsArray(fileName, false);
                            break;
                        }
                    }
                    catch (Exception e)
                    {
                        Syst.Debug.Assert(false, "Unhandled exception happened in OpenDatabase method");
                        result = false;
                        break;
                    }
                }
            }   
            return result;
        }
        
        /// <summary>
        /// Creates a new database from the create dialog and makes it the current one. An existing
        /// file at the chosen path is deleted first, before the create call, so the old file is
        /// gone even if the create then fails.
        /// </summary>
        private void CreateDatabase()
        {
            try
            {                
                using (CreateDBForm createDB = new CreateDBForm())
                {
                    if (createDB.ShowDialog() != DialogResult.OK)
                        return;
         
                    ClearDatabase();

                    if (File.Exists(createDB.FileName))
                        File.Delete(createDB.FileName);

                    string path = Path.GetFullPath(createDB.FileName);
                    string pwd = createDB.Password;
                    // The new database is exclusive only when the selected access mode is
                    // `ExclusiveReadWrite`; every other mode creates it shared.
                    bool exclusive = AccessMode == VistaDBDatabaseOpenMode.ExclusiveReadWrite;

                    database = connection.CreateDatabase(path, exclusive, pwd, createDB.PageSize, createDB.LCID, createDB.CaseSensitive);
                    database.Description = createDB.Description;
                    // `fileName` comes from `database.Name` rather than the dialog text, so later
                    // reopen and recent-files calls use the name the engine reports.
                    fileName = database.Name;
                    password = pwd;

                    OnDatabaseManipulation(true, ReadOnly);

                    FillTreeView();

                    // The working directory is set from `fileName`; any exception here is caught
                    // by the general handler below.
                    Directory.SetCurrentDirectory(Path.GetDirectoryName(fileName));
                    UpdateLastPathsArray(fileName, true);
                }
            }
            catch (VistaDBException ex)
            {                
                Extra.VistaDBErrorBox.Show(ex, "Create Database");
            }
            catch (Exception e)
            {
                Syst.Debug.Assert(false, "Unhandled exception int the create database method");
            }
        }
      
        /// <summary>
        /// Deletes every row of the table behind `currentTableSchema`. The confirmation comes
        /// before the null check, so the user is asked even when no database is open.
        /// </summary>
        public void DeleteAllRecords()
        {
            if (MessageBox.Show("*Warning* This action will delete ALL rows in this table. Do you wish to continue?", WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                return;

            IVistaDBTable table = null;
            try
            {
                if (database == null) return;

                // The third argument is the form's `ReadOnly` setting.
                table = database.OpenTable(currentTableSchema.Name, true, ReadOnly);
                table.First();

                // The loop stops only when the table reports `EndOfTable`. A VistaDB error ends it
                // early, and the rows already deleted stay deleted.
                while (!table.EndOfTable)
                    table.Delete();
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Delete records");                
            }
            catch (Exception e)
            {
                Syst.Debug.Assert(false, "Unhandled exception in the DeleteAllRecords method");            
            }
            finally
            {
                // The table is closed on every path, including after an error part way through.
                if (table != null)
                    table.Close();
            }
        }

        /// <summary>
        /// Rebuilds both recent-database menus from `lastPaths`. Each item shows the path as its
        /// text, and `OpenDB_Click` reads the path back through `sender.ToString()`, which for a
        /// tool-strip item returns its text.
        /// </summary>
        private void ShowDBPaths()
        {
            toolStripSplitButtonOpen.DropDownItems.Clear();
            ReopenDBMenuItem.DropDownItems.Clear();
            foreach (string path in lastPaths)
            {
               EventHandler open = new EventHandler(OpenDB_Click);
               toolStripSplitButtonOpen.DropDownItems.Add(path, null, open);
               ReopenDBMenuItem.DropDownItems.Add(path, null, open);
            }
        }

        /// <summary>
        /// Keeps `lastPaths` ordered with the most recent file first. Example with [A, B, C] and
        /// `maxPathsCount` 3: a successful C gives [C, A, B]; a successful new D drops the last
        /// entry and gives [D, A, B]; a failed B gives [A, C]. Matching is an exact, case-sensitive
        /// string comparison.
        /// </summary>
        private void UpdateLastPathsArray(string dbFileName, bool succeeded)
        {
            try
            {
                bool bExists = false;
                int n = lastPaths.Count;
                int i = 0;

                // When no match is found, `i` ends equal to `n` and `bExists` stays false.
                for (; i < n; ++i)
                {
                    if (dbFileName == lastPaths[i].ToString())
                    {
                        bExists = true;
                        break;
                    }
                }

                if (succeeded)
                {
                    if (bExists)
                    {
                        // An entry already at position 0 is left where it is.
                        if (i > 0)
                        {
                            lastPaths.RemoveAt(i);
                            lastPaths.Insert(0, dbFileName);
                        }
                    }
                    else                    
                    {
                        // Eviction needs more than one entry, so a one-entry list grows to two
                        // even when `maxPathsCount` is 1.
                        if (lastPaths.Count >= maxPathsCount && lastPaths.Count > 1)
                            lastPaths.RemoveAt(lastPaths.Count - 1);
                        lastPaths.Insert(0, dbFileName);                        
                    }
                }
                else
                {
                    if (bExists)
                        lastPaths.RemoveAt(i);
                }

                // The menus are rebuilt on each call, including when the list did not change.
                this.ShowDBPaths();
            }
            catch (Exception e)
            {
            }
        }

        /// <summary>
        /// Closes every child window in `childForms` and empties the dictionary.
        /// </summary>
        private void CloseAllWindows()
        {
            try
            {
                // While this flag is set, `CloseChildForm` skips `childForms.Remove`. If a child's
                // close reaches that method during this loop, the dictionary is not changed
                // mid-enumeration, which would throw; `Clear` then empties it in one step.
                closingFromMain = true;

                foreach (Form form in childForms.Values)
                    form.Close();

                childForms.Clear();            
            }
            finally  
            {
                // Reset in `finally` so a failed close doesn't leave later single-window closes
                // unable to remove their entries.
                closingFromMain = false;
            }
        }

        /// <summary>
        /// Disposes the SQL text box and nulls the field, so the null check makes later calls do
        /// nothing.
        /// </summary>
        private void HideSqlTextBox()
        {
            if (sqlTextBox == null)
                return;
            sqlTextBox.Dispose();            
            sqlTextBox = null;
        }

        /// <summary>
        /// Hides whichever right-panel control matches `currentInfo` and marks the panel as empty.
        /// Every info kind not listed, including `None`, is shown in `listViewMain`, so the default
        /// case hides that.
        /// </summary>
        private void ClearRightPanel()
        {
            switch(currentInfo)
            {
                case TypeOfInfo.Database:
                    databasePropertyForm.Hide();
                    break;

                case TypeOfInfo.SQL:
                    sqlForm.Hide();
                    break;

                case TypeOfInfo.Data:
                    dataForm.Hide();
                    break;

                case TypeOfInfo.Indexes:
                case TypeOfInfo.Constraints:
                case TypeOfInfo.ForeignKeys:
                    tableObjectsManagerForm.Hide();
                    break;

                case TypeOfInfo.ViewData:
                    // The view grid is created lazily in `ShowViewDataGrid`, so it may not exist
                    // yet.
                    if (dataGridView != null)
                        dataGridView.Hide();
                    break;

                default:
                    listViewMain.Hide();
                    break;
            }

            currentInfo = TypeOfInfo.None;
        }

        /// <summary>
        /// Returns the size and screen position of the right-panel control for the current info
        /// kind through the ref parameters. For `ViewData` with no grid created yet, both arguments
        /// keep the values the caller passed in.
        /// </summary>
        private void GetRightPanelSize(ref Point ScreenPosition, ref Size WindowSize)
        {
            switch (currentInfo)
            {
                case TypeOfInfo.Database:
                    WindowSize = databasePropertyForm.Size;
                    ScreenPosition = databasePropertyForm.PointToScreen(databasePropertyForm.Location);
                    break;

                case TypeOfInfo.SQL:
                    WindowSize = sqlForm.Size;
                    ScreenPosition = sqlForm.PointToScreen(sqlForm.Location);
                    break;

                case TypeOfInfo.Data:
                    WindowSize = dataForm.Size;
                    ScreenPosition = dataForm.PointToScreen(dataForm.Location);
                    break;

                case TypeOfInfo.Indexes:
                case TypeOfInfo.Constraints:
                case TypeOfInfo.ForeignKeys:
                    WindowSize = tableObjectsManagerForm.Size;
                    ScreenPosition = tableObjectsManagerForm.PointToScreen(tableObjectsManagerForm.Location);
                    break;

                case TypeOfInfo.ViewData:
                    if (dataGridView != null)
                    {
                        WindowSize = dataGridView.Size;
                        ScreenPosition = dataGridView.PointToScreen(dataGridView.Location);
                    }
                    break;

                default:
                    WindowSize = listViewMain.Size;
                    ScreenPosition = listViewMain.PointToScreen(listViewMain.Location);
                    break;
            }
        }

        /// <summary>
        /// Uses the numeric value of the database's open mode as the index into `AccessModeStrings`
        /// and `AccessModeImages`, so both arrays must list entries in the same order as the enum
        /// values.
        /// </summary>
        private void UpdateAccessModeComboBox()
        {
            int i = (int)database.Mode;

            toolStripDropDownButtonAccessMode.Text = AccessModeStrings[i];
            toolStripDropDownButtonAccessMode.Image = AccessModeImages[i].ToBitmap();
        }

        /// <summary>
        /// Shows the database property panel, hiding the previous panel first unless it is already
        /// showing.
        /// </summary>
        private void ShowDatabaseInfo()
        {
            if (currentInfo != TypeOfInfo.Database)
                ClearRightPanel();

            databasePropertyForm.UpdateInfo();
            databasePropertyForm.Show();
            currentInfo = TypeOfInfo.Database;
        }

        /// <summary>
        /// Shows table data for the table named by the selected node's parent. If the data panel is
        /// already up, its old binding is cleared before the new source is set instead of hiding
        /// the panel.
        /// </summary>
        private void ShowDataWnd()
        {
            if (currentInfo != TypeOfInfo.Data)
                ClearRightPanel();
            else
                dataForm.ClearDataBinding();
                                    
            // Passes the grid display options (locking, null-cell text, font and colour, cache
            // size, configuration) through from the form's fields.
            dataForm.SetDataSource(database, mainTreeView.SelectedNode.Parent.Text, false, ReadOnly, optimisticLock, nullText, nullFont, nullColor, cacheSize, dbConfig);
            currentInfo = TypeOfInfo.Data;
        }

        /// <summary>
        /// Shows the rows of the view named by the selected node's parent in a read-only grid.
        /// `currentInfo` is set before the node check, so with no usable node the panel is left
        /// empty but still marked as `ViewData`.
        /// </summary>
        private void ShowViewDataGrid()
        {
            if (currentInfo != TypeOfInfo.ViewData)
                ClearRightPanel();

            currentInfo = TypeOfInfo.ViewData;

            if (mainTreeView.SelectedNode == null || mainTreeView.SelectedNode.Parent == null)
                return;

            string sViewName = mainTreeView.SelectedNode.Parent.Text;
            DataTable viewDataTable = LoadViewsInformation(sViewName, true);
            // The grid is created once, docked into the right split panel, and reused for later
            // views with only the data source swapped.
            if (dataGridView == null)
            {
                dataGridView = new DataGridView();
                dataGridView.Parent = mainSplitContainer.Panel2;
                dataGridView.ShowCellErrors = false;
                dataGridView.ShowRowErrors = false;
                dataGridView.ReadOnly = true;
                dataGridView.AllowUserToAddRows = false;
                dataGridView.DataError += GridDataError;
                dataGridView.Dock = DockStyle.Fill;
            }

            dataGridView.DataSource = viewDataTable;
            dataGridView.Show();
        }

        /// <summary>
        /// Removes a closed child window's menu entry and, unless `CloseAllWindows` is running,
        /// drops it from `childForms` and disposes it. Windows are keyed by their text, so the text
        /// must still match the key used when the window was added.
        /// </summary>
        public void CloseChildForm(Form childForm)
        {
            Syst.Debug.Assert(childForm != null, "Reference to the childForm can't be null in the CloseChildForm method");

            this.DeleteChildWndFromMainMenu(childForm.Text);

            if (closingFromMain)
                return;

            childForms.Remove(childForm.Text);
            childForm.Dispose();            
        }

        /// <summary>
        /// Always clears the right panel, then binds the SQL panel to the current database and
        /// enables saving queries.
        /// </summary>
        public void ShowSQLWnd()
        {
            ClearRightPanel();

            saveQueryToolStripMenuItem.Enabled = true;
            toolStripButtonSaveSQL.Enabled = true;

            sqlForm.SetConnection(database, dbConfig);
            sqlForm.Show();

            currentInfo = TypeOfInfo.SQL;
        }

        /// <summary>
        /// Shows the index, constraint or foreign-key manager for the selected table. If one of
        /// those three is already showing, the panel is only reinitialized for the new kind without
        /// being hidden and shown again. For `Relationships` no table name is passed, which gives a
        /// database-wide view.
        /// </summary>
        private void ShowTableObjectsManager(TypeOfInfo newType)
        {
            if (currentInfo != TypeOfInfo.Indexes && currentInfo != TypeOfInfo.Constraints && currentInfo != TypeOfInfo.ForeignKeys)
            {
                this.ClearRightPanel();

                currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Text, false);
                tableObjectsManagerForm.InitializeForm(newType, database, newType != TypeOfInfo.Relationships ? currentTableSchema.Name : null, true, ReadOnly);
                tableObjectsManagerForm.Show();
            }
            else
            {
                currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Text, false);
                tableObjectsManagerForm.InitializeForm(newType, database, newType != TypeOfInfo.Relationships ? currentTableSchema.Name : null, true, ReadOnly);
            }

            currentInfo = newType;
        }

        /// <summary>
        /// Fills `listViewMain` with properties for the selected tree node. Node depth picks the
        /// table: a table node uses its own text, a columns folder uses its parent, and a single
        /// index, column or constraint uses its grandparent. Each `Get...` call gets true when the
        /// list is switching from a different kind of information.
        /// </summary>
        private void ShowInfoGrid(TypeOfInfo infoType)
        {
            try
            {
                // The list view has to be brought back only when another panel type replaced it;
                // list-to-list changes reuse it as it is.
                if (currentInfo == TypeOfInfo.Indexes ||
                     currentInfo == TypeOfInfo.Constraints ||
                     currentInfo == TypeOfInfo.Data ||
                     currentInfo == TypeOfInfo.Database ||
                     currentInfo == TypeOfInfo.SQL ||
                     currentInfo == TypeOfInfo.ViewData ||
                     currentInfo == TypeOfInfo.ForeignKeys)
                {
                    ClearRightPanel();
                    listViewMain.Show();
                }

                listViewMain.SuspendLayout();

                switch (infoType)
                {
                    case TypeOfInfo.Table:
                        currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Text, false);
                        GetTableProperty();
                        break;

                    case TypeOfInfo.Tables:
                        GetTablesProperty();
                        break;

                    case TypeOfInfo.Index:
                        currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Parent.Text, false);
                        GetIndexProperty(currentInfo != TypeOfInfo.Index);
                        break;

                    case TypeOfInfo.Column:
                        currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Parent.Text, false);
                        GetColumnProperty(currentInfo != TypeOfInfo.Column);
                        break;

                    case TypeOfInfo.Columns:
                        currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Text, false);
                        GetColumnsProperty();
                        break;

                    case TypeOfInfo.Constraint:
                        currentTableSchema = LoadTableSchema(mainTreeView.SelectedNode.Parent.Parent.Text, false);
                        GetConstraintProperty(currentInfo != TypeOfInfo.Constraint);
                        break;

                    case TypeOfInfo.Views:
                        GetViewsInformation();
                        break;

                    case TypeOfInfo.View:
                        GetViewInformation();
                        break;

                    case TypeOfInfo.ViewColumns:
                        GetViewColumnsInformation(currentInfo != TypeOfInfo.ViewColumns);
                        break;

                    case TypeOfInfo.ViewColumn:
                        GetViewColumnInformation(currentInfo != TypeOfInfo.ViewColumn);
                        break;

                    case TypeOfInfo.Relationships:
                        GetRelationshipsInformation(currentInfo != TypeOfInfo.Relationships);
                        break;

                    case TypeOfInfo.Relationship:
                        GetRelationshipInformation(currentInfo != TypeOfInfo.Relationship);
                        break;

                    case TypeOfInfo.Trigger:
                        GetTriggerInformation(currentInfo != TypeOfInfo.Trigger);
                        break;

                    case TypeOfInfo.Assembly:
                    	GetAssemblyInformation(currentInfo != TypeOfInfo.Assembly);
                    	break;
                    
                    case TypeOfInfo.Assemblies:
                    	GetAssembliesInformation(currentInfo != TypeOfInfo.Assemblies);
                    	break;                    	
                    	
                    case TypeOfInfo.ClrProcs:
                    	GetCLRProcsInformation(currentInfo != TypeOfInfo.ClrProcs);
                    	break;
                    	
                    case TypeOfInfo.ClrProc:
                    	GetCLRProcInformation(currentInfo != TypeOfInfo.ClrProc);
                    	break;                    	
                    
                    case TypeOfInfo.Triggers:
                        GetTriggersInformation(currentInfo != TypeOfInfo.Triggers);
                        break;

                    case TypeOfInfo.StoredProcs:
                        GetStoredProcsInfo(currentInfo != TypeOfInfo.StoredProcs);
                        break;

                    case TypeOfInfo.StoredProc:
                        GetStoredProcInfo(currentInfo != TypeOfInfo.StoredProc);
                        break;

                    case TypeOfInfo.Udf:
                        GetUdfInfo(currentInfo != TypeOfInfo.Udf);
                        break;

                    case TypeOfInfo.Udfs:
                        GetUdfsInfo(currentInfo != TypeOfInfo.Udfs);
                        break;

                    case TypeOfInfo.Programmability:
                        GetProgrammabilityInfo(currentInfo != TypeOfInfo.Programmability);
                        break;

                    case TypeOfInfo.StoredProcParams:
                        // The flag tells `GetStoredObjParams` whether the parameters belong to a
                        // stored procedure, judged by the parent node's key.
                        GetStoredObjParams(currentInfo != TypeOfInfo.StoredProcParams, mainTreeView.SelectedNode.Parent.Name == KeyStoredProc);
                        break;

                    case TypeOfInfo.StoredProcParam:
                        GetStoredProcParam(currentInfo != TypeOfInfo.StoredProcParam);
                        break;
                }
                // Recorded only on success, so after a VistaDB error `currentInfo` keeps its
                // earlier value.
                currentInfo = infoType;
            }
            catch (VistaDBException ex)
            {
                // A VistaDB error while reading properties causes the tree to be rebuilt from the
                // database.
                FillTreeView();
            }
            finally
            {
                // Matches the `SuspendLayout` above on every path, so layout is never left
                // suspended.
                listViewMain.ResumeLayout();
            }
        }
        
        /// <summary>
        /// Handles a recent-files menu click: the item's text is the path, and
        /// `OpenDatabase(false)` opens it without a dialog.
        /// </summary>
        private void OpenDB_Click(object sender, EventArgs e)
        {
            this.ClearDatabase();

            fileName = sender.ToString();
            this.OpenDatabase(false);
        }

        private void openVistaDBDatabaseToolStripMenuItem_Click(object sender, EventArgs e)
        {            
            this.OpenDatabase(true);
        }

        private void newToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CreateDatabase();
        }                     

        /// <summary>
        /// Writes a debug line and returns null, which lets the structure change go ahead.
        /// </summary>
        private Exception OnChangeDBStructure(IVistaDBDDAEventDelegate handler, IVistaDBRow row)
        {
            Syst.Debug.WriteLine("DBStructure Changed");
            return null;
        }

        /// <summary>
        /// After a successful drop, removes the table node and refills the relationships folder so
        /// it matches the database after the drop.
        /// </summary>
        private void dropTableToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (DropTable())
            {
                mainTreeView.SelectedNode.Remove();
                TreeNode node = mainTreeView.Nodes[0].Nodes[KeyRels];
                node.Nodes.Clear();
                FillTreeViewNode(TypeOfInfo.Relationships, node);
            }
        }
	
        /// <summary>
        /// Runs `Exit` before the settings are saved to the registry.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.Exit();
            SaveSettingsToRegister();
        }

        private void toolStripButtonNewDatabase_Click(object sender, EventArgs e)
        {
            CreateDatabase();
        }

        private void toolStripButtonOpen_Click(object sender, EventArgs e)
        {
            this.OpenDatabase(true);
        }

        private void toolStripClose_Click(object sender, EventArgs e)
        {
            this.ClearDatabase();
        }

        /// <summary>
        /// Switches the access mode from the drop-down and reopens the current database in it. The
        /// selected index is found by matching the clicked item's text; `AccessMode` is then read
        /// when the database reopens. If that fails, the database is reopened in the previous mode
        /// and the old selection is restored. The tree is refilled in `finally`, including on the
        /// early return when no database is open.
        /// </summary>
        private void accessModeButton_Click(object sender, EventArgs e)
        {
            // Falls back to `ExclusiveReadWrite` when the database is already closed and its mode
            // cannot be read.
            VistaDBDatabaseOpenMode prevMode = VistaDBDatabaseOpenMode.ExclusiveReadWrite;
            int prevIndex = selAccessItem;
            try
            {                
                toolStripDropDownButtonAccessMode.Text = sender.ToString();

                for (int i = 0; i < toolStripDropDownButtonAccessMode.DropDownItems.Count; ++i)
                {
                    if (toolStripDropDownButtonAccessMode.DropDownItems[i].Text.CompareTo(sender.ToString()) == 0)
                    {
                        selAccessItem = i;
                        break;
                    }
                }

                toolStripDropDownButtonAccessMode.Image = AccessModeImages[selAccessItem].ToBitmap();

                if (database == null)
                    return;

                if (!database.IsClosed)
                    prevMode = database.Mode;

                // The database must be released before it can be reopened in a different mode.
                ClearDatabase(true);
              
                if (isolatedStorage)
                    database = connection.OpenIsolatedDatabase(fileName, AccessMode, password);
                else
                    database = connection.OpenDatabase(fileName, AccessMode, password);

                ShowTransactionLevel();
                UpdateAccessModeComboBox();
                OnDatabaseManipulation(true, ReadOnly);
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Reopen Database");                                
                try
                {
                    if (isolatedStorage)
                        database = connection.OpenIsolatedDatabase(fileName, prevMode, password);
                    else
                        database = connection.OpenDatabase(fileName, prevMode, password);

                    OnDatabaseManipulation(true, ReadOnly);
                    // Restores both the index and the mode so the next reopen uses the mode that
                    // actually worked. The button text and image set above still show the mode
                    // that failed.
                    selAccessItem = prevIndex;
                    AccessMode = prevMode;
                }
                catch (VistaDBException exc)
                {
                    Extra.VistaDBErrorBox.Show(exc, "Open Database");
                    // When neither mode opens, the form is left with no database.
                    this.ClearDatabase();
                }
            }
            catch (Exception ex)
            {
                Syst.Debug.Assert(false, "Unhandled exception happened in OpenDatabase method");
            }
            finally
            {                
                this.FillTreeView();
            }
        }

        private void cmDropTbl_Click(object sender, EventArgs e)
        {
            if (DropTable())
            {
                mainTreeView.SelectedNode.Remove();
                TreeNode node = mainTreeView.Nodes[0].Nodes[KeyRels];
                node.Nodes.Clear();
                FillTreeViewNode(TypeOfInfo.Relationships, node);
            }
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void closeDBtoolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ClearDatabase();
        }

        private void toolStripSplitButtonOpen_ButtonClick(object sender, EventArgs e)
        {
            this.OpenDatabase(true);
        }

        private void packDatabaseToolStripMenuItem_Click(object sender, EventArgs e)
        {            
            this.PackDatabase();
        }

        /// <summary>
        /// Copies the current display and configuration options into the dialog and writes them
        /// back only when the dialog is not cancelled.
        /// </summary>
        private void optionsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (OptionsForm form = new OptionsForm())
            {
                form.OptimisticLock = optimisticLock;
                form.NullCellsText = nullText;
                form.AutoOpenConfig = autoOpenConfigFile;
                form.AutoSaveConfig = autoSaveConfigFile;
                form.CacheSize = cacheSize;
                form.NullTextFont = nullFont;
                form.NullTextColor = nullColor;
                form.AutoOpenDB = autoOpenDatabase;

                if (form.ShowDialog() == DialogResult.Cancel)
                    return;
            
                optimisticLock = form.OptimisticLock;
                nullText = form.NullCellsText;
                autoOpenConfigFile = form.AutoOpenConfig;
                autoSaveConfigFile = form.AutoSaveConfig;
                cacheSize = form.CacheSize;
                nullColor = form.NullTextColor;
                nullFont = form.NullTextFont;
                autoOpenDatabase = form.AutoOpenDB;
            }
        }

        private void toolStripButtonSaveConfig_Click(object sender, EventArgs e)
        {
            SaveDBConfiguration(false);
        }

        private void saveConfigurationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveDBConfiguration(false);
        }

        private void saveConfigurationAsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveDBConfiguration(true);
        }

        private void openDatabaseConfigurationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            LoadDBConfiguration(true);
        }

        /// <summary>
        /// Records the size only in the normal window state, so the stored value keeps the restored
        /// size while the window is minimized or maximized.
        /// </summary>
        private void MainForm_Resize(object sender, EventArgs e)
        {
            if (WindowState == FormWindowState.Normal)
                this.sizeBeforeResize = this.Size;
        }

        /// <summary>
        /// Same rule as the resize handler: only a move in the normal state updates the stored
        /// position.
        /// </summary>
        private void MainForm_Move(object sender, EventArgs e)
        {
            if (WindowState == FormWindowState.Normal)
                this.pointBeforeResize = this.Location;
        }

        /// <summary>
        /// Opens the XML import and export dialog with the current table names. The tree is
        /// refilled and the root expanded afterwards, whether or not an import ran or failed,
        /// because an import can add tables.
        /// </summary>
        private void xMLImportAndExportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (database == null)
            {
                return;
            }

            try
            {
                mainTreeView.SelectedNode = mainTreeView.Nodes[0];
                using (XMLForm form = new XMLForm(database))
                {                    
                    form.AvailableTables = new ArrayList (new List<string>(database.GetTableNames()));
                    form.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            finally
            {
                this.FillTreeView();
                if (mainTreeView.Nodes.Count > 0)
                    mainTreeView.Nodes[0].Expand();
            }
        }

        /// <summary>
        /// On a right-click, selects the node under the cursor so context-menu commands act on it.
        /// `GetNodeAt` returns null over empty space, which clears the selection.
        /// </summary>
        private void mainTreeView_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;

            TreeView treeView = (TreeView)sender;
            Point cl = treeView.PointToClient(Cursor.Position);
            TreeNode node = treeView.GetNodeAt(cl);
            treeView.SelectedImageIndex = treeView.ImageIndex;
            treeView.SelectedNode = node;
        }

        private void encryptionSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ChangeDatabasePassword();
        }

        private void databasePropertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ChangeDBProperties();
        }

        private void toolStripAccessMode_SelectedIndexChanged(object sender, EventArgs e)
        {            
            if (database != null)
                ReOpenDatabase();
        }

        /// <summary>
        /// Runs before each selection change. The SQL text box stays only when moving to a view or
        /// stored-procedure node.
        /// </summary>
        private void mainTreeView_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        {
            OnSelectedNode(false);

            if (e.Node.Name != KeyView && e.Node.Name != KeyStoredProc)
                HideSqlTextBox();
        }

        /// <summary>
        /// Same drop handling as the menu and context-menu commands: remove the node, then rebuild
        /// the relationships folder.
        /// </summary>
        private void toolStripDropTableButton_Click(object sender, EventArgs e)
        {
            if (DropTable())
            {
                mainTreeView.SelectedNode.Remove();
                TreeNode node = mainTreeView.Nodes[0].Nodes[KeyRels];
                node.Nodes.Clear();
                FillTreeViewNode(TypeOfInfo.Relationships, node);
            }
        }

        private void toolStripMngIndexButton_Click(object sender, EventArgs e)
        {
            CreateIndex();
        }

        private void toolStripDelIndex_Click(object sender, EventArgs e)
        {
            DropIndex();
        }

        private void toolStripMngConstraintsButton_Click(object sender, EventArgs e)
        {
            CreateConstraint();
        }

        private void toolStripDelConstraint_Click(object sender, EventArgs e)
        {
            DropConstraint();
        }

        private void toolStripMngFKButton_Click(object sender, EventArgs e)
        {
            CreateFK();
        }

        private void toolStripDelFK_Click(object sender, EventArgs e)
        {
            DropFK();
        }       
    }
}
