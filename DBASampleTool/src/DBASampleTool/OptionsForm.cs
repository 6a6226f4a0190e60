/*
 * Edits the editor's settings in a dialog whose properties read and write its controls directly,
 * so a caller sets the properties, shows the form and reads them back afterwards. The null-text
 * font and colour are the exception: they live in fields, and their setters also refresh the
 * buttons that open the font and colour pickers. The pickers write their result back through those
 * same setters. The cache size is clamped into the spinner's 1 to 1024 range.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DBASampleTool
{
    /// <summary>
    /// The editor's options: locking, how null cells look, cache size and the configuration and
    /// database auto-open settings
    /// </summary>
    public class OptionsForm : Form
    {
        private CheckBox checkOptimistic;
        private TextBox textBoxNull;
        private Button buttonFont;
        private Button buttonColor;
        private NumericUpDown numericCache;
        private CheckBox checkAutoOpenConfig;
        private CheckBox checkAutoSaveConfig;
        private CheckBox checkAutoOpenDB;
        /// <summary>
        /// Kept in fields because the buttons only show a summary of the font and colour; the
        /// getters return these fields, not anything read from a control.
        /// </summary>
        private Font nullFont;
        private Color nullColor;

        public OptionsForm()
        {
            Text = "Options";
            checkOptimistic = DialogLayout.AddRow(this, "Optimistic lock:", new CheckBox());
            textBoxNull = DialogLayout.AddRow(this, "Null cells text:", new TextBox());
            buttonFont = DialogLayout.AddRow(this, "Null text font:", new Button());
            buttonFont.Click += buttonFont_Click;
            buttonColor = DialogLayout.AddRow(this, "Null text colour:", new Button());
            buttonColor.Click += buttonColor_Click;
            numericCache = DialogLayout.AddRow(this, "Cache size (MB):", new NumericUpDown { Minimum = 1, Maximum = 1024 });
            checkAutoOpenConfig = DialogLayout.AddRow(this, "Open configuration:", new CheckBox());
            checkAutoSaveConfig = DialogLayout.AddRow(this, "Save configuration:", new CheckBox());
            checkAutoOpenDB = DialogLayout.AddRow(this, "Open database via SQL:", new CheckBox());
            DialogLayout.AddButtons(this);
            // Set through the properties so that both buttons get their captions straight away;
            // the font setter reads value.FontFamily, so it must never be given null.
            NullTextFont = SystemFonts.DefaultFont;
            NullTextColor = Color.Black;
        }

        public bool OptimisticLock
        {
            get { return checkOptimistic.Checked; }
            set { checkOptimistic.Checked = value; }
        }

        public string NullCellsText
        {
            get { return textBoxNull.Text; }
            set { textBoxNull.Text = value; }
        }

        public Font NullTextFont
        {
            get { return nullFont; }
            set
            {
                nullFont = value;
                // The caption is the family name plus the point size, so a 9-point font shows as
                // "<family>, 9pt" and a fractional size shows its decimals.
                buttonFont.Text = value.FontFamily.Name + ", " + value.SizeInPoints + "pt";
            }
        }

        public Color NullTextColor
        {
            get { return nullColor; }
            set
            {
                nullColor = value;
                buttonColor.BackColor = value;
                // For a known colour Color.Name is its name; for one built from ARGB values it is
                // the hex ARGB string.
                buttonColor.Text = value.Name;
            }
        }

        public int CacheSize
        {
            get { return (int)numericCache.Value; }
            // NumericUpDown.Value throws outside Minimum..Maximum, so the value is clamped first:
            // 2000 becomes 1024 and 0 becomes 1.
            set { numericCache.Value = Math.Max(numericCache.Minimum, Math.Min(numericCache.Maximum, value)); }
        }

        public bool AutoOpenConfig
        {
            get { return checkAutoOpenConfig.Checked; }
            set { checkAutoOpenConfig.Checked = value; }
        }

        public bool AutoSaveConfig
        {
            get { return checkAutoSaveConfig.Checked; }
            set { checkAutoSaveConfig.Checked = value; }
        }

        public bool AutoOpenDB
        {
            get { return checkAutoOpenDB.Checked; }
            set { checkAutoOpenDB.Checked = value; }
        }

        private void buttonFont_Click(object sender, EventArgs e)
        {
            // The dialog opens on the current font; Cancel leaves it unchanged, and the using
            // block disposes the dialog either way.
            using (FontDialog dlg = new FontDialog { Font = nullFont })
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    NullTextFont = dlg.Font;
        }

        private void buttonColor_Click(object sender, EventArgs e)
        {
            // The dialog opens on the current colour; a new one is stored only on OK, through the
            // setter, so the button follows it.
            using (ColorDialog dlg = new ColorDialog { Color = nullColor })
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    NullTextColor = dlg.Color;
        }
    }
}
