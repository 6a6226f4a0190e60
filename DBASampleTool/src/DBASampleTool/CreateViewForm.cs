/*
 * Edits a view's name, column aliases, description and SELECT text, and hands them to delegates
 * the caller supplies. Save calls the alter or the create delegate according to the mode fixed at
 * construction, and Test passes the SELECT to the test delegate. In alter mode the name box is
 * read-only. Closing the form by any route reports it to the close delegate.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a view (child window): its name, column aliases, description and SELECT;
    /// Test runs the SELECT
    /// </summary>
    public class CreateViewForm : Form
    {
        private CreateViewDelegate createView;
        private AlterViewDelegate alterView;
        private TestViewDelegate testView;
        /// <summary>
        /// Set once in the constructor; it picks the title, the save button's caption and which
        /// delegate Save calls.
        /// </summary>
        private bool alter;
        private TextBox textBoxName;
        private TextBox textBoxAliases;
        private TextBox textBoxDescription;
        private TextBox textBoxSql;

        public CreateViewForm(CreateViewDelegate createView, AlterViewDelegate alterView, TestViewDelegate testView,
            CloseChildFormDelegate closeForm, bool alter)
        {
            this.createView = createView;
            this.alterView = alterView;
            this.testView = testView;
            this.alter = alter;
            Text = alter ? "Alter View" : "Create View";
            ClientSize = new Size(544, 370);
            // Each DialogLayout row adds a label and a control, so these three rows land at tops
            // 12, 42 and 72. The SELECT label at 105 and its box at 125 sit below them.
            textBoxName = DialogLayout.AddRow(this, "Name:", new TextBox { ReadOnly = alter });
            textBoxAliases = DialogLayout.AddRow(this, "Column aliases:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            Controls.Add(new Label { Text = "SELECT statement:", Left = 12, Top = 105, Width = 200 });
            // Anchored on all four sides, so the SELECT box grows with the window while the
            // buttons, anchored bottom-right, keep to the lower right corner.
            textBoxSql = new TextBox
            {
                Multiline = true, ScrollBars = ScrollBars.Both, AcceptsReturn = true, Left = 12, Top = 125,
                Width = 520, Height = 200, Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom
            };
            Controls.Add(textBoxSql);
            AnchorStyles bottom = AnchorStyles.Bottom | AnchorStyles.Right;
            Button test = new Button { Text = "Test", Left = 282, Top = 335, Anchor = bottom };
            Button save = new Button { Text = alter ? "Alter" : "Create", Left = 367, Top = 335, Anchor = bottom };
            Button close = new Button { Text = "Close", Left = 452, Top = 335, Anchor = bottom };
            test.Click += delegate { Test(); };
            // The form closes only when the delegate reports success, so a refused statement
            // leaves the text open for editing.
            save.Click += delegate { if (Save()) Close(); };
            close.Click += delegate { Close(); };
            Controls.AddRange(new Control[] { test, save, close });
            // Runs on every close, including after Save and the Close button, so the owner hears
            // of this child whichever way it goes.
            FormClosed += delegate { closeForm(this); };
        }

        public string ViewName { get { return textBoxName.Text; } set { textBoxName.Text = value; } }

        public string SqlExpression { get { return textBoxSql.Text; } set { textBoxSql.Text = value; } }

        public string Description { get { return textBoxDescription.Text; } set { textBoxDescription.Text = value; } }

        public string Aliases { get { return textBoxAliases.Text; } set { textBoxAliases.Text = value; } }

        /// <summary>
        /// Runs the SELECT and tells how many rows it returns (a failure is shown by MainForm)
        /// </summary>
        internal int Test()
        {
            int rows = testView(SqlExpression);
            // A negative count is treated as a failure, so no message is shown here.
            if (rows >= 0)
                MessageBox.Show(this, "The statement returned " + rows + " row(s).", Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            return rows;
        }

        /// <summary>
        /// Creates or alters the view; true when it was done
        /// </summary>
        internal bool Save()
        {
            return alter ? alterView(ViewName, Aliases, Description, SqlExpression)
                : createView(ViewName, Aliases, Description, SqlExpression);
        }
    }
}
