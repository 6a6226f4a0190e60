using System.Collections;
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Defines a CLR trigger on a table (child window)
    /// </summary>
    public class CreateTriggerForm : Form
    {
        private MainForm mainForm;

        public CreateTriggerForm(MainForm mainForm)
        {
            this.mainForm = mainForm;
            Text = "Define CLR Trigger";
        }

        public string TriggerName { get; set; }

        public ArrayList Tables { get; set; }

        public IVistaDBAssemblyCollection Assemblies { get; set; }

        public void SetActiveTable(string tableName) { }

        public void SetActiveAssembly(string assemblyName) { }
    }
}
