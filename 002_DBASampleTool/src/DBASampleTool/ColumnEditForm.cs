using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Edits one column of a table (child window)
    /// </summary>
    public class ColumnEditForm : Form
    {
        public ColumnEditForm(MainForm mainForm, IVistaDBTableSchema schema, string columnName)
        {
            Text = columnName == null ? "New Column" : "Column " + columnName;
        }
    }
}
