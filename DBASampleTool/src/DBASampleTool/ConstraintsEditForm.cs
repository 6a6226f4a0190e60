/*
 * A dialog for one CHECK constraint that holds no state of its own: every property reads or writes
 * a control directly. The caller therefore sets the properties before showing it and reads them
 * back afterwards. The rows and buttons come from DialogLayout; insert and update start checked
 * and delete starts unchecked.
 */
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// A CHECK constraint: name, expression, description and the operations it applies to
    /// </summary>
    public class ConstraintsEditForm : Form
    {
        private TextBox textBoxName;
        private TextBox textBoxExpression;
        private TextBox textBoxDescription;
        private CheckBox checkInsert;
        private CheckBox checkUpdate;
        private CheckBox checkDelete;

        public ConstraintsEditForm()
        {
            Text = "Constraint";
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox());
            textBoxExpression = DialogLayout.AddRow(this, "Expression:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            checkInsert = DialogLayout.AddRow(this, "On insert:", new CheckBox { Checked = true });
            checkUpdate = DialogLayout.AddRow(this, "On update:", new CheckBox { Checked = true });
            checkDelete = DialogLayout.AddRow(this, "On delete:", new CheckBox());
            DialogLayout.AddButtons(this);
        }

        public string ConstrName { get { return textBoxName.Text; } set { textBoxName.Text = value; } }
        public string ConstrExpression { get { return textBoxExpression.Text; } set { textBoxExpression.Text = value; } }
        public string ConstrDescription { get { return textBoxDescription.Text; } set { textBoxDescription.Text = value; } }
        /// <summary>
        /// AddIns, AffUpd and AffDef map, in that order, to the insert, update and delete check
        /// boxes.
        /// </summary>
        public bool AddIns { get { return checkInsert.Checked; } set { checkInsert.Checked = value; } }
        public bool AffUpd { get { return checkUpdate.Checked; } set { checkUpdate.Checked = value; } }
        public bool AffDef { get { return checkDelete.Checked; } set { checkDelete.Checked = value; } }
    }
}
