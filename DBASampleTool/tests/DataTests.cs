/*
 * Tests the editor's data features by driving MainForm end to end: editing table rows in the grid,
 * showing a view's rows, running SQL and saving or opening query files, managing views, and
 * exporting and importing XML between databases. Each test makes a fresh temporary directory, runs
 * its body through Ui.Run with a shown MainForm, and builds a database with Open. It then works
 * the form through its controls and through private members that Ui reaches by name. A Dialogs
 * instance is given the answers for the dialogs the next step opens, and records what it saw in
 * Seen. Tree nodes are found by their text, so the tree must be refilled after schema changes
 * before Node can find new nodes.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;
using Xunit;

namespace DBASampleTool.Tests
{
    // Table data, view data, the SQL window, views and XML import/export.
    public class DataTests
    {
        /// <summary>
        /// The form's main tree and list, fetched through Ui by their member names.
        /// </summary>
        static TreeView Tree(MainForm f) { return Ui.Get<TreeView>(f, "mainTreeView"); }
        static ListView List(MainForm f) { return Ui.Get<ListView>(f, "listViewMain"); }

        /// <summary>
        /// Walks the tree one path element per level, starting from the root nodes and following
        /// the first child whose text matches; for example Node(f, "data.vdb5", "Tables", "People",
        /// "Data") goes root, Tables, People, Data. Returns null as soon as a level has no match,
        /// so a missing node gives null here instead of throwing.
        /// </summary>
        static TreeNode Node(MainForm f, params string[] path)
        {
            TreeNodeCollection nodes = Tree(f).Nodes;
            TreeNode node = null;
            foreach (string text in path)
            {
                node = nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == text);
                if (node == null)
                    return null;
                nodes = node.Nodes;
            }
            return node;
        }

        // A new database with the table People (3 rows, one Age null), opened in the editor.
        static string Open(MainForm f, string dir, string name)
        {
            // The order matters: the file is created, then opened through the form, then filled
            // with SQL, and only then is the tree refilled so that People and its child nodes can
            // be found.
            string file = Path.Combine(dir, name);
            // The DDA handle is closed at once, so it is not held while the form opens the file in
            // exclusive mode.
            VistaDBEngine.Connections.OpenDDA().CreateDatabase(file, false, null, 4, 1033, false).Close();
            f.SetDDAConnectionParameters(file, null, VistaDBDatabaseOpenMode.ExclusiveReadWrite, false);
            Assert.True(f.OpenDatabase(false));
            // Both statements run in one call, separated by ';'. Bob's Age is NULL, which later
            // assertions depend on, such as the Adults view and the empty Age after import.
            Sql(f, "CREATE TABLE People (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(50) NOT NULL, Age INT);" +
                "INSERT INTO People (Name, Age) VALUES ('Ann', 30), ('Bob', NULL), ('Cid', 50)");
            // Refills the tree so the new People table appears under Tables.
            Ui.Call(f, "FillTreeView");
            return file;
        }

        /// <summary>
        /// ShowSQLWnd is called first so the form's sqlForm is shown before its query text is set
        /// and run; the SQLForm is returned so callers can read Results or Messages.
        /// </summary>
        static SQLForm Sql(MainForm f, string sql)
        {
            Ui.Call(f, "ShowSQLWnd");
            SQLForm sqlForm = Ui.Get<SQLForm>(f, "sqlForm");
            sqlForm.QueryText = sql;
            sqlForm.RunQuery();
            return sqlForm;
        }

        static string[] Column(DataTable t, string column)
        {
            // Convert.ToString turns DBNull into "", which is why a null Age is expected as "" in
            // the assertions.
            return t.Rows.Cast<DataRow>().Select(r => Convert.ToString(r[column])).ToArray();
        }

        // Types a value into a grid cell and commits it.
        static void Type(DataGridView grid, int row, string column, string text)
        {
            grid.CurrentCell = grid.Rows[row].Cells[column];
            // BeginEdit(true) selects the cell's current text, so setting EditingControl.Text
            // replaces it. EndEdit then pushes the text through the grid's parsing, where a value
            // of the wrong type reaches the grid's error handler.
            grid.BeginEdit(true);
            grid.EditingControl.Text = text;
            grid.EndEdit();
        }

        [Fact]
        public void TableDataIsEditedInTheGridAndPersists()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    string file = Open(f, dir, "data.vdb5");
                    // Selecting the Data node is what shows the table in the form's dataForm,
                    // whose Grid and Rows table are used below.
                    Tree(f).SelectedNode = Node(f, "data.vdb5", "Tables", "People", "Data");
                    DataForm data = Ui.Get<DataForm>(f, "dataForm");
                    DataGridView grid = data.Grid;
                    Assert.Equal(new[] { "Ann", "Bob", "Cid" }, Column(data.Rows, "Name"));
                    // edit (written at once), add (written when the grid leaves the row), delete
                    Type(grid, 0, "Name", "Anna");
                    data.AddRow();
                    Type(grid, 3, "Name", "Dan");
                    Type(grid, 3, "Age", "7");
                    // Moving to row 0 takes the grid off the new row 3, which writes it. The
                    // autoincrement then gives it Id 4, after the three rows Open inserted.
                    grid.CurrentCell = grid.Rows[0].Cells["Name"];
                    Assert.Equal("4", Convert.ToString(data.Rows.Rows[3]["Id"]));
                    grid.CurrentCell = grid.Rows[2].Cells["Name"];
                    // Row 2 is Cid, so Cid is missing from the names read after the reopen.
                    data.DeleteRow();

                    // a wrong type is reported by the grid's error handler
                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    Type(grid, 0, "Age", "abc");
                    Assert.Contains("Invalid value for column Age", d.Seen.Last());
                    // Drops the rejected "abc" so the cell keeps its earlier value.
                    grid.CancelEdit();
                    // a value the table refuses is not taken
                    Assert.Contains("NOT NULL", Assert.Throws<VistaDB.Diagnostic.VistaDBException>(() => data.Rows.Rows[1]["Name"] = DBNull.Value).Message);
                    // leaving the data view writes a new row too
                    data.AddRow();
                    Type(grid, 3, "Name", "Eve");
                    // Dan was written when the grid left row 3 earlier. Eve is still on the new
                    // row here, so switching to the Columns node is what writes her.
                    Tree(f).SelectedNode = Node(f, "data.vdb5", "Tables", "People", "Columns");

                    // Closing and reopening read-only proves that the edits reached the file, not
                    // just the in-memory table.
                    Ui.Call(f, "ClearDatabase");
                    f.SetDDAConnectionParameters(file, null, VistaDBDatabaseOpenMode.NonexclusiveReadOnly, false);
                    Assert.True(f.OpenDatabase(false));
                    Tree(f).SelectedNode = Node(f, "data.vdb5", "Tables", "People", "Data");
                    // Ann was renamed to Anna, Cid was deleted, and Dan and Eve were added. Only
                    // Dan got an Age (7), so Eve's Age reads "".
                    Assert.Equal(new[] { "Anna", "Bob", "Dan", "Eve" }, Column(data.Rows, "Name"));
                    Assert.Equal(new[] { "30", "", "7", "" }, Column(data.Rows, "Age"));
                    // read-only database: read-only grid, and SQL that writes is refused
                    Assert.True(grid.ReadOnly);
                    // On a read-only database AddRow adds nothing, so the count stays at 4.
                    data.AddRow();
                    Assert.Equal(4, data.Rows.Rows.Count);
                    Assert.Contains("readonly", Sql(f, "DELETE FROM People").Messages);
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void ViewDataIsAReadOnlyGrid()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                {
                    f.Show();
                    Open(f, dir, "view.vdb5");
                    // The view keeps only rows with Age >= 18. Ann (30) and Cid (50) pass, while
                    // Bob's NULL Age does not compare true, so Bob is left out.
                    Sql(f, "CREATE VIEW Adults AS SELECT Name, Age FROM People WHERE Age >= 18");
                    // The tree must be refilled before Node can find the new view.
                    Ui.Call(f, "FillTreeView");
                    Tree(f).SelectedNode = Node(f, "view.vdb5", "Views", "Adults", "Data");
                    // View data is shown in the form's dataGridView, not in the dataForm used for
                    // tables, and its DataSource is a DataTable.
                    DataGridView grid = Ui.Get<DataGridView>(f, "dataGridView");
                    Assert.True(grid.Visible && grid.ReadOnly);
                    Assert.Equal(new[] { "Ann", "Cid" }, Column((DataTable)grid.DataSource, "Name"));
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }

        [Fact]
        public void SqlWindowRunsQueriesShowsErrorsAndKeepsQueryFiles()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    Open(f, dir, "sql.vdb5");
                    // Only Cid (50) has Age > 40. Results holds the rows, and Messages holds the
                    // "1 row(s) returned" count text.
                    SQLForm sql = Sql(f, "SELECT Name FROM People WHERE Age > 40");
                    Assert.Equal(new[] { "Cid" }, Column(sql.Results, "Name"));
                    Assert.Equal("1 row(s) returned", sql.Messages);
                    // Only Ann and Cid have a non-null Age, hence 2 rows affected; Bob's NULL is
                    // skipped.
                    Assert.Equal("2 row(s) affected", Sql(f, "UPDATE People SET Age = 1 WHERE Age IS NOT NULL").Messages);
                    Assert.Equal("1 row(s) affected", Sql(f, "INSERT INTO People (Name) VALUES ('Eve')").Messages);
                    // An SQL error is reported in Messages; RunQuery does not throw for it.
                    Assert.Contains("no such table: Nobody", Sql(f, "SELECT * FROM Nobody").Messages);

                    string query = Path.Combine(dir, "q.vsql5");
                    sql.QueryText = "SELECT COUNT(*) FROM People";
                    // ChooseFile fills the file dialog's name box with the query path and accepts
                    // it.
                    d.Expect(dlg => EditorTests.ChooseFile(dlg, query));
                    Ui.Call(f, "saveQueryToolStripMenuItem_Click_1", null, EventArgs.Empty);
                    Assert.Equal("SELECT COUNT(*) FROM People", File.ReadAllText(query));
                    // Empties the window, so the text checked after OpenQuery must have come from
                    // the file.
                    sql.ClearForm();
                    d.Expect(dlg => EditorTests.ChooseFile(dlg, query));
                    Ui.Call(f, "OpenQuery");
                    Assert.Equal("SELECT COUNT(*) FROM People", sql.QueryText);
                    sql.RunQuery();
                    // Four rows: the three from Open plus Eve, inserted above. The earlier UPDATE
                    // changed only ages.
                    Assert.Equal("4", Convert.ToString(sql.Results.Rows[0][0]));
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void ViewsAreCreatedAlteredTestedRenamedAndDropped()
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    Open(f, dir, "views.vdb5");
                    Tree(f).SelectedNode = Node(f, "views.vdb5", "Views");
                    // The same handler serves create and alter; the menu item passed as sender
                    // differs, here the create item and below the alter item.
                    Ui.Call(f, "CreateViewForm", Ui.Get<ToolStripMenuItem>(f, "createNewVIewToolStripMenuItem"), EventArgs.Empty);
                    // Single also asserts that exactly one CreateViewForm is open.
                    CreateViewForm form = Application.OpenForms.OfType<CreateViewForm>().Single();
                    Assert.Equal("NewView1", form.ViewName);
                    form.ViewName = "Old";
                    form.Aliases = "Who, Years";
                    form.Description = "older people";
                    form.SqlExpression = "SELECT Name, Age FROM People WHERE Age > 40";
                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    // The queued OK answers the message box raised in this step. Test returns 1
                    // because only Cid has Age > 40.
                    Assert.Equal(1, form.Test());
                    Assert.True(form.Save());
                    form.Close();
                    // The aliases become the view's column names in the tree, replacing Name and
                    // Age.
                    Assert.Equal(new[] { "Who", "Years" }, Node(f, "views.vdb5", "Views", "Old", "Columns").Nodes.Cast<TreeNode>().Select(n => n.Text));

                    // alter: the form starts from the view's definition, aliases and description
                    Tree(f).SelectedNode = Node(f, "views.vdb5", "Views", "Old");
                    Ui.Call(f, "CreateViewForm", Ui.Get<ToolStripMenuItem>(f, "alterViewToolStripMenuItem"), EventArgs.Empty);
                    form = Application.OpenForms.OfType<CreateViewForm>().Single();
                    Assert.Equal("Who, Years", form.Aliases);
                    Assert.Equal("older people", form.Description);
                    Assert.Equal("SELECT Name, Age FROM People WHERE Age > 40", form.SqlExpression);
                    // With the aliases cleared, the columns come from the select list itself, so
                    // they become Id and Name.
                    form.Aliases = "";
                    form.SqlExpression = "SELECT Id, Name FROM People WHERE Age > 20";
                    d.Expect(Dialogs.Answer(DialogResult.OK));
                    form.SqlExpression = "SELECT Missing FROM People";
                    // A select naming a column that does not exist makes Save return false and
                    // show the engine's message, answered by the OK queued above.
                    Assert.False(form.Save());
                    Assert.Contains("no such column: Missing", d.Seen.Last());
                    form.SqlExpression = "SELECT Id, Name FROM People WHERE Age > 20";
                    Assert.True(form.Save());
                    form.Close();
                    Assert.Equal(new[] { "Id", "Name" }, Node(f, "views.vdb5", "Views", "Old", "Columns").Nodes.Cast<TreeNode>().Select(n => n.Text));
                    Tree(f).SelectedNode = Node(f, "views.vdb5", "Views", "Old", "Columns");
                    Assert.Equal(new[] { "Id", "Name" }, List(f).Items.Cast<ListViewItem>().Select(i => i.Text));

                    // rename from the tree's label edit, then drop
                    TreeNode view = Node(f, "views.vdb5", "Views", "Old");
                    Tree(f).SelectedNode = view;
                    // Calls the tree's AfterLabelEdit handler directly with the new label "Grown".
                    // CancelEdit staying false means the rename was accepted.
                    var edit = new NodeLabelEditEventArgs(view, "Grown");
                    Ui.Call(f, "mainTreeView_AfterLabelEdit", Tree(f), edit);
                    Assert.False(edit.CancelEdit);
                    // Refilled so the view appears under its new name.
                    Ui.Call(f, "FillTreeView");
                    Tree(f).SelectedNode = Node(f, "views.vdb5", "Views", "Grown");
                    // The description given at creation is still shown after the rename.
                    Assert.Equal("older people", List(f).Items[5].SubItems[1].Text);
                    // Yes confirms the drop, after which the Views node has no children.
                    d.Expect(Dialogs.Answer(DialogResult.Yes));
                    Ui.Call(f, "DropView", null, EventArgs.Empty);
                    Assert.Empty(Node(f, "views.vdb5", "Views").Nodes);
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }

        [Fact]
        public void XmlExportOfTwoTablesImportsIntoAnotherDatabase()
        {
            string dir = Ui.TempDir();
            string xml = Path.Combine(dir, "export.xml");
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    Open(f, dir, "from.vdb5");
                    // Other is created but not checked for export, so the target database must end
                    // up with only People and Pets.
                    Sql(f, "CREATE TABLE Pets (Name NVARCHAR(20), Born DATETIME, Weight DECIMAL(6,2));" +
                        "INSERT INTO Pets VALUES ('Rex', '2020-01-02 00:00:00', 12.5); CREATE TABLE Other (X INT)");
                    // The With handler runs when the XML form opens: it sets the file, checks the
                    // two tables, and Export returns 2.
                    d.Expect(Dialogs.With<XMLForm>(x => { x.FileName = xml; x.CheckTables("People", "Pets"); Assert.Equal(2, x.Export()); }));
                    Ui.Call(f, "xMLImportAndExportToolStripMenuItem_Click", null, EventArgs.Empty);
                    Ui.Call(f, "ClearDatabase");

                    string other = Path.Combine(dir, "to.vdb5");
                    // A second, empty database is created and opened exclusively as the import
                    // target.
                    VistaDBEngine.Connections.OpenDDA().CreateDatabase(other, false, null, 4, 1033, false).Close();
                    f.SetDDAConnectionParameters(other, null, VistaDBDatabaseOpenMode.ExclusiveReadWrite, false);
                    Assert.True(f.OpenDatabase(false));
                    d.Expect(Dialogs.With<XMLForm>(x => { x.FileName = xml; Assert.Equal(4, x.Import()); }));
                    Ui.Call(f, "xMLImportAndExportToolStripMenuItem_Click", null, EventArgs.Empty);
                    Assert.Equal(new[] { "People", "Pets" }, Node(f, "to.vdb5", "Tables").Nodes.Cast<TreeNode>().Select(n => n.Text));
                    // Rows are joined as Name|Age in Id order; Bob's DBNull Age joins as an empty
                    // string, giving "Bob|".
                    Assert.Equal("Ann|30;Bob|;Cid|50", string.Join(";", Sql(f, "SELECT Name, Age FROM People ORDER BY Id").Results.Rows
                        .Cast<DataRow>().Select(r => r[0] + "|" + r[1])));
                    DataRow pet = Sql(f, "SELECT * FROM Pets").Results.Rows[0];
                    Assert.Equal("Rex", pet["Name"]);
                    // The DATETIME and DECIMAL(6,2) values come back equal after the round trip
                    // through XML.
                    Assert.Equal(new DateTime(2020, 1, 2), Convert.ToDateTime(pet["Born"]));
                    Assert.Equal(12.5m, Convert.ToDecimal(pet["Weight"]));
                    Ui.Call(f, "ClearDatabase");
                    Assert.DoesNotContain("unexpected", d.Seen);
                }
            });
        }
    }
}
