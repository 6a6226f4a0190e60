/*
 * Collects a foreign key definition: its name, the key text, the primary table and the update and
 * delete rules. The foreign table is fixed to the table passed in and shown read-only. The primary
 * table list is filled from the database's table names, and both rule lists hold every value of
 * the referential integrity enum. As in the other dialogs, the properties map straight onto the
 * controls, for the caller to preset and read back.
 */
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// A foreign key: name, its columns, the primary table and the integrity rules
    /// </summary>
    public class RelationShipEditForm : Form
    {
        private TextBox textBoxName;
        private TextBox textBoxForeignTable;
        private TextBox textBoxForeignKey;
        private ComboBox comboPrimaryTable;
        private ComboBox comboUpdate;
        private ComboBox comboDelete;
        private TextBox textBoxDescription;

        public RelationShipEditForm(IVistaDBDatabase database, string table)
        {
            Text = "Foreign Key";
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox());
            textBoxForeignTable = DialogLayout.AddRow(this, "Foreign table:", new TextBox { ReadOnly = true, Text = table });
            textBoxForeignKey = DialogLayout.AddRow(this, "Foreign key:", new TextBox());
            // This combo keeps the default editable style, so a name not in the list can be typed;
            // PrimaryTableName returns the text, not a selected item.
            comboPrimaryTable = DialogLayout.AddRow(this, "Primary table:", new ComboBox());
            foreach (string name in database.GetTableNames())
                comboPrimaryTable.Items.Add(name);
            comboUpdate = DialogLayout.AddRow(this, "On update:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboDelete = DialogLayout.AddRow(this, "On delete:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            // Both combos get the same values in the same order, so a given rule sits at the same
            // index in each.
            foreach (VistaDBReferentialIntegrity rule in System.Enum.GetValues(typeof(VistaDBReferentialIntegrity)))
            {
                comboUpdate.Items.Add(rule);
                comboDelete.Items.Add(rule);
            }
            // The first rule is selected in both combos, because the integrity getters cast
            // SelectedItem, and an unboxing cast of null would throw.
            comboUpdate.SelectedIndex = comboDelete.SelectedIndex = 0;
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
        }

        public string RelName { get { return textBoxName.Text; } set { textBoxName.Text = value; } }
        public string ForeignTableName { get { return textBoxForeignTable.Text; } set { textBoxForeignTable.Text = value; } }
        /// <summary>
        /// The key columns are returned exactly as typed; nothing in this dialog checks them
        /// against the table.
        /// </summary>
        public string ForeignKey { get { return textBoxForeignKey.Text; } set { textBoxForeignKey.Text = value; } }
        public string PrimaryTableName { get { return comboPrimaryTable.Text; } set { comboPrimaryTable.Text = value; } }
        public string RelDesc { get { return textBoxDescription.Text; } set { textBoxDescription.Text = value; } }
        /// <summary>
        /// The setter finds the item by equality with the boxed enum value, which works because
        /// every enum value was added to the list.
        /// </summary>
        public VistaDBReferentialIntegrity UpdateIntegrity { get { return (VistaDBReferentialIntegrity)comboUpdate.SelectedItem; } set { comboUpdate.SelectedItem = value; } }
        public VistaDBReferentialIntegrity DeleteIntegrity { get { return (VistaDBReferentialIntegrity)comboDelete.SelectedItem; } set { comboDelete.SelectedItem = value; } }
    }
}
