using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Asks for the password of a database
    /// </summary>
    public class PasswordInputForm : Form
    {
        private TextBox textBoxPassword;

        public PasswordInputForm()
        {
            Text = "Database Password";
            textBoxPassword = DialogLayout.AddRow(this, "Password:", new TextBox { UseSystemPasswordChar = true });
            DialogLayout.AddButtons(this);
        }

        /// <summary>
        /// The password typed in
        /// </summary>
        public string Password
        {
            get { return textBoxPassword.Text; }
            set { textBoxPassword.Text = value; }
        }
    }
}
