using System;
using System.Windows.Forms;

namespace DBASampleTool
{
    static class Program
    {
        /// <summary>
        /// Starts the table editor, with a database or a .vsql5 query file when one is named on the
        /// command line.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(args.Length > 0 ? new MainForm(args[0]) : new MainForm());
        }
    }
}
