using System.Collections;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a stored procedure (child window)
    /// </summary>
    public class CreateStoredProcForm : Form
    {
        protected StoredProcApiDelegate storedProcApi;
        protected bool alter;
        protected string procName;

        public CreateStoredProcForm(StoredProcApiDelegate storedProcApi, CloseChildFormDelegate closeForm, bool alter, string name)
        {
            this.storedProcApi = storedProcApi;
            this.alter = alter;
            procName = name;
            Text = alter ? "Alter Stored Procedure " + name : "Create Stored Procedure";
            FormClosed += delegate { closeForm(this); };
        }

        public void SetSpAttributes(ArrayList parameters, string body) { }
    }
}
