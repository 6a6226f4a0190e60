using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a view (child window)
    /// </summary>
    public class CreateViewForm : Form
    {
        private CreateViewDelegate createView;
        private AlterViewDelefate alterView;
        private TestViewDelegate testView;
        private bool alter;

        public CreateViewForm(CreateViewDelegate createView, AlterViewDelefate alterView, TestViewDelegate testView,
            CloseChildFormDelegate closeForm, bool alter)
        {
            this.createView = createView;
            this.alterView = alterView;
            this.testView = testView;
            this.alter = alter;
            Text = alter ? "Alter View" : "Create View";
            FormClosed += delegate { closeForm(this); };
        }

        public string ViewName { get; set; }

        public string SqlExpression { get; set; }

        public string Description { get; set; }

        public string Aliases { get; set; }
    }
}
