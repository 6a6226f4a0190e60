using System.Collections;
using System.Windows.Forms;
using VistaDB;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a user-defined function (child window)
    /// </summary>
    public class CreateUdfForm : Form
    {
        private StoredProcApiDelegate storedProcApi;
        private bool alter;
        private string udfName;

        public CreateUdfForm(StoredProcApiDelegate storedProcApi, CloseChildFormDelegate closeForm, bool alter, string name)
        {
            this.storedProcApi = storedProcApi;
            this.alter = alter;
            udfName = name;
            Text = alter ? "Alter Function " + name : "Create Function";
            FormClosed += delegate { closeForm(this); };
        }

        public void SetSpAttributes(ArrayList parameters, string body) { }

        public void SetReturnType(string returnType) { }

        public void SetReturnType(VistaDBType returnType) { }
    }
}
