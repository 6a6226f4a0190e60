/*
 * Edits either a column's identity seed and step or, after DefValueEdit, its default value,
 * use-in-update flag and description. The column name is shown read-only. The other mode's fields
 * stay disabled, but their properties still read and set them.
 */
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Identity (seed and step) of a column, or in default-value mode its default value
    /// </summary>
    public class IdentDefaultEditForm : Form
    {
        private TextBox textBoxColumn;
        private TextBox textBoxSeed;
        private TextBox textBoxStep;
        private TextBox textBoxValue;
        private CheckBox checkUseInUpdate;
        private TextBox textBoxDescription;

        public IdentDefaultEditForm()
        {
            Text = "Identity";
            textBoxColumn = DialogLayout.AddRow(this, "Column:", new TextBox { ReadOnly = true });
            // Seed and step both start as the text 1.
            textBoxSeed = DialogLayout.AddRow(this, "Seed:", new TextBox { Text = "1" });
            textBoxStep = DialogLayout.AddRow(this, "Step:", new TextBox { Text = "1" });
            textBoxValue = DialogLayout.AddRow(this, "Default value:", new TextBox { Enabled = false });
            checkUseInUpdate = DialogLayout.AddRow(this, "Use in update:", new CheckBox { Enabled = false });
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox { Enabled = false });
            // With six rows (twelve controls), the buttons sit at 20 + 6*30 = 200 and the client
            // area is 240 high.
            DialogLayout.AddButtons(this);
        }

        /// <summary>
        /// Switches the dialog to editing a default value
        /// </summary>
        public void DefValueEdit()
        {
            Text = "Default Value";
            // This switch goes one way only; nothing in this class enables the seed and step boxes
            // again.
            textBoxSeed.Enabled = textBoxStep.Enabled = false;
            textBoxValue.Enabled = checkUseInUpdate.Enabled = textBoxDescription.Enabled = true;
        }

        public string ColumnName { get { return textBoxColumn.Text; } set { textBoxColumn.Text = value; } }
        public string SeedExpression { get { return textBoxSeed.Text; } set { textBoxSeed.Text = value; } }
        public string StepExpression { get { return textBoxStep.Text; } set { textBoxStep.Text = value; } }
        /// <summary>
        /// These pass straight through to the controls with no parsing, so every expression is
        /// returned exactly as typed.
        /// </summary>
        public string Vexpression { get { return textBoxValue.Text; } set { textBoxValue.Text = value; } }
        public bool UseInUpdate { get { return checkUseInUpdate.Checked; } set { checkUseInUpdate.Checked = value; } }
        public string DefaultDescription { get { return textBoxDescription.Text; } set { textBoxDescription.Text = value; } }
    }
}
