/*
 * Collects the current and a new password for a database and checks them when OK is pressed,
 * before the dialog may close. Cancel closes without any checks.
 */
using System;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Encryption settings: the database's new password, typed twice
    /// </summary>
    public class EncryptionForm : Form
    {
        private TextBox textBoxOld;
        private TextBox textBoxNew;
        private TextBox textBoxConfirm;
        private string oldPwd;

        public EncryptionForm(string pwd)
        {
            // A null password becomes empty, and an empty one disables the current-password box
            // and skips its check.
            oldPwd = pwd ?? string.Empty;
            Text = "Encryption Settings";
            textBoxOld = DialogLayout.AddRow(this, "Current password:", new TextBox { UseSystemPasswordChar = true });
            textBoxNew = DialogLayout.AddRow(this, "New password:", new TextBox { UseSystemPasswordChar = true });
            textBoxConfirm = DialogLayout.AddRow(this, "Confirm password:", new TextBox { UseSystemPasswordChar = true });
            textBoxOld.Enabled = oldPwd.Length > 0;
            DialogLayout.AddButtons(this);
            FormClosing += EncryptionForm_FormClosing;
        }

        /// <summary>
        /// The new password; null for none
        /// </summary>
        public string NewPwd
        {
            // An empty box gives null. The setter fills both the new and the confirm box, so the
            // two match.
            get { return textBoxNew.Text.Length == 0 ? null : textBoxNew.Text; }
            set { textBoxNew.Text = textBoxConfirm.Text = value ?? string.Empty; }
        }

        /// <summary>
        /// The current password typed in
        /// </summary>
        public string OldPwd
        {
            get { return textBoxOld.Text; }
            set { textBoxOld.Text = value ?? string.Empty; }
        }

        private void EncryptionForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (DialogResult != DialogResult.OK)
                return;
            string error = null;
            // When the database has a password, the typed one must match it. Then the new password
            // must equal its confirmation, so two empty boxes pass.
            if (oldPwd.Length > 0 && textBoxOld.Text != oldPwd)
                error = "The current password is wrong.";
            else if (textBoxNew.Text != textBoxConfirm.Text)
                error = "The new password and its confirmation differ.";
            if (error != null)
            {
                MessageBox.Show(this, error, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // Cancelling the close keeps the dialog open with the typed values.
                e.Cancel = true;
            }
        }
    }
}
