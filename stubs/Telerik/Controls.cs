// Stand-in for the Telerik WinForms controls (Telerik.WinControls, Telerik.WinControls.UI) that
// App uses. Each derives from the WinForms class it stands for; the ones App only declares
// are shells.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class RadForm : Form { }

    public class RadRibbonForm : RadForm { }

    /// <summary>The ribbon: one page per command tab.</summary>
    public class RadRibbonBar : TabControl
    {
        public RadRibbonBar()
        {
            Dock = DockStyle.Top;
            Height = 96;
        }

        public TabPageCollection CommandTabs => TabPages;
    }

    /// <summary>A ribbon tab; its items are the groups, laid out left to right.</summary>
    public class RibbonTab : TabPage
    {
        private readonly FlowLayoutPanel groups = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false };

        public RibbonTab() { Controls.Add(groups); }

        public Control.ControlCollection Items => groups.Controls;
    }

    /// <summary>A captioned group of a ribbon tab holding its command elements.</summary>
    public class RadRibbonBarGroup : GroupBox
    {
        private readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.None, GripStyle = ToolStripGripStyle.Hidden, Location = new Point(3, 16) };

        public RadRibbonBarGroup()
        {
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Controls.Add(strip);
        }

        public ToolStripItemCollection Items => strip.Items;
    }

    public class RadButtonElement : ToolStripButton { }

    public class RadButton : Button, ISupportInitialize
    {
        // Paints its own face and text: Mono leaves a button's text out when it is under 23 pixels high.
        protected override void OnPaint(PaintEventArgs e)
        {
            // Always drawn in the normal state, so pressing or hovering does not change its face
            // in this stub, unlike Telerik's button, which shows its pressed and hover states.
            ControlPaint.DrawButton(e.Graphics, ClientRectangle, ButtonState.Normal);
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        public void BeginInit() { SuspendLayout(); }
        public void EndInit() { ResumeLayout(false); }
    }

    public class RadTextBox : TextBox, ISupportInitialize
    {
        public void BeginInit() { SuspendLayout(); }
        public void EndInit() { ResumeLayout(false); }
    }

    public class RadLabel : Label, ISupportInitialize
    {
        public RadLabel() { RootElement = new RootRadElement(this); }

        public RootRadElement RootElement { get; }

        public void BeginInit() { SuspendLayout(); }
        public void EndInit() { ResumeLayout(false); }
    }

    /// <summary>The label's root element: its string alignment sets the label's text alignment.</summary>
    public class RootRadElement
    {
        private readonly Label owner;

        internal RootRadElement(Label owner) { this.owner = owner; }

        public StringAlignment StringAlignment
        {
            get => owner.TextAlign == ContentAlignment.MiddleCenter ? StringAlignment.Center
                 : owner.TextAlign == ContentAlignment.MiddleRight ? StringAlignment.Far : StringAlignment.Near;
            set => owner.TextAlign = value == StringAlignment.Center ? ContentAlignment.MiddleCenter
                 : value == StringAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
        }
    }

    // Declared-only types (shells).
    public class RadRibbonBarButtonGroup : ToolStripDropDownButton { }
    public class RadToggleButtonElement : ToolStripButton { }
    public class RadCheckBoxElement : ToolStripButton { }
    public class RadLabelElement : ToolStripLabel { }
    public class RadTrackBarElement : ToolStripControlHost { public RadTrackBarElement() : base(new TrackBar()) { } }
    public class RadProgressBarElement : ToolStripProgressBar { }
    public class CommandBarSeparator : ToolStripSeparator { }
    public class RadMenuItem : ToolStripMenuItem { }
    public class RadMenuSeparatorItem : ToolStripSeparator { }
    public class RadStatusStrip : StatusStrip { }
    public class RadPanel : Panel { }
    public class RadPageView : TabControl { }
    public class RadPageViewPage : TabPage { }
    public class RadGridView : DataGridView { }
    public class RadCalendar : MonthCalendar { }
    /// <summary>
    /// Draws nothing in this stub, while Telerik's clock draws an analog clock face.
    /// </summary>
    public class RadClock : Control { }
    public class RadWaitingBar : ProgressBar { }
    /// <summary>
    /// A plain panel that loads and shows no document in this stub, unlike Telerik's viewer, which
    /// displays the pages of a PDF file.
    /// </summary>
    public class RadPdfViewer : Panel { }
    public class RadPdfViewerNavigator : ToolStrip { }
    public class RadDesktopAlert : Component { }
    public class RadSchedulerReminder : Component { }
    public interface IRemindObject { }
    public class OfficeShape : Component { }
    public class TabVsShape : Component { }
    public class TabIEShape : Component { }
    public class TabOffice12Shape : Component { }
    public class TrackBarUThumbShape : Component { }
    public class TrackBarRThumbShape : Component { }
}

namespace Telerik.WinControls
{
    /// <summary>
    /// Loads no themes in this stub, unlike Telerik's theme manager, which loads theme files for
    /// the application's controls.
    /// </summary>
    public class RadThemeManager : System.ComponentModel.Component { }
    public class RoundRectShape : System.ComponentModel.Component { }
    public class EllipseShape : System.ComponentModel.Component { }
}

namespace Telerik.WinControls.Themes
{
    /// <summary>
    /// Registers no theme in this stub; in Telerik, adding this component makes its theme available
    /// to controls by name.
    /// </summary>
    public class BreezeTheme : System.ComponentModel.Component { }
    public class Office2010BlueTheme : System.ComponentModel.Component { }
}

namespace Telerik.WinControls.Tests
{
    public class QAShape : System.ComponentModel.Component { }
    public class DonutShape : System.ComponentModel.Component { }
    public class MediaShape : System.ComponentModel.Component { }
}

namespace Telerik.WinControls.OldShapeEditor
{
    public class CustomShape : System.ComponentModel.Component { }
}

namespace Telerik.WinControls.Data
{
    public class ObservableCollection<T> : System.Collections.ObjectModel.ObservableCollection<T> { }
}
