/*
 * A child window that collects an assembly file, a name and a description and hands them to
 * MainForm.CreateAssembly. Choosing or typing a file fills the name with the file's base name,
 * which the user may still edit. The window closes itself only when CreateAssembly returns true,
 * and on closing it tells MainForm through CloseChildForm.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Adds an assembly (a .dll file) with a description to the database (child window), through
    /// MainForm.CreateAssembly
    /// </summary>
    public class CreateAsmForm : Form
    {
        private MainForm mainForm;
        private TextBox textBoxFile;
        private TextBox textBoxName;
        private TextBox textBoxDescription;

        public CreateAsmForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Add Assembly";
            textBoxFile = DialogLayout.AddRow(this, "Assembly file:", new TextBox());
            // Narrowed so that the browse button, placed at left 335 on the same row, fits beside
            // it.
            textBoxFile.Width = 180;
            Button buttonBrowse = new Button { Text = "...", Left = 335, Top = textBoxFile.Top, Width = 75 };
            buttonBrowse.Click += buttonBrowse_Click;
            // The handler reads textBoxName, which is assigned on the next line; this works
            // because the box's text changes only after construction. A path ending in
            // Tools.Sum.dll gives the name Tools.Sum.
            textBoxFile.TextChanged += delegate { textBoxName.Text = Path.GetFileNameWithoutExtension(textBoxFile.Text); };
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
            Controls.Add(buttonBrowse);
            Button ok = (Button)AcceptButton, cancel = (Button)CancelButton;
            // Both buttons lose their dialog results, so a click runs only the handlers attached
            // below.
            ok.DialogResult = cancel.DialogResult = DialogResult.None;
            ok.Click += buttonOk_Click;
            cancel.Click += delegate { Close(); };
            FormClosed += delegate { mainForm.CloseChildForm(this); };
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Assemblies (*.dll)|*.dll|All files (*.*)|*.*";
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    textBoxFile.Text = dialog.FileName;
            }
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            // The name and path are trimmed; the description is passed as typed.
            if (mainForm.CreateAssembly(textBoxName.Text.Trim(), textBoxFile.Text.Trim(), textBoxDescription.Text))
                Close();
        }
    }
}
