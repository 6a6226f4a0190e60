using System.Collections;
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Exports tables to XML and imports them back
    /// </summary>
    public class XMLForm : Form
    {
        private IVistaDBDatabase database;

        public XMLForm(IVistaDBDatabase database)
        {
            this.database = database;
            Text = "XML Import and Export";
        }

        public ArrayList AvailableTables { get; set; }
    }
}
