using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Registers a CLR procedure of an added assembly (child window)
    /// </summary>
    public class CreateCLRProcForm : Form
    {
        private MainForm mainForm;

        public CreateCLRProcForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Register CLR Procedure";
        }
    }
}
