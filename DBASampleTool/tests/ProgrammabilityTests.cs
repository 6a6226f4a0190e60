/*
 * Drives the editor's programmability branch through xUnit tests. Each test gets a fresh database
 * holding an Orders table, opened in MainForm. It then creates, lists, alters and drops stored
 * procedures, functions, CLR assemblies, CLR procedures and CLR triggers through the form's
 * private handlers and its child forms. Results are checked by reading tree node texts and the
 * main list's rows, flattened into "|"-joined strings, and by querying the engine through the
 * form's database field. Nodes are found by position from the tree root and fetched again after
 * each change instead of reusing earlier references.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.CSharp;
using VistaDB.DDA;
using Xunit;

namespace DBASampleTool.Tests
{
    // Stored procedures, functions, CLR assemblies, procedures and triggers, through MainForm.
    public class ProgrammabilityTests
    {
        /// <summary>
        /// Every node lookup below starts from this tree view, which is fetched through the Ui
        /// helper by its field name.
        /// </summary>
        static TreeView Tree(MainForm f) { return Ui.Get<TreeView>(f, "mainTreeView"); }
        /// <summary>
        /// Positional path: the fifth child of the first root. The tests use its children by index:
        /// 0 for assemblies, 1 for stored procedures and 2 for functions.
        /// </summary>
        static TreeNode Programmability(MainForm f) { return Tree(f).Nodes[0].Nodes[4]; }

        static string[] Rows(MainForm f)
        {
            // Each list item becomes one string of its subitem texts joined by "|". For example,
            // an item "Default Value" with subitem "0" gives "Default Value|0", and an empty last
            // subitem leaves a trailing bar, as in "@id|Int|Out|".
            return Ui.Get<ListView>(f, "listViewMain").Items.Cast<ListViewItem>()
                .Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray();
        }

        static TreeNode Select(MainForm f, TreeNode parent, string text)
        {
            // The match is on exact text. A missing node fails the test here instead of returning
            // null, and the found node is then selected so the main list shows its details.
            TreeNode node = parent.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == text);
            Assert.NotNull(node);
            Tree(f).SelectedNode = node;
            return node;
        }

        static string[] Texts(TreeNode node) { return node.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray(); }

        static string SqlText(MainForm f) { return Ui.Get<TextBox>(f, "sqlTextBox").Text; }

        // A database with a table, opened in the editor.
        static void WithDatabase(Action<MainForm, string> body)
        {
            string dir = Ui.TempDir();
            string file = Path.Combine(dir, "prog.vdb5");
            // Only the file on disk is needed, so the DDA database is created and disposed at
            // once, leaving MainForm to open it by path.
            using (IVistaDBDatabase db = VistaDBEngine.Connections.OpenDDA().CreateDatabase(file, false, null, 4, 1033, false)) { }
            Ui.Run(() =>
            {
                using (MainForm f = new MainForm(file))
                {
                    f.Show();
                    Ui.Set(f, "autoSaveConfigFile", true);
                    // A negative result from RunDDLSQL counts as failure. FillTreeView follows so
                    // that the new table is in the tree before the body runs.
                    Assert.True((int)Ui.Call(f, "RunDDLSQL", "CREATE TABLE Orders (id INTEGER PRIMARY KEY, total INT)") >= 0);
                    f.FillTreeView();
                    body(f, dir);
                    // ClearDatabase runs while the form still exists, before the using block
                    // disposes it.
                    Ui.Call(f, "ClearDatabase");
                }
            });
        }

        // A small assembly with public static methods, built here.
        static string BuildAssembly(string dir)
        {
            string dll = Path.Combine(dir, "MathProcs.dll");
            var options = new CompilerParameters { OutputAssembly = dll, GenerateExecutable = false };
            CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(options,
                "[assembly: System.Reflection.AssemblyVersion(\"1.2.0.0\")] namespace Procs { public static class Calc {"
                + " public static int Add(int a, int b) { return a + b; } public static string Echo(string s) { return s; }"
                + " public static void OnOrder() { } } }");
            // Any compile error fails the test before the assembly is used.
            Assert.Empty(results.Errors);
            return dll;
        }

        /// <summary>
        /// Each parameter row is name, type, default value and an output flag. In the first test,
        /// true turns into OUTPUT in the script and "0" turns into "= 0". The OK click comes last,
        /// so the name, grid and body must all be set before it.
        /// </summary>
        static void SetBody(CreateStoredProcForm form, string name, string body, params object[][] parameters)
        {
            Ui.Get<TextBox>(form, "textBoxName").Text = name;
            DataGridView grid = Ui.Get<DataGridView>(form, "gridParameters");
            // Clearing first keeps rows already in the grid, such as those an alter form starts
            // with, out of the result.
            grid.Rows.Clear();
            foreach (object[] p in parameters)
                grid.Rows.Add(p);
            Ui.Get<TextBox>(form, "textBoxBody").Text = body;
            Ui.Get<Button>(form, "buttonOk").PerformClick();
        }

        [Fact]
        public void StoredProcedureIsCreatedListedAlteredAndDropped()
        {
            WithDatabase((f, dir) =>
            {
                TreeNode procs = Programmability(f).Nodes[1];
                Tree(f).SelectedNode = procs;
                // With false, CreateChildForm opens an empty create form. With true (see the alter
                // step below), it opens the form filled from the procedure selected in the tree.
                var create = (CreateStoredProcForm)Ui.Call(f, "CreateChildForm", TypeOfInfo.StoredProc, false);
                SetBody(create, "AddOrder", "INSERT INTO Orders (total) VALUES (@total);",
                    new object[] { "@id", "Int", "", true }, new object[] { "@total", "Int", "0", false });
                // The form is disposed after OK only when the create went through.
                Assert.True(create.IsDisposed);

                procs = Programmability(f).Nodes[1];
                TreeNode proc = Select(f, procs, "AddOrder");
                // Carriage returns are stripped so the expected script can be written with "\n"
                // breaks alone.
                Assert.Contains("CREATE PROCEDURE [AddOrder]\n@id Int OUTPUT, @total Int = 0\nAS\nBEGIN\nINSERT INTO Orders", SqlText(f).Replace("\r", ""));
                Select(f, proc.Nodes[0], "@total");
                Assert.Contains("Default Value|0", Rows(f));
                Select(f, proc, "Parameters");
                // The Parameters node lists name, type, direction and default, with Out for the
                // parameter created with the true flag.
                Assert.Equal(new[] { "@id|Int|Out|", "@total|Int|In|0" }, Rows(f));

                // alter: the form starts with the parameters and body
                Tree(f).SelectedNode = proc;
                var alter = (CreateStoredProcForm)Ui.Call(f, "CreateChildForm", TypeOfInfo.StoredProc, true);
                // The two stored parameters give a row count of three here.
                Assert.Equal(3, Ui.Get<DataGridView>(alter, "gridParameters").Rows.Count);
                Assert.StartsWith("INSERT INTO Orders", Ui.Get<TextBox>(alter, "textBoxBody").Text);
                Ui.Get<TextBox>(alter, "textBoxBody").Text = "DELETE FROM Orders WHERE id = @id;";
                Ui.Get<Button>(alter, "buttonOk").PerformClick();
                Select(f, Programmability(f).Nodes[1], "AddOrder");
                Assert.Contains("BEGIN\nDELETE FROM Orders WHERE id = @id;\nEND", SqlText(f).Replace("\r", ""));

                // The Dialogs scope answers the drop confirmation with Yes, so the drop runs
                // without user input.
                using (new Dialogs(Dialogs.Answer(DialogResult.Yes)))
                    Ui.Call(f, "cmDropSp_Click", null, EventArgs.Empty);
                Assert.Empty(Programmability(f).Nodes[1].Nodes);
            });
        }

        [Fact]
        public void FunctionWithAReturnTypeIsCreatedListedAlteredAndDropped()
        {
            WithDatabase((f, dir) =>
            {
                // The functions folder must be selected before the create form opens. The return
                // type is set before SetBody because SetBody clicks OK.
                Tree(f).SelectedNode = Programmability(f).Nodes[2];
                var create = (CreateUdfForm)Ui.Call(f, "CreateChildForm", TypeOfInfo.Udfs, false);
                Ui.Get<ComboBox>(create, "comboReturnType").Text = "NVarChar";
                SetBody(create, "Twice", "RETURN @s + @s;", new object[] { "@s", "NVarChar", "", false });

                TreeNode udf = Select(f, Programmability(f).Nodes[2], "Twice");
                Assert.Contains("Return Value Type|NVarChar", Rows(f));
                Assert.Contains("(@s NVarChar)\nRETURNS NVarChar\nAS", SqlText(f).Replace("\r", ""));

                // The function selected by Select above is still the tree's selection, so the
                // alter form loads it.
                var alter = (CreateUdfForm)Ui.Call(f, "CreateChildForm", TypeOfInfo.Udfs, true);
                Assert.Equal("NVarChar", Ui.Get<ComboBox>(alter, "comboReturnType").Text);
                Ui.Get<ComboBox>(alter, "comboReturnType").Text = "BigInt";
                Ui.Get<TextBox>(alter, "textBoxBody").Text = "RETURN LEN(@s);";
                Ui.Get<Button>(alter, "buttonOk").PerformClick();
                Select(f, Programmability(f).Nodes[2], "Twice");
                Assert.Contains("Return Value Type|BigInt", Rows(f));

                // a type the engine lacks is refused and the form stays open
                Tree(f).SelectedNode = Programmability(f).Nodes[2];
                var bad = (CreateUdfForm)Ui.Call(f, "CreateChildForm", TypeOfInfo.Udfs, false);
                // "Widget" is not an engine type. The error box is answered with OK, the form
                // stays undisposed, and it is closed by hand so that no form is left open.
                Ui.Get<ComboBox>(bad, "comboReturnType").Text = "Widget";
                using (var d = new Dialogs(Dialogs.Answer(DialogResult.OK)))
                    SetBody(bad, "Broken", "RETURN 1;");
                Assert.False(bad.IsDisposed);
                bad.Close();

                Select(f, Programmability(f).Nodes[2], "Twice");
                using (new Dialogs(Dialogs.Answer(DialogResult.Yes)))
                    Ui.Call(f, "cmDropUdf_Click", null, EventArgs.Empty);
                Assert.Empty(Programmability(f).Nodes[2].Nodes);
            });
        }

        [Fact]
        public void AssemblyIsAddedListedAfterReopeningAndDropped()
        {
            WithDatabase((f, dir) =>
            {
                string dll = BuildAssembly(dir);
                Tree(f).SelectedNode = Programmability(f).Nodes[0];
                // The handler is invoked as an event with a null sender. The form it opens is then
                // found among the application's open forms, and Single fails if more than one is
                // open.
                Ui.Call(f, "CreateAssemblyForm", null, EventArgs.Empty);
                var form = Application.OpenForms.OfType<CreateAsmForm>().Single();
                Ui.Get<TextBox>(form, "textBoxFile").Text = dll;
                Ui.Get<TextBox>(form, "textBoxDescription").Text = "math procedures";
                ((Button)form.AcceptButton).PerformClick();
                Assert.True(form.IsDisposed);

                // The file name is read before ClearDatabase closes the database. Reopening it in
                // exclusive read-write mode shows that the assembly and its description were
                // stored in the file.
                string file = Ui.Get<IVistaDBDatabase>(f, "database").Name;
                Ui.Call(f, "ClearDatabase");
                f.SetDDAConnectionParameters(file, null, VistaDB.VistaDBDatabaseOpenMode.ExclusiveReadWrite, false);
                Assert.True(f.OpenDatabase(false));
                Tree(f).SelectedNode = Programmability(f).Nodes[0];
                // The row starts with the assembly name and contains its full name with the
                // version given in BuildAssembly.
                Assert.Contains(Rows(f), r => r.StartsWith("MathProcs|v4.0.30319|MathProcs, Version=1.2.0.0"));
                Select(f, Programmability(f).Nodes[0], "MathProcs");
                Assert.Contains("Description|math procedures", Rows(f));

                using (new Dialogs(Dialogs.Answer(DialogResult.Yes)))
                    Ui.Call(f, "DropAssembly", null, EventArgs.Empty);
                Assert.Empty(Programmability(f).Nodes[0].Nodes);
            });
        }

        [Fact]
        public void ClrProcedureIsRegisteredFromTheListAndTheMenuAndUnregistered()
        {
            WithDatabase((f, dir) =>
            {
                // The assembly is added through the form's public method here instead of its
                // dialog.
                Assert.True(f.CreateAssembly("MathProcs", BuildAssembly(dir), "math"));
                TreeNode assembly = Programmability(f).Nodes[0].Nodes[0];
                Select(f, assembly, "CLR Procs");
                ListView list = Ui.Get<ListView>(f, "listViewMain");
                // One row per public static method, named class_method. The rows are sorted before
                // comparing, so list order does not matter.
                Assert.Equal(new[] { "Calc_Add", "Calc_Echo", "Calc_OnOrder" }, list.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(t => t));

                // the list's checkbox registers the method under the row's name
                list.Items.Cast<ListViewItem>().Single(i => i.Text == "Calc_Add").Checked = true;
                // The assembly's first child holds the registered procedures. A checked row is
                // registered under the row's name, Calc_Add.
                Select(f, Programmability(f).Nodes[0].Nodes[0].Nodes[0], "Calc_Add");
                Assert.Contains("CLR Signature|Int32 Add(Int32, Int32)", Rows(f));
                Assert.Contains("Full CLR Hosted Name|Procs.Calc.Add", Rows(f));

                // the Register menu's form: a method the assembly lacks is refused, one it has is taken
                Tree(f).SelectedNode = Programmability(f).Nodes[0].Nodes[0];
                Ui.Call(f, "CreateCLRProcForm", null, EventArgs.Empty);
                var form = Application.OpenForms.OfType<CreateCLRProcForm>().Single();
                // A method not in the assembly is refused with a message containing "not found",
                // and nothing is registered under "Missing".
                Ui.Get<ComboBox>(form, "comboMethod").Text = "Procs.Calc.Missing";
                using (var d = new Dialogs(Dialogs.Answer(DialogResult.OK)))
                {
                    ((Button)form.AcceptButton).PerformClick();
                    Assert.Contains("not found", string.Join(" ", d.Seen));
                }
                Assert.Null(Ui.Get<IVistaDBDatabase>(f, "database").GetClrProcedures()["Missing"]);
                Ui.Get<ComboBox>(form, "comboMethod").Text = "Procs.Calc.Echo";
                ((Button)form.AcceptButton).PerformClick();
                Assert.True(form.IsDisposed);
                TreeNode procs = Programmability(f).Nodes[0].Nodes[0].Nodes[0];
                // The form registers Echo under the bare method name, while the list checkbox used
                // the row name Calc_Add.
                Assert.Equal(new[] { "Calc_Add", "Echo" }, Texts(procs));

                // unregister: from the menu on a procedure node, and by clearing the list's checkbox
                Select(f, procs, "Echo");
                // The node is fetched again after the menu drop. Clearing Calc_Add's checkbox then
                // removes the last registration, so the engine reports none.
                Ui.Get<ToolStripItem>(f, "dropProcedureToolStripMenuItem").PerformClick();
                procs = Programmability(f).Nodes[0].Nodes[0].Nodes[0];
                Tree(f).SelectedNode = procs;
                list.Items.Cast<ListViewItem>().Single(i => i.Text == "Calc_Add").Checked = false;
                Assert.Empty(Ui.Get<IVistaDBDatabase>(f, "database").GetClrProcedures());
            });
        }

        [Fact]
        public void ClrTriggerIsDefinedOnATableShownWithItsEventsAndDropped()
        {
            WithDatabase((f, dir) =>
            {
                Assert.True(f.CreateAssembly("MathProcs", BuildAssembly(dir), "math"));
                // The tables folder is the root's second child.
                TreeNode table = Tree(f).Nodes[0].Nodes[1].Nodes.Cast<TreeNode>().Single(n => n.Text == "Orders");
                Select(f, table, "Triggers");
                Ui.Call(f, "CreateTriggerForm", null, EventArgs.Empty);
                var form = Application.OpenForms.OfType<CreateTriggerForm>().Single();
                // Opening from the Orders table's Triggers folder preselects Orders in the form.
                Assert.Equal("Orders", Ui.Get<ComboBox>(form, "comboTable").Text);
                Ui.Get<ComboBox>(form, "comboMethod").Text = "Procs.Calc.OnOrder";
                Ui.Get<CheckBox>(form, "checkUpdate").Checked = true;
                Ui.Get<CheckBox>(form, "checkDelete").Checked = true;
                ((Button)form.AcceptButton).PerformClick();
                Assert.True(form.IsDisposed);

                table = Tree(f).Nodes[0].Nodes[1].Nodes.Cast<TreeNode>().Single(n => n.Text == "Orders");
                TreeNode triggers = table.Nodes.Cast<TreeNode>().Single(n => n.Text == "Triggers");
                Select(f, triggers, "NewTrigger1");
                // The test checks only Update and Delete, yet Insert also appears, so Insert is
                // set by the form itself. The default trigger name is NewTrigger1.
                Assert.Contains("Trigger Action|Insert, Update, Delete", Rows(f));
                Assert.Contains("Full Hosted Name|Procs.Calc.OnOrder", Rows(f));

                using (new Dialogs(Dialogs.Answer(DialogResult.Yes)))
                    Ui.Call(f, "cmDropTrigger_Click", null, EventArgs.Empty);
                IVistaDBDatabase db = Ui.Get<IVistaDBDatabase>(f, "database");
                Assert.Empty(db.GetClrTriggers());

                // a dropped table's triggers go with it
                db.RegisterClrTrigger("OnDelete", "Procs.Calc.OnOrder", "MathProcs", "Orders", TriggerAction.AfterDelete, "");
                Tree(f).SelectedNode = Tree(f).Nodes[0].Nodes[1].Nodes.Cast<TreeNode>().Single(n => n.Text == "Orders");
                using (new Dialogs(Dialogs.Answer(DialogResult.Yes)))
                    Assert.True((bool)Ui.Call(f, "DropTable"));
                Assert.Empty(db.GetClrTriggers());
            });
        }
    }
}
