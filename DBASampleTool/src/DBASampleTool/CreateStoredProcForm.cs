/*
 * A child window that builds a CREATE or ALTER statement for stored code from a name, a parameter
 * grid and a body. It passes the text to a delegate that returns whether it succeeded, and the
 * form closes only then; on closing it reports itself through the close delegate. AddRow stacks
 * the rows from top to bottom and advances the shared top offset. Subclasses can insert rows
 * through AddFields and change the statement through Kind and Header. The body takes the height
 * left above the buttons.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using VistaDB;

namespace DBASampleTool
{
    /// <summary>
    /// Creates or alters a stored procedure (child window): its name, parameters and body; the
    /// statement goes to the database through the delegate (MainForm.StoredProcsAPI)
    /// </summary>
    public class CreateStoredProcForm : Form
    {
        /// <summary>
        /// Receives the full statement text; a true result closes the form.
        /// </summary>
        protected StoredProcApiDelegate storedProcApi;
        protected bool alter;
        protected string procName;
        protected TextBox textBoxName;
        protected DataGridView gridParameters;
        protected TextBox textBoxBody;
        protected Button buttonOk;
        protected Button buttonCancel;
        /// <summary>
        /// The Y offset for the next row; each AddRow adds the control's height plus 8.
        /// </summary>
        protected int top;

        public CreateStoredProcForm(StoredProcApiDelegate storedProcApi, CloseChildFormDelegate closeForm, bool alter, string name)
        {
            this.storedProcApi = storedProcApi;
            this.alter = alter;
            procName = name;
            Text = alter ? "Alter Stored Procedure " + name : "Create Stored Procedure";
            FormClosed += delegate { closeForm(this); };
            ClientSize = new Size(520, 470);

            // When altering, the name is read-only because the statement addresses the existing
            // procedure by it.
            textBoxName = AddRow("Name:", new TextBox { Text = name, ReadOnly = alter }, 22);
            gridParameters = AddRow("Parameters:", new DataGridView { AllowUserToAddRows = true, RowHeadersWidth = 20 }, 120);
            gridParameters.Columns.Add(new DataGridViewTextBoxColumn { Name = "Name", HeaderText = "Name", Width = 120 });
            DataGridViewComboBoxColumn typeColumn = new DataGridViewComboBoxColumn { Name = "Type", HeaderText = "Type", Width = 110 };
            // Unknown is left out of the choice of parameter types.
            foreach (VistaDBType type in Enum.GetValues(typeof(VistaDBType)))
                if (type != VistaDBType.Unknown)
                    typeColumn.Items.Add(type.ToString());
            gridParameters.Columns.Add(typeColumn);
            gridParameters.Columns.Add(new DataGridViewTextBoxColumn { Name = "Default", HeaderText = "Default", Width = 80 });
            gridParameters.Columns.Add(new DataGridViewCheckBoxColumn { Name = "Out", HeaderText = "Out", Width = 40 });
            // This is a virtual call from the base constructor, so an override runs before the
            // derived constructor's body has run.
            AddFields();
            // The body fills the remaining height. With no extra fields, top is 158 after the name
            // row (22+8) and the grid row (120+8), so the body is 470 − 158 − 50 = 262 high.
            textBoxBody = AddRow("Body:", new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, AcceptsReturn = true, AcceptsTab = true,
                Font = new Font(FontFamily.GenericMonospace, 9f) }, ClientSize.Height - top - 50);
            textBoxBody.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            buttonOk = new Button { Text = alter ? "Alter" : "Create", Left = ClientSize.Width - 180, Top = ClientSize.Height - 35 };
            buttonCancel = new Button { Text = "Cancel", Left = ClientSize.Width - 90, Top = ClientSize.Height - 35 };
            buttonOk.Anchor = buttonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonOk.Click += buttonOk_Click;
            buttonCancel.Click += delegate { Close(); };
            Controls.Add(buttonOk);
            Controls.Add(buttonCancel);
        }

        protected T AddRow<T>(string caption, T control, int height) where T : Control
        {
            Controls.Add(new Label { Text = caption, Left = 10, Top = top + 13, Width = 80 });
            // Controls start at x 95 and stretch to 10 pixels from the right edge; their labels
            // sit 3 pixels lower to line up with the text.
            control.SetBounds(95, top + 10, ClientSize.Width - 105, height);
            control.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            Controls.Add(control);
            top += height + 8;
            return control;
        }

        /// <summary>
        /// Fields a kind of stored code adds between the parameters and the body
        /// </summary>
        protected virtual void AddFields() { }

        protected virtual string Kind { get { return "PROCEDURE"; } }

        /// <summary>
        /// Shows a procedure's parameters (VistaDBParameterInformation) and body
        /// </summary>
        public void SetSpAttributes(ArrayList parameters, string body)
        {
            gridParameters.Rows.Clear();
            // Each item must be a VistaDBParameterInformation, since foreach casts it. The cells
            // follow the column order name, type, default, out.
            foreach (VistaDBParameterInformation parameter in parameters)
                gridParameters.Rows.Add(parameter.Name, parameter.Type.ToString(), parameter.DefaultValue, parameter.OutParameter);
            textBoxBody.Text = body;
        }

        /// <summary>
        /// The parameters as the statement declares them: "@name Type [= default] [OUTPUT]", comma separated
        /// </summary>
        protected string ParameterList()
        {
            StringBuilder sb = new StringBuilder();
            foreach (DataGridViewRow row in gridParameters.Rows)
            {
                // Skips the placeholder row and any row without a name.
                if (row.IsNewRow || string.IsNullOrEmpty(Convert.ToString(row.Cells["Name"].Value)))
                    continue;
                string name = Convert.ToString(row.Cells["Name"].Value).Trim();
                if (sb.Length > 0)
                    sb.Append(", ");
                // A name "id" with type Int, default 0 and Out checked gives "@id Int = 0 OUTPUT".
                // A name that already starts with @ is kept as it is.
                sb.Append(name.StartsWith("@") ? name : "@" + name);
                sb.Append(' ').Append(Convert.ToString(row.Cells["Type"].Value));
                string defaultValue = Convert.ToString(row.Cells["Default"].Value);
                if (defaultValue.Length > 0)
                    sb.Append(" = ").Append(defaultValue);
                // A check cell that was never touched holds null, which is read as false.
                if (Convert.ToBoolean(row.Cells["Out"].Value ?? false))
                    sb.Append(" OUTPUT");
            }
            return sb.ToString();
        }

        /// <summary>
        /// The lines between the name and AS
        /// </summary>
        protected virtual string Header()
        {
            string parameters = ParameterList();
            // A non-empty list goes on its own line before AS.
            return parameters.Length > 0 ? parameters + Environment.NewLine : string.Empty;
        }

        /// <summary>
        /// The CREATE or ALTER statement of the procedure as it stands in the form
        /// </summary>
        protected string Statement()
        {
            // Closing brackets in the name are doubled so the bracketed identifier stays whole:
            // a]b becomes [a]]b]. The body is trimmed and wrapped in BEGIN and END.
            return (alter ? "ALTER " : "CREATE ") + Kind + " [" + textBoxName.Text.Trim().Replace("]", "]]") + "]" + Environment.NewLine
                + Header() + "AS" + Environment.NewLine + "BEGIN" + Environment.NewLine + textBoxBody.Text.Trim() + Environment.NewLine + "END";
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            if (storedProcApi(Statement()))
                Close();
        }
    }
}
