using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Creates, alters or copies a table's structure (child window)
    /// </summary>
    public class CreateTableForm : Form
    {
        private CreateTableDelegate createTable;
        private AlterTableDelegate alterTable;
        private CloseChildFormDelegate closeForm;
        private IVistaDBDatabase database;
        private IVistaDBTableSchema schema;
        private bool alter;

        public CreateTableForm(CreateTableDelegate createTable, AlterTableDelegate alterTable, CloseChildFormDelegate closeForm,
            IVistaDBDatabase database, IVistaDBTableSchema schema, bool isEncrypted, bool alter)
        {
            this.createTable = createTable;
            this.alterTable = alterTable;
            this.closeForm = closeForm;
            this.database = database;
            this.schema = schema;
            this.alter = alter;
            Text = alter ? "Alter Table " + schema.Name : "Create Table";
            FormClosed += delegate { closeForm(this); };
        }

        public void SelectColumn(string columnName) { }

        public void AddColumn() { }
    }
}
