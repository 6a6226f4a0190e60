/*
 * A small window for editing one column of a table schema, or for adding one when the column name
 * passed in is null. The constructor fills the fields from the schema's column, or from defaults
 * (name NewColumn, type Int, nullable). Save writes the fields back into the same schema object
 * and then asks MainForm.AlterTable to apply it. The window closes only when that call reports
 * success, and any exception is shown in an error box instead.
 */
using System;
using System.Windows.Forms;
using VistaDB;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// Edits one column of a table, or adds one (child window)
    /// </summary>
    public class ColumnEditForm : Form
    {
        private MainForm mainForm;
        private IVistaDBTableSchema schema;
        private string columnName;
        private TextBox textBoxName;
        private ComboBox comboType;
        private NumericUpDown numericLength;
        private CheckBox checkNull;
        private TextBox textBoxCaption;
        private TextBox textBoxDescription;

        public ColumnEditForm(MainForm mainForm, IVistaDBTableSchema schema, string columnName)
        {
            this.mainForm = mainForm;
            this.schema = schema;
            this.columnName = columnName;
            Text = columnName == null ? "New Column" : "Column " + columnName;
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox());
            comboType = DialogLayout.AddRow(this, "Type:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboType.Items.AddRange(Enum.GetNames(typeof(VistaDBType)));
            numericLength = DialogLayout.AddRow(this, "Max length:", new NumericUpDown { Maximum = 8000 });
            checkNull = DialogLayout.AddRow(this, "Allow null:", new CheckBox { Checked = true });
            textBoxCaption = DialogLayout.AddRow(this, "Caption:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            DialogLayout.AddButtons(this);
            // Clearing the OK button's result keeps a click from ending the form by itself; the
            // click handler saves and closes only on success.
            AcceptButton.DialogResult = DialogResult.None;
            ((Button)AcceptButton).Click += delegate { Save(); };
            ((Button)CancelButton).Click += delegate { Close(); };
            IVistaDBColumnAttributes column = columnName == null ? null : schema[columnName];
            textBoxName.Text = column == null ? "NewColumn" : column.Name;
            // The combo items are the enum's names, so the type's ToString matches exactly one
            // entry and selects it.
            comboType.SelectedItem = (column == null ? VistaDBType.Int : column.Type).ToString();
            if (column != null)
            {
                // NumericUpDown accepts only values from its Minimum (0) to its Maximum of 8000.
                numericLength.Value = column.MaxLength;
                checkNull.Checked = column.AllowNull;
                textBoxCaption.Text = column.Caption;
                textBoxDescription.Text = column.Description;
            }
        }

        private void Save()
        {
            try
            {
                VistaDBType type = (VistaDBType)Enum.Parse(typeof(VistaDBType), (string)comboType.SelectedItem);
                if (columnName == null)
                    schema.AddColumn(textBoxName.Text, type, (int)numericLength.Value);
                else
                {
                    // The rename comes first, so the type change and the attributes that follow
                    // address the column by its new name.
                    schema.AlterColumnName(columnName, textBoxName.Text);
                    schema.AlterColumnType(textBoxName.Text, type, (int)numericLength.Value);
                }
                schema.DefineColumnAttributes(textBoxName.Text, checkNull.Checked, textBoxCaption.Text, textBoxDescription.Text);
                // The whole schema is passed with its current name; on a false result the form
                // stays open with the edits.
                if (mainForm.AlterTable(schema, schema.Name))
                    Close();
            }
            catch (Exception ex)
            {
                Extra.VistaDBErrorBox.Show(ex, Text);
            }
        }
    }
}
