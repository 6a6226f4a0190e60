/*
 * A dialog for editing an index's name, key expression, type and primary-key and unique flags,
 * whose properties read and write the controls directly. SetKeyExpression fills the key text from
 * key columns. When the dialog closes with OK, the key expression is checked through the delegate,
 * and the form stays open if the check fails.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using VistaDB.DDA;

namespace DBASampleTool
{
    /// <summary>
    /// An index: name, key expression (columns separated by ';'), kind, primary key and uniqueness
    /// </summary>
    public class IndexEditForm : Form
    {
        /// <summary>
        /// May be null, in which case closing with OK skips the expression check.
        /// </summary>
        private TestSQLExpressionDelegate testExpression;
        private TextBox textBoxName;
        private TextBox textBoxKey;
        private ComboBox comboType;
        private CheckBox checkPK;
        private CheckBox checkUnique;
        private IVistaDBTableSchema tableColumns;

        public IndexEditForm(TestSQLExpressionDelegate testExpression)
        {
            this.testExpression = testExpression;
            Text = "Index";
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox());
            textBoxKey = DialogLayout.AddRow(this, "Key expression:", new TextBox());
            comboType = DialogLayout.AddRow(this, "Type:", new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            comboType.Items.AddRange(new object[] { IndexType.Sql, IndexType.FullTextSearch });
            // The IndexType getter casts SelectedItem, so an item is selected from the start
            // rather than leaving it null.
            comboType.SelectedIndex = 0;
            checkPK = DialogLayout.AddRow(this, "Primary key:", new CheckBox());
            checkUnique = DialogLayout.AddRow(this, "Unique:", new CheckBox());
            DialogLayout.AddButtons(this);
            FormClosing += IndexEditForm_FormClosing;
        }

        public IVistaDBTableSchema TableColumns { get { return tableColumns; } set { tableColumns = value; } }
        public IndexType IndexType { get { return (IndexType)comboType.SelectedItem; } set { comboType.SelectedItem = value; } }
        public string IndexName { get { return textBoxName.Text; } set { textBoxName.Text = value; } }
        public string KeyExpression { get { return textBoxKey.Text; } set { textBoxKey.Text = value; } }
        public bool PK { get { return checkPK.Checked; } set { checkPK.Checked = value; } }
        public bool Unique { get { return checkUnique.Checked; } set { checkUnique.Checked = value; } }

        /// <summary>
        /// Shows an index's key columns as its key expression
        /// </summary>
        public void SetKeyExpression(IVistaDBKeyColumn[] keys, IVistaDBTableSchema schema)
        {
            // The output order follows keys, not the schema. A key with no matching RowIndex adds
            // nothing. For example, keys at row indexes 2 and 0 over columns A, B, C give "C;A".
            List<string> names = new List<string>();
            foreach (IVistaDBKeyColumn key in keys)
                foreach (IVistaDBColumnAttributes column in schema)
                    if (column.RowIndex == key.RowIndex)
                        names.Add(column.Name);
            textBoxKey.Text = string.Join(";", names.ToArray());
        }

        private void IndexEditForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The ';' separators are passed as commas, so "A;B" is tested as "A,B". Setting
            // e.Cancel keeps the dialog open for correction.
            if (DialogResult == DialogResult.OK && testExpression != null && !testExpression(KeyExpression.Replace(';', ',')))
                e.Cancel = true;
        }
    }
}
