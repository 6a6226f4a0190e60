/*
 * Tests MainForm as a whole editor. The areas covered are startup with no argument, a database or
 * a query file; creating and opening databases in each mode with passwords; schema shown in the
 * tree and list; database properties, password, pack and repair; toolbar transactions; options
 * kept between instances; configuration files; printing and About. The helpers are internal so
 * other test classes can use them, as DataTests does with ChooseFile. NewDatabase creates new.vdb5
 * through the File > New dialog with fixed values, which CreatesOpensInEachModeReopensAndCloses
 * checks on the opened database. Options are written by one MainForm and read by the next, so the
 * options test restores the two config flags the other tests start from.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using Xunit;

namespace DBASampleTool.Tests
{
    public class EditorTests
    {
        internal static TreeView Tree(MainForm f) { return Ui.Get<TreeView>(f, "mainTreeView"); }
        internal static ListView List(MainForm f) { return Ui.Get<ListView>(f, "listViewMain"); }
        /// <summary>
        /// The form's open database object, read through Ui; it is null once ClearDatabase has run.
        /// </summary>
        internal static IVistaDBDatabase Db(MainForm f) { return Ui.Get<IVistaDBDatabase>(f, "database"); }

        /// <summary>
        /// Walks the tree by node text, one level per path element. First throws when a level has
        /// no match, so a missing node fails the test at the lookup.
        /// </summary>
        internal static TreeNode Node(MainForm f, params string[] path)
        {
            TreeNodeCollection nodes = Tree(f).Nodes;
            TreeNode node = null;
            foreach (string text in path)
            {
                node = nodes.Cast<TreeNode>().First(n => n.Text == text);
                nodes = node.Nodes;
            }
            return node;
        }

        /// <summary>
        /// Flattens each list item to its subitem texts joined with '|'; for example, a table row
        /// in the Tables list reads "Customers|2".
        /// </summary>
        internal static string[] Rows(MainForm f)
        {
            return List(f).Items.Cast<ListViewItem>()
                .Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray();
        }

        // A new database through File > New, with the values the dialog takes.
        internal static string NewDatabase(MainForm f, string dir, string password)
        {
            // The name is always new.vdb5, so the tree's root node text is "new.vdb5" in the tests
            // that use this helper.
            string file = Path.Combine(dir, "new.vdb5");
            // These Dialogs live only for the CreateDatabase call, and their handler fills the
            // create form. A null password is passed by most tests here.
            using (new Dialogs(Dialogs.With<CreateDBForm>(d =>
            {
                d.FileName = file; d.PageSize = 8; d.LCID = 1031; d.CaseSensitive = true;
                d.Password = password; d.Description = "test db";
            })))
                Ui.Call(f, "CreateDatabase");
            return file;
        }

        // Runs SQL through the editor's SQL window.
        internal static string RunSql(MainForm f, string sql)
        {
            Ui.Call(f, "ShowSQLWnd");
            SQLForm sqlForm = Ui.Get<SQLForm>(f, "sqlForm");
            sqlForm.QueryText = sql;
            sqlForm.RunQuery();
            // Returns only the message text, such as "2 row(s) affected"; DataTests' Sql returns
            // the whole SQLForm instead.
            return sqlForm.Messages;
        }

        internal static void OpenAs(MainForm f, string file, string password, VistaDBDatabaseOpenMode mode)
        {
            // OpenDatabase(false) must return true. With a wrong password the form asks again
            // through a dialog before it succeeds.
            f.SetDDAConnectionParameters(file, password, mode, false);
            Assert.True(f.OpenDatabase(false));
        }

        [Fact]
        public void StartsEmptyWithADatabaseAndWithAQueryFile()
        {
            string dir = Ui.TempDir();
            string file = Path.Combine(dir, "start.vdb5");
            VistaDBEngine.Connections.OpenDDA().CreateDatabase(file, false, null, 4, 1033, false).Close();
            string query = Path.Combine(dir, "q.vsql5");
            File.WriteAllText(query, "SELECT 1");
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                {
                    f.Show();
                    // With no argument, the tree starts empty and the SQL window is visible after
                    // Show.
                    Assert.Empty(Tree(f).Nodes);
                    Assert.True(Ui.Get<SQLForm>(f, "sqlForm").Visible);
                }
                using (MainForm f = new MainForm(file))
                {
                    // Given a database path, the constructor opens it: the root node and the title
                    // are already set before Show is called.
                    Assert.Equal("start.vdb5", Tree(f).Nodes[0].Text);
                    Assert.Equal("start.vdb5 - VistaDB Table Editor", f.Text);
                    Ui.Call(f, "ClearDatabase");
                }
                using (MainForm f = new MainForm(query))
                {
                    f.Show();
                    // Given a query file path, the SQL window is loaded with the file's text.
                    Assert.Equal("SELECT 1", Ui.Get<SQLForm>(f, "sqlForm").QueryText);
                }
            });
        }

        [Fact]
        public void CreatesOpensInEachModeReopensAndCloses()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                {
                    f.Show();
                    string file = NewDatabase(f, dir, "secret");
                    IVistaDBDatabase db = Db(f);
                    // These values are the ones NewDatabase put into the create dialog.
                    Assert.Equal(8, db.PageSize);
                    Assert.Equal(1031, db.Culture.LCID);
                    Assert.True(db.CaseSensitive);
                    Assert.Equal("test db", db.Description);

                    // close: the configuration question, answered No, writes no .vdc5
                    Ui.Set(f, "autoSaveConfigFile", false);
                    using (Dialogs d = new Dialogs(Dialogs.Answer(DialogResult.No)))
                    {
                        Ui.Call(f, "ClearDatabase");
                        Assert.Contains("Save Database Configuration?", d.Seen[0]);
                    }
                    Assert.Null(Db(f));
                    Assert.False(File.Exists(Path.ChangeExtension(file, "vdc5")));

                    // a wrong password asks again; the right one opens it, read-only
                    Ui.Set(f, "autoSaveConfigFile", true);
                    // The three handlers are consumed in order: the first password prompt gets
                    // "wrong", the error message gets OK, and the second prompt gets "secret".
                    // Seen.Count being 3 confirms that exactly these dialogs appeared.
                    using (Dialogs d = new Dialogs(
                        Dialogs.With<PasswordInputForm>(p => p.Password = "wrong"),
                        Dialogs.Answer(DialogResult.OK),
                        Dialogs.With<PasswordInputForm>(p => p.Password = "secret")))
                    {
                        // "bad" is the wrong password, which is what triggers the first prompt.
                        OpenAs(f, file, "bad", VistaDBDatabaseOpenMode.NonexclusiveReadOnly);
                        Assert.Equal(3, d.Seen.Count);
                    }
                    Assert.Equal(VistaDBDatabaseOpenMode.NonexclusiveReadOnly, Db(f).Mode);
                    // Writing a property on a database opened read-only throws.
                    Assert.Throws<VistaDBException>(() => Db(f).Description = "x");

                    using (Dialogs d = new Dialogs()) {
                    // a shared open lets a second one in; an exclusive one keeps others out
                    IVistaDBDDA dda = VistaDBEngine.Connections.OpenDDA();
                    // Both opens are shared, so this second connection gets in while the form
                    // holds the database, and is closed at once.
                    dda.OpenDatabase(file, VistaDBDatabaseOpenMode.NonexclusiveReadWrite, "secret").Close();
                    Ui.Call(f, "ClearDatabase");
                    OpenAs(f, file, "secret", VistaDBDatabaseOpenMode.ExclusiveReadWrite);
                    // The private ReadOnly getter is called by name and must return false for an
                    // exclusive read-write open.
                    Assert.True(Ui.Call(f, "get_ReadOnly") is bool ro && !ro);
                    // While the form holds the file exclusively, even a shared read-only open from
                    // another connection throws.
                    Assert.Throws<VistaDBException>(() => dda.OpenDatabase(file, VistaDBDatabaseOpenMode.NonexclusiveReadOnly, "secret"));
                    // ... and out of another process (a shared open there)
                    string bin = Path.GetDirectoryName(typeof(VistaDBEngine).Assembly.Location), script = Path.Combine(dir, "open.cs");
                    File.WriteAllText(script, "VistaDB.DDA.VistaDBEngine.Connections.OpenDDA().OpenDatabase(@\"" + file + "\", VistaDB.VistaDBDatabaseOpenMode.NonexclusiveReadWrite, \"secret\").Close();");
                    // Runs a one-line script with the csharp command, referencing the VistaDB
                    // assemblies from the engine's directory. The script opens the file shared,
                    // and its standard output must carry the exclusive-open error. ReadToEnd waits
                    // until the process closes its output.
                    using (var other = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("csharp",
                        "-r:" + bin + "/VistaDB.dll -r:" + bin + "/VistaDB.Diagnostic.dll " + script) { UseShellExecute = false, RedirectStandardOutput = true }))
                        Assert.Contains("opened exclusively by another connection", other.StandardOutput.ReadToEnd());

                    // reopen from the recent list (its password is asked again)
                    Ui.Call(f, "ClearDatabase");
                    d.Expect(Dialogs.With<PasswordInputForm>(p => p.Password = "secret"));
                    ToolStripMenuItem recent = Ui.Get<ToolStripMenuItem>(f, "ReopenDBMenuItem");
                    // The most recently opened file is the first entry of the reopen menu, listed
                    // by full path.
                    Assert.Equal(file, recent.DropDownItems[0].Text);
                    Ui.Call(f, "OpenDB_Click", recent.DropDownItems[0], EventArgs.Empty);
                    Assert.Equal("new.vdb5", Tree(f).Nodes[0].Text);
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                    }
                }
            });
        }

        [Fact]
        public void TreeAndListsShowTheSchemaOfADatabaseBuiltWithSql()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                {
                    f.Show();
                    NewDatabase(f, dir, null);
                    // Table and index creation report 0 rows affected. Customers has a default, a
                    // check constraint and a unique index, and Orders has a cascading foreign key,
                    // all of which the tree must show.
                    Assert.Equal("0 row(s) affected", RunSql(f,
                        "CREATE TABLE Customers (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(50) NOT NULL, Age INT DEFAULT 18, " +
                        "CONSTRAINT CK_Age CHECK (Age >= 0));" +
                        "CREATE TABLE Orders (Id INTEGER PRIMARY KEY, CustomerId INT, Total DECIMAL(10,2), " +
                        "CONSTRAINT FK_Orders_Customers FOREIGN KEY (CustomerId) REFERENCES Customers(Id) ON DELETE CASCADE);" +
                        "CREATE UNIQUE INDEX IX_Name ON Customers(Name);"));
                    Assert.Equal("2 row(s) affected", RunSql(f, "INSERT INTO Customers(Name, Age) VALUES ('Ann', 30), ('Bob', 40)"));
                    Ui.Call(f, "FillTreeView");

                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables");
                    // The Tables list shows each table with its row count: Customers holds the 2
                    // rows inserted, Orders none.
                    Assert.Equal(new[] { "Customers|2", "Orders|0" }, Rows(f));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Customers");
                    Assert.Contains("Rows|2", Rows(f));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Customers", "Columns");
                    Assert.Equal(new[] { "Id", "Name", "Age" }, List(f).Items.Cast<ListViewItem>().Select(i => i.Text));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Customers", "Columns", "Name");
                    Assert.Contains("NVarChar", string.Join(";", Rows(f)));
                    // The index names are sorted so the check does not depend on the order of the
                    // tree. PK_Customers comes from the primary key.
                    Assert.Equal(new[] { "IX_Name", "PK_Customers" },
                        Node(f, "new.vdb5", "Tables", "Customers", "Indexes").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(s => s));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Customers", "Constraints", "CK_Age");
                    Assert.Contains("Age >= 0", string.Join(";", Rows(f)));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Orders", "Foreign Keys", "FK_Orders_Customers");
                    Assert.Contains("Cascade", string.Join(";", Rows(f)));
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Relationships");
                    Assert.Contains("FK_Orders_Customers", string.Join(";", Rows(f)));
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }

        [Fact]
        public void ChangesPropertiesAndPasswordPacksAndRepairs()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    string file = NewDatabase(f, dir, null);
                    RunSql(f, "CREATE TABLE T (A INT); INSERT INTO T VALUES (1), (2), (3)");
                    Ui.Call(f, "FillTreeView");

                    // The create form is reused as the properties dialog; here it changes the
                    // description and the page size, and OK answers the message that follows.
                    d.Expect(Dialogs.With<CreateDBForm>(c => { c.Description = "changed"; c.PageSize = 16; }), Dialogs.Answer(DialogResult.OK));
                    f.ChangeDBProperties();
                    Assert.Equal("changed", Db(f).Description);
                    Assert.Equal(16, Db(f).PageSize);
                    // The form's property window is refreshed to show the new description.
                    ListView info = Ui.Get<DBPropertyForm>(f, "databasePropertyForm").InfoList;
                    Assert.Contains(info.Items.Cast<ListViewItem>(), i => i.Text == "Description" && i.SubItems[1].Text == "changed");

                    // The new password is typed into the encryption form and the confirmation is
                    // answered Yes; afterwards IsDbEncrypted is true.
                    d.Expect(Dialogs.With<EncryptionForm>(e => e.NewPwd = "pw2"), Dialogs.Answer(DialogResult.Yes));
                    f.ChangeDatabasePassword();
                    Assert.True(Ui.Get<bool>(f, "IsDbEncrypted"));
                    Ui.Call(f, "ClearDatabase");
                    IVistaDBDDA dda = VistaDBEngine.Connections.OpenDDA();
                    // Opening without a password now fails with an exception that contains error
                    // code 116.
                    Assert.True(Assert.Throws<VistaDBException>(() => dda.OpenDatabase(file, VistaDBDatabaseOpenMode.NonexclusiveReadOnly, null)).Contains(116));
                    OpenAs(f, file, "pw2", VistaDBDatabaseOpenMode.ExclusiveReadWrite);

                    // Database > Pack Database: asks, packs, reopens with the data
                    ToolStripMenuItem menu = Ui.Get<ToolStripMenuItem>(f, "dataBAseToolStripMenuItem");
                    // Yes confirms the pack, and OK dismisses the "Database packed" message. The
                    // database is reopened, and all 3 rows of T are still there.
                    d.Expect(Dialogs.Answer(DialogResult.Yes), Dialogs.Answer(DialogResult.OK));
                    menu.DropDownItems.Cast<ToolStripItem>().First(i => i.Text == "&Pack Database").PerformClick();
                    Assert.Contains("Database packed", d.Seen.Last());
                    Assert.Equal(3L, Db(f).OpenTable("T", false, true).RowCount);

                    // Database > Repair Database wants the database closed first
                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    // Repair while a database is open only shows a message asking to close it.
                    menu.DropDownItems.Cast<ToolStripItem>().First(i => i.Text == "&Repair Database").PerformClick();
                    Assert.Contains("Close current database", d.Seen.Last());
                    Ui.Call(f, "ClearDatabase");
                    // With the database closed, RepairDatabase returns true for the right
                    // password. For a wrong one it returns false and shows a message answered by
                    // the queued OK.
                    Assert.True((bool)Ui.Call(f, "RepairDatabase", file, "pw2"));
                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    Assert.False((bool)Ui.Call(f, "RepairDatabase", file, "wrong"));
                    Assert.Contains("Invalid or missing password", d.Seen.Last());
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void TransactionsFromTheToolbarCommitAndRollBack()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    NewDatabase(f, dir, null);
                    RunSql(f, "CREATE TABLE T (A INT); INSERT INTO T VALUES (1), (2)");
                    Ui.Call(f, "FillTreeView");
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T");
                    ToolStripLabel level = Ui.Get<ToolStripLabel>(f, "toolStripLabelTransLevel");

                    // Two clicks on Start nest two transactions, so the level label reads 2.
                    Ui.Call(f, "toolStripButtonStart_Click", null, EventArgs.Empty);
                    Ui.Call(f, "toolStripButtonStart_Click", null, EventArgs.Empty);
                    Assert.Equal("2", level.Text);
                    d.Expect(Dialogs.Answer(DialogResult.Yes));
                    f.DeleteAllRecords();
                    Assert.Equal(0L, Db(f).OpenTable("T", false, true).RowCount);
                    // Rollback undoes only the inner level: the level drops to 1 and both deleted
                    // rows are back.
                    Ui.Call(f, "toolStripButtonRollBack_Click", null, EventArgs.Empty);
                    Assert.Equal("1", level.Text);
                    Assert.Equal(2L, Db(f).OpenTable("T", false, true).RowCount);

                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T");
                    d.Expect(Dialogs.Answer(DialogResult.Yes));
                    f.DeleteAllRecords();
                    // Commit closes the last open level, so the level drops to 0, the commit
                    // button is disabled, and the delete stays.
                    Ui.Call(f, "toolStripButtonCommit_Click", null, EventArgs.Empty);
                    Assert.Equal("0", level.Text);
                    Assert.False(Ui.Get<ToolStripButton>(f, "toolStripButtonCommit").Enabled);
                    Assert.Equal(0L, Db(f).OpenTable("T", false, true).RowCount);
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void OptionsAndWindowPositionAreKeptInTheRegistry()
        {
            Ui.Run(() =>
            {
                string family = System.Drawing.FontFamily.GenericSansSerif.Name;
                using (MainForm f = new MainForm())
                {
                    f.Show();
                    using (new Dialogs(Dialogs.With<OptionsForm>(o =>
                    {
                        // Every value differs from the form's starting options, so reading each
                        // one back in the next instance proves it was kept.
                        o.NullCellsText = "(none)"; o.NullTextFont = new System.Drawing.Font(family, 12);
                        o.NullTextColor = System.Drawing.Color.Red; o.CacheSize = 7;
                        o.AutoOpenConfig = false; o.AutoSaveConfig = false; o.AutoOpenDB = false;
                    })))
                        Ui.Call(f, "optionsToolStripMenuItem_Click", null, EventArgs.Empty);
                    // The bounds are set before Close so the next MainForm must start with exactly
                    // this rectangle.
                    f.SetBounds(123, 45, 900, 700);
                    f.Close();
                }
                using (MainForm f = new MainForm())
                {
                    Assert.Equal("(none)", Ui.Get<string>(f, "nullText"));
                    Assert.Equal(12f, Ui.Get<System.Drawing.Font>(f, "nullFont").Size);
                    // Colors are compared by ARGB, because Color equality also compares whether a
                    // color is named, and Color.Red is a named color.
                    Assert.Equal(System.Drawing.Color.Red.ToArgb(), Ui.Get<System.Drawing.Color>(f, "nullColor").ToArgb());
                    Assert.Equal(7, Ui.Get<int>(f, "cacheSize"));
                    Assert.False(Ui.Get<bool>(f, "autoSaveConfigFile"));
                    Assert.False(Ui.Get<bool>(f, "autoOpenConfigFile"));
                    Assert.False(Ui.Get<bool>(f, "autoOpenDatabase"));
                    Assert.Equal(new System.Drawing.Rectangle(123, 45, 900, 700), f.Bounds);
                    // back to the settings the other tests start from
                    Ui.Set(f, "autoSaveConfigFile", true);
                    Ui.Set(f, "autoOpenConfigFile", true);
                    // The reset flags are kept by showing and closing this instance, as the first
                    // instance's options were.
                    f.Show();
                    f.Close();
                }
            });
        }

        // Finds the file name box and the accept button of the file dialog.
        internal static DialogResult ChooseFile(Form dialog, string file)
        {
            // Collects every control of the dialog recursively. walk is declared null first so the
            // lambda can call itself.
            var all = new System.Collections.Generic.List<Control>();
            Action<Control> walk = null;
            walk = c => { all.Add(c); foreach (Control child in c.Controls) walk(child); };
            walk(dialog);
            // The first editable combo box (DropDown style) is taken to be the file name box.
            all.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            all.OfType<Button>().First(b => b.Text == "Save" || b.Text == "Open" || b.Text == "OK").PerformClick();
            // OK is the dialog result handed back to Dialogs for this dialog.
            return DialogResult.OK;
        }

        [Fact]
        public void SavesSavesAsAndLoadsTheDatabaseConfiguration()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    string file = NewDatabase(f, dir, null);
                    // the data view's row is kept when another node is shown
                    RunSql(f, "CREATE TABLE D (A INT); INSERT INTO D VALUES (1), (2), (3)");
                    Ui.Call(f, "FillTreeView");
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "D", "Data");
                    DataGridView grid = Ui.Get<DataForm>(f, "dataForm").Grid;
                    // Row 2 is the current row of D. Switching to another node keeps it, and
                    // saving writes it as RecNo 2 in the .vdc5 file.
                    grid.CurrentCell = grid.Rows[2].Cells[0];
                    Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables");
                    Ui.Call(f, "saveConfigurationToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.Contains("<RecNo>2</RecNo>", File.ReadAllText(Path.ChangeExtension(file, "vdc5")));
                    DataBaseConfiguration config = Ui.Get<DataBaseConfiguration>(f, "dbConfig");
                    // Entries are keyed by table name and written as given, even for T, which this
                    // database does not contain.
                    config["T"] = new TableConfigInfo { RecNo = 5, IndexName = "IX" };
                    Ui.Call(f, "saveConfigurationToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.True(File.Exists(Path.ChangeExtension(file, "vdc5")));

                    string other = Path.Combine(dir, "other.vdc5");
                    // RecNo 9 goes only to other.vdc5 through Save As, so the default file still
                    // holds 5.
                    config["T"] = new TableConfigInfo { RecNo = 9 };
                    d.Expect(dlg => ChooseFile(dlg, other));
                    Ui.Call(f, "saveConfigurationAsToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.True(File.Exists(other));

                    // The entry is blanked so the values read afterwards must come from the files:
                    // 5 and "IX" from the default file, then 9 from other.vdc5.
                    config["T"] = new TableConfigInfo();
                    Ui.Call(f, "LoadDBConfiguration", false);
                    Assert.Equal(5, config["T"].RecNo);
                    Assert.Equal("IX", config["T"].IndexName);
                    d.Expect(dlg => ChooseFile(dlg, other));
                    Ui.Call(f, "openDatabaseConfigurationToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.Equal(9, config["T"].RecNo);
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void PrintsTheRightPanelAndShowsAbout()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    NewDatabase(f, dir, null);
                    string about = null;
                    // The handler copies the About form's Info text so it can be checked after the
                    // dialog closes.
                    d.Expect(Dialogs.With<AboutForm>(a => about = a.Info));
                    Ui.Call(f, "aboutToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.Contains("VistaDB Table Editor", about);
                    Assert.Contains("Engine: VistaDB", about);

                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    Ui.Call(f, "printMainWindowToolStripMenuItem_Click", null, EventArgs.Empty);
                    // The print command opens a print preview, which Seen records under a text
                    // starting with its type name.
                    Assert.StartsWith("PrintPreviewDialog", d.Seen.Last());
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }
    }
}
