using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using VistaDB;
using Xunit;
using static DBASampleTool.Tests.EditorTests;

namespace DBASampleTool.Tests
{
    public class DataTests
    {
        static void WithData(Action<MainForm, Dialogs, string> body)
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    NewDatabase(f, dir, null);
                    RunSql(f, "CREATE TABLE T (Id INT, V NVARCHAR(10)); INSERT INTO T VALUES (1, 'a'), (2, 'b'), (3, 'c');"
                        + "CREATE TABLE U (W INT); INSERT INTO U VALUES (7)");
                    Ui.Call(f, "FillTreeView");
                    body(f, d, dir);
                    Assert.DoesNotContain("unexpected", d.Seen);
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }

        [Fact]
        public void EditsTableRowsThatStayAfterReopening()
        {
            WithData((f, d, dir) =>
            {
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Data");
                DataForm form = Ui.Get<DataForm>(f, "dataForm");
                DataTable rows = form.Rows;
                Assert.Equal(3, rows.Rows.Count);
                rows.Rows.Add(DBNull.Value, 4, "d");
                rows.Rows[0]["V"] = "z";
                rows.Rows[1].Delete();

                // a value of the wrong type goes to the grid's error handler
                DataGridView grid = form.Grid;
                grid.CurrentCell = grid.Rows[0].Cells["Id"];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "abc";
                d.Expect(Dialogs.Answer(DialogResult.OK));
                grid.EndEdit();
                Assert.StartsWith("MessageBoxForm", d.Seen.Last());
                grid.CancelEdit();

                string file = Db(f).Name;
                Ui.Call(f, "ClearDatabase");
                OpenAs(f, file, null, VistaDBDatabaseOpenMode.NonexclusiveReadWrite);
                Assert.Equal("3 row(s) returned", RunSql(f, "SELECT * FROM T WHERE (Id = 1 AND V = 'z') OR Id = 3 OR (Id = 4 AND V = 'd')"));
                Assert.Equal("3 row(s) returned", RunSql(f, "SELECT * FROM T"));
            });
        }

        [Fact]
        public void ShowsAViewsRowsReadOnly()
        {
            WithData((f, d, dir) =>
            {
                RunSql(f, "CREATE VIEW Big AS SELECT * FROM T WHERE Id > 1");
                Ui.Call(f, "FillTreeView");
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Views", "Big", "Data");
                DataGridView grid = Ui.Get<DataGridView>(f, "dataGridView");
                Assert.True(grid.ReadOnly);
                Assert.Equal(2, ((DataTable)grid.DataSource).Rows.Count);
            });
        }

        [Fact]
        public void RunsSqlAndSavesAndOpensQueries()
        {
            WithData((f, d, dir) =>
            {
                Assert.Equal("3 row(s) returned", RunSql(f, "SELECT * FROM T"));
                Assert.Equal(3, Ui.Get<SQLForm>(f, "sqlForm").Results.Rows.Count);
                Assert.Equal("2 row(s) affected", RunSql(f, "UPDATE T SET V = 'x' WHERE Id > 1"));
                Assert.Contains("no such table: Nope", RunSql(f, "SELECT * FROM Nope"));

                string query = Path.Combine(dir, "q.vsql5");
                RunSql(f, "SELECT V FROM T");
                d.Expect(dlg => ChooseFile(dlg, query));
                Ui.Call(f, "saveQueryToolStripMenuItem_Click_1", null, EventArgs.Empty);
                Assert.Equal("SELECT V FROM T", File.ReadAllText(query));
                Ui.Get<SQLForm>(f, "sqlForm").QueryText = "";
                d.Expect(dlg => ChooseFile(dlg, query));
                Ui.Call(f, "OpenQuery");
                Assert.Equal("SELECT V FROM T", Ui.Get<SQLForm>(f, "sqlForm").QueryText);
                using (MainForm g = new MainForm(query))
                    Assert.Equal("SELECT V FROM T", Ui.Get<SQLForm>(g, "sqlForm").QueryText);
            });
        }

        [Fact]
        public void CreatesAltersTestsRenamesAndDropsViews()
        {
            WithData((f, d, dir) =>
            {
                Ui.Call(f, "CreateViewForm", Ui.Get<ToolStripItem>(f, "createNewVIewToolStripMenuItem"), EventArgs.Empty);
                CreateViewForm form = Application.OpenForms.OfType<CreateViewForm>().Last();
                form.ViewName = "V1";
                form.Description = "first";
                form.SqlExpression = "SELECT Id FROM T";
                Assert.Equal(3, form.Test());
                Assert.True(form.Save());
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Views", "V1");
                Assert.Contains("Description|first", Rows(f));

                Ui.Call(f, "CreateViewForm", Ui.Get<ToolStripItem>(f, "alterViewToolStripMenuItem"), EventArgs.Empty);
                form = Application.OpenForms.OfType<CreateViewForm>().Last();
                Assert.Equal("SELECT Id FROM T", form.SqlExpression);
                form.SqlExpression = "SELECT Id, V FROM T WHERE Id < 3";
                form.Aliases = "Num, Val";
                Assert.True(form.Save());
                Assert.Equal(new[] { "Num", "Val" }, Node(f, "new.vdb5", "Views", "V1", "Columns").Nodes.Cast<TreeNode>().Select(n => n.Text));

                TreeNode view = Node(f, "new.vdb5", "Views", "V1");
                Ui.Call(f, "mainTreeView_AfterLabelEdit", Tree(f), new NodeLabelEditEventArgs(view, "V2"));
                Assert.Equal("2 row(s) returned", RunSql(f, "SELECT * FROM V2"));
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Views", "V2");
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "DropView", null, EventArgs.Empty);
                Assert.Empty(Node(f, "new.vdb5", "Views").Nodes);
            });
        }

        [Fact]
        public void ExportsTablesToXmlAndImportsThemIntoAnotherDatabase()
        {
            WithData((f, d, dir) =>
            {
                string xml = Path.Combine(dir, "data.xml");
                d.Expect(dlg => { ((XMLForm)dlg).Export(xml); return DialogResult.Cancel; });
                Ui.Call(f, "xMLImportAndExportToolStripMenuItem_Click", null, EventArgs.Empty);

                string other = Path.Combine(dir, "other.vdb5");
                VistaDB.DDA.VistaDBEngine.Connections.OpenDDA().CreateDatabase(other, false, null, 4, 1033, false).Close();
                Ui.Call(f, "ClearDatabase");
                OpenAs(f, other, null, VistaDBDatabaseOpenMode.NonexclusiveReadWrite);
                d.Expect(dlg => { ((XMLForm)dlg).Import(xml); return DialogResult.Cancel; });
                Ui.Call(f, "xMLImportAndExportToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "T", "U" }, Db(f).GetTableNames());
                Assert.Equal("1 row(s) returned", RunSql(f, "SELECT * FROM T WHERE Id = 2 AND V = 'b'"));
                Assert.Equal("3 row(s) returned", RunSql(f, "SELECT * FROM T"));
                Assert.Equal("1 row(s) returned", RunSql(f, "SELECT * FROM U WHERE W = 7"));
            });
        }
    }
}
