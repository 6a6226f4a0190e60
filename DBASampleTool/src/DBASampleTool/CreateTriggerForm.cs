/*
 * A child window that registers a CLR trigger: a method of an assembly already in the database,
 * run after the chosen insert, update or delete operations on a table. The caller fills the table
 * and assembly lists through the Tables and Assemblies properties. Choosing an assembly lists the
 * FullHostedName of each procedure it reports and selects the first. OK calls RegisterClrTrigger
 * on MainForm's database directly, then refreshes MainForm's tree and closes; a VistaDBException
 * is shown instead and keeps the form open.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using DBASampleTool.Extra;
using VistaDB.DDA;
using VistaDB.Diagnostic;

namespace DBASampleTool
{
    /// <summary>
    /// Defines a CLR trigger on a table (child window): a public static method of an added
    /// assembly, run after the chosen operations
    /// </summary>
    public class CreateTriggerForm : Form
    {
        private MainForm mainForm;
        private TextBox textBoxName;
        private ComboBox comboTable;
        private ComboBox comboAssembly;
        private ComboBox comboMethod;
        private CheckBox checkInsert;
        private CheckBox checkUpdate;
        private CheckBox checkDelete;
        private TextBox textBoxDescription;
        private ArrayList tables;
        private IVistaDBAssemblyCollection assemblies;

        public CreateTriggerForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Define CLR Trigger";
            textBoxName = DialogLayout.AddRow(this, "Trigger name:", new TextBox());
            comboTable = DialogLayout.AddRow(this, "Table:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboAssembly = DialogLayout.AddRow(this, "Assembly:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboMethod = DialogLayout.AddRow(this, "Method (Type.Method):", new ComboBox());
            checkInsert = DialogLayout.AddRow(this, "After insert:", new CheckBox { Checked = true });
            checkUpdate = DialogLayout.AddRow(this, "After update:", new CheckBox());
            checkDelete = DialogLayout.AddRow(this, "After delete:", new CheckBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
            Button ok = (Button)AcceptButton, cancel = (Button)CancelButton;
            ok.DialogResult = cancel.DialogResult = DialogResult.None;
            ok.Click += buttonOk_Click;
            cancel.Click += delegate { Close(); };
            FormClosed += delegate { mainForm.CloseChildForm(this); };
            // The handler reads the assemblies field, which stays null until the Assemblies
            // property is set.
            comboAssembly.SelectedIndexChanged += comboAssembly_SelectedIndexChanged;
        }

        public string TriggerName
        {
            get { return textBoxName.Text; }
            set { textBoxName.Text = value; }
        }

        public ArrayList Tables
        {
            get { return tables; }
            set
            {
                tables = value;
                comboTable.Items.Clear();
                // The value must not be null; its items are shown as they are and the first is
                // selected.
                comboTable.Items.AddRange(value.ToArray());
                if (comboTable.Items.Count > 0)
                    comboTable.SelectedIndex = 0;
            }
        }

        public IVistaDBAssemblyCollection Assemblies
        {
            get { return assemblies; }
            set
            {
                // Stored before the list is refilled, because selecting index 0 fires the handler
                // that looks up assemblies.
                assemblies = value;
                comboAssembly.Items.Clear();
                foreach (IVistaDBAssemblyInformation assembly in value)
                    comboAssembly.Items.Add(assembly.Name);
                if (comboAssembly.Items.Count > 0)
                    comboAssembly.SelectedIndex = 0;
            }
        }

        public void SetActiveTable(string tableName)
        {
            // If no table matches, the current selection stays.
            int index = comboTable.FindStringExact(tableName);
            if (index >= 0)
                comboTable.SelectedIndex = index;
        }

        public void SetActiveAssembly(string assemblyName)
        {
            int index = comboAssembly.FindStringExact(assemblyName);
            if (index >= 0)
                comboAssembly.SelectedIndex = index;
        }

        private void comboAssembly_SelectedIndexChanged(object sender, EventArgs e)
        {
            comboMethod.Items.Clear();
            // The assembly is looked up by the selected name; a null result leaves the method list
            // empty.
            IVistaDBAssemblyInformation assembly = assemblies[(string)comboAssembly.SelectedItem];
            if (assembly == null)
                return;
            foreach (IVistaDBClrProcedureInformation method in assembly.Procedures)
                comboMethod.Items.Add(method.FullHostedName);
            if (comboMethod.Items.Count > 0)
                comboMethod.SelectedIndex = 0;
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            // The flags add up: insert and delete checked give AfterInsert | AfterDelete, and with
            // none checked the value 0 is passed.
            TriggerAction action = 0;
            if (checkInsert.Checked) action |= TriggerAction.AfterInsert;
            if (checkUpdate.Checked) action |= TriggerAction.AfterUpdate;
            if (checkDelete.Checked) action |= TriggerAction.AfterDelete;
            try
            {
                mainForm.database.RegisterClrTrigger(textBoxName.Text.Trim(), comboMethod.Text.Trim(),
                    Convert.ToString(comboAssembly.SelectedItem), Convert.ToString(comboTable.SelectedItem), action, textBoxDescription.Text);
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Define CLR Trigger");
                return;
            }
            // The tree is refilled only after a registration has succeeded.
            mainForm.FillTreeView();
            Close();
        }
    }
}
