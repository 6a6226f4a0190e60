using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Adds an assembly to the database (child window)
    /// </summary>
    public class CreateAsmForm : Form
    {
        private MainForm mainForm;

        public CreateAsmForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Add Assembly";
        }
    }
}
