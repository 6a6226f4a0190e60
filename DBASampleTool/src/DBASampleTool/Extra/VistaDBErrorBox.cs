using System;
using System.Windows.Forms;
using VistaDB.Diagnostic;

namespace DBASampleTool.Extra
{
    /// <summary>
    /// Shows an engine error (or any other) to the user
    /// </summary>
    public static class VistaDBErrorBox
    {
        public static void Show(Exception ex, string caption)
        {
            MessageBox.Show(Text(ex), caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void Show(VistaDBException ex, IWin32Window owner, string caption)
        {
            MessageBox.Show(owner, Text(ex), caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        // The message of the error and of the errors it wraps, one a line.
        internal static string Text(Exception ex)
        {
            string text = ex.Message;
            for (Exception inner = ex.InnerException; inner != null; inner = inner.InnerException)
                if (!text.Contains(inner.Message))
                    text += Environment.NewLine + inner.Message;
            return text;
        }
    }
}
