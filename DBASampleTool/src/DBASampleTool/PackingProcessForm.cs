/*
 * Shows a fixed-size, non-closable progress dialog with a caption, a status line and a bar running
 * from 0 to 100. SetInformation sets the texts before the work starts. SetStatusValue is then
 * called for each progress report and redraws the form between reports.
 */
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Shows the progress of a pack or repair reported through the engine's callback
    /// </summary>
    public class PackingProcessForm : Form
    {
        private Label labelInfo;
        private ProgressBar progressBar;

        public PackingProcessForm()
        {
            Text = "Pack Database Progress...";
            labelInfo = new Label { Text = "Pack in progress...", Left = 12, Top = 12, Width = 380 };
            progressBar = new ProgressBar { Left = 12, Top = 40, Width = 380, Minimum = 0, Maximum = 100 };
            Controls.Add(labelInfo);
            Controls.Add(progressBar);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            // Without the control box there is no close button, so the user cannot dismiss the
            // dialog while the work is running.
            ControlBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(404, 80);
        }

        public void SetInformation(string caption, string text)
        {
            Text = caption;
            labelInfo.Text = text;
        }

        /// <summary>
        /// The engine's progress callback
        /// </summary>
        public void SetStatusValue(string operation, int progress)
        {
            labelInfo.Text = operation + " in progress... " + progress + "%";
            // The label shows the raw number, but the bar is clamped because ProgressBar.Value
            // throws outside 0..100: a report of 120 shows "120%" with a full bar.
            progressBar.Value = System.Math.Max(0, System.Math.Min(100, progress));
            // Pumps pending messages so the label and bar repaint even while the caller's long
            // operation holds this thread.
            Application.DoEvents();
        }
    }
}
