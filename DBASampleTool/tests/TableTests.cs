/*
 * Tests table editing in MainForm. WithTable builds a new database with table T (Id, V) holding
 * two rows, using helpers imported from EditorTests (NewDatabase, RunSql, Node, Db, Tree, Rows,
 * OpenAs). It passes the form and one shared Dialogs object to the test body. Before each call
 * that shows a dialog, the body queues on Dialogs the answers or edit-form settings to apply.
 * Afterwards it reads the messages from Seen. Results are checked against the engine schema
 * through Db and against the tree through Node, for tables, identity and defaults, indexes, check
 * constraints and foreign keys.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using VistaDB.DDA;
using Xunit;
using static DBASampleTool.Tests.EditorTests;

namespace DBASampleTool.Tests
{
    public class TableTests
    {
        static CreateTableForm OpenTableForm(MainForm f, string menuItem)
        {
            // The menu item passed as sender is the only thing that changes between create, alter
            // and copy. Last takes the most recently opened table form.
            Ui.Call(f, "CreateTableForm", Ui.Get<ToolStripItem>(f, menuItem), EventArgs.Empty);
            return Application.OpenForms.OfType<CreateTableForm>().Last();
        }

        static string[] ColumnNames(MainForm f, string table)
        {
            // Names come back in the schema's column order, which the tests compare against exact
            // arrays.
            return Db(f).TableSchema(table).Select(c => c.Name).ToArray();
        }

        static TreeNode Table(MainForm f, string table)
        {
            // Tables are found by node text under the node named new.vdb5.
            return Node(f, "new.vdb5", "Tables", table);
        }

        // Starts the editor on a new database with table T (Id, V) and the given rows.
        static void WithTable(Action<MainForm, Dialogs> body)
        {
            string dir = Ui.TempDir();
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm())
                using (Dialogs d = new Dialogs())
                {
                    f.Show();
                    NewDatabase(f, dir, null);
                    // T starts with rows Id 1 'a' and Id 2 'b'. Later row counts start from these
                    // two.
                    RunSql(f, "CREATE TABLE T (Id INT, V NVARCHAR(10)); INSERT INTO T VALUES (1, 'a'), (2, 'b')");
                    Ui.Call(f, "FillTreeView");
                    body(f, d);
                    // The test fails if any recorded dialog text contains "unexpected".
                    Assert.DoesNotContain("unexpected", d.Seen);
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }

        [Fact]
        public void CreatesAltersCopiesEmptiesAndDropsATable()
        {
            WithTable((f, d) =>
            {
                CreateTableForm form = OpenTableForm(f, "createToolStripMenuItem");
                form.TableName = "People";
                // Each row gives column name, type, a number, a flag, a caption and one more text.
                // "Full name" in the fifth place is read back as the Name column's Caption.
                form.ColumnsGrid.Rows.Add("Id", "Int", 0, false, "", "");
                form.ColumnsGrid.Rows.Add("Name", "NVarChar", 40, true, "Full name", "");
                form.ColumnsGrid.Rows.Add("Born", "DateTime", 0, true, "", "");
                form.ColumnsGrid.Rows.Add("Photo", "Image", 0, true, "", "");
                Assert.True(form.Save());
                Assert.Equal(new[] { "Id", "Name", "Born", "Photo" }, ColumnNames(f, "People"));
                Assert.Equal("Full name", Db(f).TableSchema("People")["Name"].Caption);
                // The row inserted here must survive the alter below, which is checked by finding
                // it under the renamed column.
                RunSql(f, "INSERT INTO People (Id, Name) VALUES (1, 'Ann')");

                // alter: rename the table and a column, change a type, drop one column, add one
                Tree(f).SelectedNode = Table(f, "People");
                form = OpenTableForm(f, "toolStripMenuItemAlterTbl");
                form.TableName = "Persons";
                // Grid rows are indexed by position: 1 is Name, 2 is Born and 3 is Photo, which is
                // removed before Age is added.
                form.ColumnsGrid.Rows[1].Cells["ColumnName"].Value = "FullName";
                form.ColumnsGrid.Rows[2].Cells["Type"].Value = "SmallDateTime";
                form.ColumnsGrid.Rows.RemoveAt(3);
                form.ColumnsGrid.Rows.Add("Age", "SmallInt", 0, true, "", "");
                Assert.True(form.Save());
                Assert.Equal(new[] { "Id", "FullName", "Born", "Age" }, ColumnNames(f, "Persons"));
                // The tree's Columns node must match the schema's order after the alter.
                Assert.Equal(ColumnNames(f, "Persons"), Node(f, "new.vdb5", "Tables", "Persons", "Columns").Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.Equal(VistaDB.VistaDBType.SmallDateTime, Db(f).TableSchema("Persons")["Born"].Type);
                Assert.Equal("1 row(s) returned", RunSql(f, "SELECT * FROM Persons WHERE FullName = 'Ann'"));

                // copy the structure from the Table menu and from the context menu
                foreach (var copy in new[] { new[] { "copyStructToolStripMenuItem", "Copy1" }, new[] { "cmCopyTblStruct", "Copy2" } })
                {
                    Tree(f).SelectedNode = Table(f, "Persons");
                    form = OpenTableForm(f, copy[0]);
                    Assert.Equal("Persons", form.TableName);
                    form.TableName = copy[1];
                    Assert.True(form.Save());
                    Assert.Equal(ColumnNames(f, "Persons"), ColumnNames(f, copy[1]));
                    Assert.Equal(0L, Db(f).OpenTable(copy[1], false, true).RowCount);
                }

                // a column altered after a copy alters the table itself
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "Persons", "Columns", "Age");
                Ui.Call(f, "CreateColumnForm", Ui.Get<ToolStripItem>(f, "cmAlterColumn"), EventArgs.Empty);
                form = Application.OpenForms.OfType<CreateTableForm>().Last();
                form.ColumnsGrid.Rows[3].Cells["ColumnName"].Value = "Years";
                Assert.True(form.Save());
                Assert.Equal(new[] { "Id", "FullName", "Born", "Years" }, ColumnNames(f, "Persons"));

                // delete all records, then drop the table
                Tree(f).SelectedNode = Table(f, "Persons");
                // The queued Yes answers the confirmation that DeleteAllRecords shows.
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                f.DeleteAllRecords();
                Assert.Equal(0L, Db(f).OpenTable("Persons", false, true).RowCount);
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "dropTableToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.DoesNotContain("Persons", Db(f).GetTableNames());
                Assert.DoesNotContain("Persons", Node(f, "new.vdb5", "Tables").Nodes.Cast<TreeNode>().Select(n => n.Text));
            });
        }

        [Fact]
        public void RefusedCreateTableKeepsTheExistingTable()
        {
            WithTable((f, d) =>
            {
                CreateTableForm form = OpenTableForm(f, "createToolStripMenuItem");
                form.TableName = "T";
                form.ColumnsGrid.Rows.Add("Id", "Int", 0, false, "", "");
                d.Expect(Dialogs.Answer(DialogResult.OK));
                // T already exists, so Save returns false with the engine's message, and T keeps
                // its two rows.
                Assert.False(form.Save());
                Assert.Contains("Table already exists: T", d.Seen.Last());
                Assert.Equal(2L, Db(f).OpenTable("T", false, true).RowCount);

                // a copy under a name already taken adds no node
                Tree(f).SelectedNode = Table(f, "T");
                // The copy form starts with the source name T, so saving it unchanged is refused
                // in the same way.
                form = OpenTableForm(f, "cmCopyTblStruct");
                d.Expect(Dialogs.Answer(DialogResult.OK));
                Assert.False(form.Save());
                Assert.Contains("Table already exists: T", d.Seen.Last());
                Assert.Single(Node(f, "new.vdb5", "Tables").Nodes.Cast<TreeNode>(), n => n.Text == "T");
            });
        }

        [Fact]
        public void SetsAndDropsIdentityAndDefaultValue()
        {
            WithTable((f, d) =>
            {
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Columns", "Id");
                // When the identity form is shown, Dialogs.With fills it with seed 10 and step 5.
                d.Expect(Dialogs.With<IdentDefaultEditForm>(i => { i.SeedExpression = "10"; i.StepExpression = "5"; }));
                Ui.Call(f, "setIdentityToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Contains("Identity Seed Value|10", Rows(f));
                Assert.Contains("Identity Step Expression|5", Rows(f));
                RunSql(f, "DELETE FROM T; INSERT INTO T (V) VALUES ('x'); INSERT INTO T (V) VALUES ('y')");
                // After the delete, the second insert is expected at Id 15, one step of 5 past the
                // seed of 10.
                Assert.Equal("1 row(s) returned", RunSql(f, "SELECT * FROM T WHERE Id = 15 AND V = 'y'"));
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "dropIdentityToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.DoesNotContain(Rows(f), r => r.StartsWith("Identity"));

                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Columns", "V");
                // The quotes make 'none' a string expression. The insert below leaves V out, so V
                // takes 'none'.
                d.Expect(Dialogs.With<IdentDefaultEditForm>(i => { i.Vexpression = "'none'"; i.UseInUpdate = true; i.DefaultDescription = "d"; }));
                Ui.Call(f, "setDefaultValueToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Contains("Default Value Expression|'none'", Rows(f));
                Assert.Contains("Use Default Value In Update|True", Rows(f));
                RunSql(f, "INSERT INTO T (Id) VALUES (99)");
                Assert.Equal("1 row(s) returned", RunSql(f, "SELECT * FROM T WHERE Id = 99 AND V = 'none'"));
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "dropDefaultValueToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.DoesNotContain(Rows(f), r => r.StartsWith("Default Value"));
            });
        }

        // Modify through the objects manager the table's folder shows, on the object's row.
        static void Modify(MainForm f, string folder, string name)
        {
            Ui.Call(f, "FillTreeView");
            Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", folder);
            TableObjectsManagerForm manager = Ui.Get<TableObjectsManagerForm>(f, "tableObjectsManagerForm");
            ListView list = Ui.Get<ListView>(manager, "listViewObjects");
            list.Items.Cast<ListViewItem>().First(i => i.Text == name).Selected = true;
            manager.Modify();
        }

        [Fact]
        public void CreatesModifiesAndDropsIndexes()
        {
            WithTable((f, d) =>
            {
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T");
                d.Expect(Dialogs.With<IndexEditForm>(i => { i.IndexName = "IX_V"; i.KeyExpression = "V"; i.Unique = true; }));
                Ui.Call(f, "CreateIndex");
                d.Expect(Dialogs.With<IndexEditForm>(i => { i.IndexName = "PK_T"; i.KeyExpression = "Id"; i.PK = true; }));
                Ui.Call(f, "CreateIndex");
                IVistaDBTableSchema schema = Db(f).TableSchema("T");
                Assert.True(schema.Indexes["IX_V"].Unique);
                Assert.True(schema.Indexes["PK_T"].Primary);
                Assert.Equal(new[] { "IX_V", "PK_T" }, Node(f, "new.vdb5", "Tables", "T", "Indexes").Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(n => n));

                // a key naming a missing column is refused with the engine's message
                d.Expect(Dialogs.With<IndexEditForm>(i => { i.IndexName = "IX_Bad"; i.KeyExpression = "Nope"; }),
                    Dialogs.Answer(DialogResult.OK), Dialogs.Answer(DialogResult.Cancel));
                Ui.Call(f, "CreateIndex");
                Assert.Contains("no such column: Nope", d.Seen[d.Seen.Count - 2]);
                Assert.Null(Db(f).TableSchema("T").Indexes["IX_Bad"]);

                // Only Unique is changed. The rest of the index comes from the form as the manager
                // fills it.
                d.Expect(Dialogs.With<IndexEditForm>(i => i.Unique = false));
                Modify(f, "Indexes", "IX_V");
                Assert.False(Db(f).TableSchema("T").Indexes["IX_V"].Unique);

                // The tree is refilled before the index node is selected for the drop.
                Ui.Call(f, "FillTreeView");
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Indexes", "IX_V");
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "DropIndex");
                Assert.Null(Db(f).TableSchema("T").Indexes["IX_V"]);
            });
        }

        [Fact]
        public void CreatesModifiesAndDropsCheckConstraints()
        {
            WithTable((f, d) =>
            {
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T");
                // 'toolong' has 7 characters, so the insert below fails a limit of 5 and passes
                // the later limit of 9.
                d.Expect(Dialogs.With<ConstraintsEditForm>(c => { c.ConstrName = "CK_V"; c.ConstrExpression = "length(V) < 5"; c.ConstrDescription = "short"; }));
                Ui.Call(f, "CreateConstraint");
                Assert.Equal("short", Db(f).TableSchema("T").Constraints["CK_V"].Description);
                Assert.Contains("CHECK constraint failed", RunSql(f, "INSERT INTO T VALUES (3, 'toolong')"));

                d.Expect(Dialogs.With<ConstraintsEditForm>(c => c.ConstrExpression = "length(V) < 9"));
                Modify(f, "Constraints", "CK_V");
                Assert.Equal("length(V) < 9", Db(f).TableSchema("T").Constraints["CK_V"].Expression);
                Assert.Equal("1 row(s) affected", RunSql(f, "INSERT INTO T VALUES (3, 'toolong')"));

                // a modify that the rows break shows the engine's error and keeps the constraint
                d.Expect(Dialogs.With<ConstraintsEditForm>(c => c.ConstrExpression = "length(V) < 5"), Dialogs.Answer(DialogResult.OK));
                Modify(f, "Constraints", "CK_V");
                Assert.Contains("CHECK constraint failed", d.Seen.Last());
                Assert.Equal("length(V) < 9", Db(f).TableSchema("T").Constraints["CK_V"].Expression);

                Ui.Call(f, "FillTreeView");
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Constraints", "CK_V");
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "DropConstraint");
                Assert.Empty(Db(f).TableSchema("T").Constraints);
                // Three rows remain: the two from setup plus 'toolong'. Dropping the constraint
                // leaves the data alone.
                Assert.Equal(3L, Db(f).OpenTable("T", false, true).RowCount);
            });
        }

        [Fact]
        public void CreatesModifiesAndDropsForeignKeys()
        {
            WithTable((f, d) =>
            {
                // P's Ids 1 and 2 match T's Ids, so the foreign key on T.Id holds for the existing
                // rows.
                RunSql(f, "CREATE TABLE P (Id INTEGER PRIMARY KEY); INSERT INTO P VALUES (1), (2)");
                Ui.Call(f, "FillTreeView");
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T");
                d.Expect(Dialogs.With<RelationShipEditForm>(r =>
                {
                    r.RelName = "FK_T_P"; r.ForeignKey = "Id"; r.PrimaryTableName = "P"; r.RelDesc = "rel";
                    r.UpdateIntegrity = VistaDBReferentialIntegrity.Cascade; r.DeleteIntegrity = VistaDBReferentialIntegrity.SetNull;
                }));
                Ui.Call(f, "CreateFK");
                IVistaDBRelationshipInformation fk = Db(f).Relationships["FK_T_P"];
                Assert.Equal(VistaDBReferentialIntegrity.SetNull, fk.DeleteIntegrity);
                Assert.Equal("rel", fk.Description);
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Relationships");
                // The relationships list shows the update rule, Cascade, while the delete rule is
                // SetNull at this point.
                Assert.Contains(Rows(f), r => r.Contains("FK_T_P") && r.Contains("Cascade"));

                d.Expect(Dialogs.With<RelationShipEditForm>(r => r.DeleteIntegrity = VistaDBReferentialIntegrity.Cascade));
                Modify(f, "Foreign Keys", "FK_T_P");
                Assert.Equal(VistaDBReferentialIntegrity.Cascade, Db(f).Relationships["FK_T_P"].DeleteIntegrity);

                // the parent rebuilt inside a transaction keeps the child rows
                Db(f).BeginTransaction();
                Tree(f).SelectedNode = Table(f, "P");
                CreateTableForm form = OpenTableForm(f, "toolStripMenuItemAlterTbl");
                form.ColumnsGrid.Rows.Add("Name", "NVarChar", 20, true, "", "");
                Assert.True(form.Save());
                Db(f).CommitTransaction();
                Assert.Equal(2L, Db(f).OpenTable("T", false, true).RowCount);

                // renamed while the child holds rows, its keys act under the new name
                Tree(f).SelectedNode = Table(f, "P");
                form = OpenTableForm(f, "toolStripMenuItemAlterTbl");
                form.TableName = "Q";
                Assert.True(form.Save());
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Relationships");
                Assert.Contains(Rows(f), r => r.Contains("FK_T_P") && r.Contains("|Q|"));
                Assert.Equal(2L, Db(f).OpenTable("T", false, true).RowCount);

                // Delete is now Cascade, so removing Q's Id 1 also removes T's Id 1, taking T from
                // 2 rows to 1.
                Assert.Equal("1 row(s) affected", RunSql(f, "DELETE FROM Q WHERE Id = 1"));
                Assert.Equal(1L, Db(f).OpenTable("T", false, true).RowCount);
                // a database opened afresh enforces them too
                string file = Db(f).Name;
                Ui.Call(f, "ClearDatabase");
                OpenAs(f, file, null, VistaDB.VistaDBDatabaseOpenMode.NonexclusiveReadWrite);
                Assert.Contains("FOREIGN KEY constraint failed", RunSql(f, "INSERT INTO T VALUES (9, 'x')"));

                Ui.Call(f, "FillTreeView");
                Tree(f).SelectedNode = Node(f, "new.vdb5", "Tables", "T", "Foreign Keys", "FK_T_P");
                d.Expect(Dialogs.Answer(DialogResult.Yes));
                Ui.Call(f, "DropFK");
                Assert.Null(Db(f).Relationships["FK_T_P"]);
            });
        }
    }
}
