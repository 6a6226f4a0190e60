/*
 * Places dialog controls by counting what the form already holds. AddRow adds a label and a
 * control per call, and AddButtons puts OK and Cancel under the rows and sizes the form as a
 * fixed, centred dialog.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// Lays out the editor's small dialogs: one labelled control a row, OK and Cancel at the bottom
    /// </summary>
    internal static class DialogLayout
    {
        internal static T AddRow<T>(Form form, string caption, T control) where T : Control
        {
            // Each row adds two controls, so Count/2 is the number of rows so far; the third row
            // gets top 12 + 2*30 = 72.
            int top = 12 + (form.Controls.Count / 2) * 30;
            form.Controls.Add(new Label { Text = caption, Left = 12, Top = top + 3, Width = 130 });
            control.Left = 150;
            control.Top = top;
            control.Width = 260;
            form.Controls.Add(control);
            return control;
        }

        internal static void AddButtons(Form form)
        {
            // After three rows (six controls) the buttons go at 110 and the client area is 150
            // high. Any control added other than through AddRow shifts this count.
            int top = 20 + (form.Controls.Count / 2) * 30;
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 250, Top = top };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 335, Top = top };
            form.Controls.Add(ok);
            form.Controls.Add(cancel);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.StartPosition = FormStartPosition.CenterParent;
            form.MaximizeBox = false;
            form.MinimizeBox = false;
            form.ShowInTaskbar = false;
            form.ClientSize = new Size(430, top + 40);
        }
    }
}
