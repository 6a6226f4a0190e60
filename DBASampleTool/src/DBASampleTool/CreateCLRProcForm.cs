/*
 * A child window that registers a method of an assembly already in the database as a CLR
 * procedure. The constructor lists the database's assemblies and selects the first, which fills
 * the method list with the FullHostedName of each procedure that assembly reports. Picking or
 * typing a method proposes the procedure name. OK hands the name, method, assembly and description
 * to MainForm.CreateCLRProcedure and closes only when it returns true.
 */
using System;
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Registers a public static method of an added assembly as a CLR procedure (child window),
    /// through MainForm.CreateCLRProcedure
    /// </summary>
    public class CreateCLRProcForm : Form
    {
        private MainForm mainForm;
        private ComboBox comboAssembly;
        private ComboBox comboMethod;
        private TextBox textBoxName;
        private TextBox textBoxDescription;

        public CreateCLRProcForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Register CLR Procedure";
            comboAssembly = DialogLayout.AddRow(this, "Assembly:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboMethod = DialogLayout.AddRow(this, "Method (Type.Method):", new ComboBox());
            textBoxName = DialogLayout.AddRow(this, "Procedure name:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
            Button ok = (Button)AcceptButton, cancel = (Button)CancelButton;
            ok.DialogResult = cancel.DialogResult = DialogResult.None;
            ok.Click += buttonOk_Click;
            cancel.Click += delegate { Close(); };
            FormClosed += delegate { mainForm.CloseChildForm(this); };

            // Attached before the list is filled, so selecting index 0 below already loads that
            // assembly's methods.
            comboAssembly.SelectedIndexChanged += comboAssembly_SelectedIndexChanged;
            comboMethod.TextChanged += delegate
            {
                string method = comboMethod.Text;
                // The text after the last dot becomes the name, so "Tools.Math.Sum" gives "Sum".
                // Text without a dot is taken whole, because LastIndexOf returns -1 and the
                // substring starts at 0.
                textBoxName.Text = method.Substring(method.LastIndexOf('.') + 1);
            };
            foreach (IVistaDBAssemblyInformation assembly in mainForm.database.GetAssemblies())
                comboAssembly.Items.Add(assembly.Name);
            if (comboAssembly.Items.Count > 0)
                comboAssembly.SelectedIndex = 0;
        }

        /// <summary>
        /// Starts with the given assembly chosen
        /// </summary>
        public void SetActiveAssembly(string assemblyName)
        {
            int index = comboAssembly.FindStringExact(assemblyName);
            if (index >= 0)
                comboAssembly.SelectedIndex = index;
        }

        private void comboAssembly_SelectedIndexChanged(object sender, EventArgs e)
        {
            comboMethod.Items.Clear();
            // The assembly list is fetched again and looked up by the selected name; a null result
            // leaves the method list empty.
            IVistaDBAssemblyInformation assembly = mainForm.database.GetAssemblies()[(string)comboAssembly.SelectedItem];
            if (assembly == null)
                return;
            foreach (IVistaDBClrProcedureInformation method in assembly.Procedures)
                comboMethod.Items.Add(method.FullHostedName);
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            // Convert.ToString turns a missing assembly selection into an empty string rather than
            // null.
            if (mainForm.CreateCLRProcedure(textBoxName.Text.Trim(), comboMethod.Text.Trim(),
                Convert.ToString(comboAssembly.SelectedItem), textBoxDescription.Text))
                Close();
        }
    }
}
