/*
 * An about box that reads three versions when it is built and puts them in one fixed-size label:
 * the running tool assembly's, that of the assembly defining the engine type passed in, and the
 * CLR runtime's. Its single OK button is both the accept and the cancel button, so Enter and
 * Escape both close it with DialogResult.OK.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// About box: the editor's and the engine's names and versions
    /// </summary>
    public class AboutForm : Form
    {
        private Label labelInfo;

        public AboutForm(Type engineType)
        {
            Assembly tool = Assembly.GetExecutingAssembly();
            // The engine's name and version come from whatever assembly defines engineType, so the
            // caller decides which engine build is reported.
            AssemblyName engine = engineType.Assembly.GetName();
            Text = "About VistaDB Table Editor";
            labelInfo = new Label
            {
                Left = 12, Top = 12, Width = 400, Height = 80,
                Text = "VistaDB Table Editor " + tool.GetName().Version + Environment.NewLine
                    + "Engine: " + engine.Name + " " + engine.Version + Environment.NewLine
                    + "Runtime: " + Environment.Version
            };
            Controls.Add(labelInfo);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 335, Top = 100 };
            Controls.Add(ok);
            AcceptButton = ok;
            CancelButton = ok;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(424, 135);
        }

        /// <summary>
        /// The text shown
        /// </summary>
        internal string Info
        {
            // Returns the label's three-line text exactly as the constructor composed it.
            get { return labelInfo.Text; }
        }
    }
}
