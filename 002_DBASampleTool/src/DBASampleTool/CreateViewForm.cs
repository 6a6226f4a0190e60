using System;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a view: name, column aliases, description and its query (child window)
    /// </summary>
    public class CreateViewForm : Form
    {
        private CreateViewDelegate createView;
        private AlterViewDelefate alterView;
        private TestViewDelegate testView;
        private bool alter;
        private TextBox textBoxName;
        private TextBox textBoxAliases;
        private TextBox textBoxDescription;
        private TextBox textBoxSql;
        private Label labelTest;

        public CreateViewForm(CreateViewDelegate createView, AlterViewDelefate alterView, TestViewDelegate testView,
            CloseChildFormDelegate closeForm, bool alter)
        {
            this.createView = createView;
            this.alterView = alterView;
            this.testView = testView;
            this.alter = alter;
            Text = alter ? "Alter View" : "Create View";
            textBoxName = DialogLayout.AddRow(this, "View name:", new TextBox { ReadOnly = alter });
            textBoxAliases = DialogLayout.AddRow(this, "Column aliases:", new TextBox());
            textBoxDescription = DialogLayout.AddRow(this, "Description:", new TextBox());
            textBoxSql = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Left = 12, Top = 100, Width = 398, Height = 150 };
            Controls.Add(textBoxSql);
            labelTest = new Label { Left = 12, Top = 260, Width = 220 };
            Controls.Add(labelTest);
            Button buttonTest = new Button { Text = "Test", Left = 250, Top = 256, Width = 75 };
            buttonTest.Click += delegate { Test(); };
            Button buttonOK = new Button { Text = alter ? "Alter" : "Create", Left = 335, Top = 256, Width = 75 };
            buttonOK.Click += delegate { Save(); };
            Controls.Add(buttonTest);
            Controls.Add(buttonOK);
            ClientSize = new System.Drawing.Size(424, 290);
            FormClosed += delegate { closeForm(this); };
        }

        public string ViewName { get { return textBoxName.Text; } set { textBoxName.Text = value; } }
        public string SqlExpression { get { return textBoxSql.Text; } set { textBoxSql.Text = value; } }
        public string Description { get { return textBoxDescription.Text; } set { textBoxDescription.Text = value; } }
        public string Aliases { get { return textBoxAliases.Text; } set { textBoxAliases.Text = value; } }

        /// <summary>
        /// Runs the query and shows how many rows it gives; -1 when it failed
        /// </summary>
        internal int Test()
        {
            int rows = testView(SqlExpression);
            labelTest.Text = rows < 0 ? "The query failed" : rows + " row(s)";
            return rows;
        }

        /// <summary>
        /// Creates or alters the view; closes the form when that succeeded
        /// </summary>
        internal bool Save()
        {
            bool done = alter ? alterView(ViewName, Aliases, Description, SqlExpression)
                : createView(ViewName, Aliases, Description, SqlExpression);
            if (done)
                Close();
            return done;
        }
    }
}
