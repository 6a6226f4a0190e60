/*
 * A dialog that collects the settings of a new database and exposes each one as a property that
 * reads or writes its control. The caller presets these properties and reads them back around
 * showing the dialog. Defaults are a 4 KB page and the current culture. SetEditMode reuses the
 * dialog to show an open database's properties, with the file name and password locked. On closing
 * with OK it refuses an empty file name and appends the .vdb5 extension when the name has none.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// New database: file, page size, culture, case sensitivity, password and description. In edit
    /// mode it shows an open database's properties, with the file and password fixed.
    /// </summary>
    public class CreateDBForm : Form
    {
        private TextBox textBoxFile;
        private Button buttonBrowse;
        private ComboBox comboPageSize;
        private ComboBox comboCulture;
        private CheckBox checkCase;
        private TextBox textBoxPassword;
        private TextBox textBoxDescription;

        public CreateDBForm()
        {
            Text = "Create New Database";
            textBoxFile = DialogLayout.AddRow(this, "File name:", new TextBox());
            textBoxFile.Width = 180;
            // Placed at the same height as the file box, whose width was cut to 180 to make room
            // for it; it is added to Controls after the standard rows and buttons.
            buttonBrowse = new Button { Text = "...", Left = 335, Top = textBoxFile.Top, Width = 75 };
            buttonBrowse.Click += buttonBrowse_Click;
            comboPageSize = DialogLayout.AddRow(this, "Page size (KB):", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            // Sizes are stored as boxed ints, which the PageSize getter casts straight back.
            foreach (int size in new int[] { 1, 2, 4, 8, 16, 32, 64 })
                comboPageSize.Items.Add(size);
            // Only specific cultures are listed, by name and in sorted order.
            comboCulture = DialogLayout.AddRow(this, "Culture:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Sorted = true });
            foreach (CultureInfo culture in CultureInfo.GetCultures(CultureTypes.SpecificCultures))
                comboCulture.Items.Add(culture.Name);
            checkCase = DialogLayout.AddRow(this, "Case sensitive:", new CheckBox());
            textBoxPassword = DialogLayout.AddRow(this, "Password:", new TextBox { UseSystemPasswordChar = true });
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
            Controls.Add(buttonBrowse);
            PageSize = 4;
            LCID = CultureInfo.CurrentCulture.LCID;
            FormClosing += CreateDBForm_FormClosing;
        }

        /// <summary>
        /// Shows an existing database's properties: its file and password cannot be changed here
        /// </summary>
        public void SetEditMode()
        {
            Text = "Database Properties";
            textBoxFile.ReadOnly = true;
            buttonBrowse.Enabled = false;
            textBoxPassword.Enabled = false;
        }

        public string FileName
        {
            get { return textBoxFile.Text; }
            set { textBoxFile.Text = value; }
        }

        public int PageSize
        {
            get { return (int)comboPageSize.SelectedItem; }
            set { comboPageSize.SelectedItem = value; }
        }

        public int LCID
        {
            // The stored name is turned back into an LCID, so "en-US" gives 1033.
            get { return CultureInfo.GetCultureInfo((string)comboCulture.SelectedItem).LCID; }
            set
            {
                // A culture that is not in the list, such as a neutral one, is added first so that
                // the selection can be made; because Sorted is set, it lands in alphabetical
                // order.
                string name = CultureInfo.GetCultureInfo(value).Name;
                if (!comboCulture.Items.Contains(name))
                    comboCulture.Items.Add(name);
                comboCulture.SelectedItem = name;
            }
        }

        public bool CaseSensitive
        {
            get { return checkCase.Checked; }
            set { checkCase.Checked = value; }
        }

        /// <summary>
        /// The password; null for none
        /// </summary>
        public string Password
        {
            // An empty box reads as null, and a null written back shows as empty, so "no password"
            // round-trips.
            get { return textBoxPassword.Text.Length == 0 ? null : textBoxPassword.Text; }
            set { textBoxPassword.Text = value ?? string.Empty; }
        }

        public string Description
        {
            get { return textBoxDescription.Text; }
            set { textBoxDescription.Text = value; }
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Filter = "Database files (*.vdb5)|*.vdb5|All Files (*.*)|*.*";
                // DefaultExt makes the dialog itself add .vdb5 when the user types a bare name.
                dlg.DefaultExt = "vdb5";
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    textBoxFile.Text = dlg.FileName;
            }
        }

        private void CreateDBForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The checks run only for an OK close; Cancel or the window's close box skip them. A
            // name of only spaces counts as empty, and cancelling the event keeps the dialog open.
            // A name without an extension, such as orders, becomes orders.vdb5.
            if (DialogResult == DialogResult.OK && FileName.Trim().Length == 0)
            {
                MessageBox.Show(this, "Enter the database file name.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
            }
            else if (DialogResult == DialogResult.OK && Path.GetExtension(FileName).Length == 0)
                FileName += ".vdb5";
        }
    }
}
