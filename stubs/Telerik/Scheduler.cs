// Stand-in for the Telerik scheduler (Telerik.WinControls.UI): appointments (IEvent, EventBase),
// a scheduler control that holds them and shows one week of them, and its navigator.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public interface IEvent
    {
        string Text { get; set; }
        string Description { get; set; }
        DateTime BeginDate { get; set; }
        DateTime EndDate { get; set; }
        bool IsAllDayEvent { get; set; }
    }

    public class EventBase : IEvent
    {
        public string Text { get; set; }
        public string Description { get; set; }
        public string Location { get; set; }
        public DateTime BeginDate { get; set; }
        public DateTime EndDate { get; set; }
        public bool IsAllDayEvent { get; set; }
    }

    public class EventId { }

    public class SchedulerResourceCollection : Collection<object> { }

    /// <summary>The scheduler's appointments; every change repaints the scheduler.</summary>
    public class SchedulerAppointmentCollection : Collection<IEvent>
    {
        private readonly Control owner;

        internal SchedulerAppointmentCollection(Control owner) { this.owner = owner; }

        protected override void InsertItem(int index, IEvent item) { base.InsertItem(index, item); owner.Invalidate(); }
        protected override void SetItem(int index, IEvent item) { base.SetItem(index, item); owner.Invalidate(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); owner.Invalidate(); }
        protected override void ClearItems() { base.ClearItems(); owner.Invalidate(); }
    }

    /// <summary>Holds appointments and shows the week that starts at StartDate, one column a day.</summary>
    public class RadScheduler : Control
    {
        private DateTime startDate;

        public RadScheduler()
        {
            Appointments = new SchedulerAppointmentCollection(this);
            Resources = new SchedulerResourceCollection();
            DoubleBuffered = true;
            BackColor = Color.White;
            StartDate = DateTime.Today;
        }

        public SchedulerAppointmentCollection Appointments { get; }
        public SchedulerResourceCollection Resources { get; }

        public event EventHandler StartDateChanged;

        /// <summary>First day shown; always the Monday of the week holding the value set.</summary>
        public DateTime StartDate
        {
            get => startDate;
            set
            {
                startDate = value.Date.AddDays(-(((int)value.DayOfWeek + 6) % 7));
                Invalidate();
                StartDateChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            float width = ClientSize.Width / 7f;
            const int header = 22, row = 20;
            for (int day = 0; day < 7; day++)
            {
                DateTime date = startDate.AddDays(day);
                var column = new RectangleF(day * width, 0, width, ClientSize.Height);
                g.FillRectangle(date == DateTime.Today ? Brushes.LightYellow : Brushes.WhiteSmoke, column.X, 0, width, header);
                g.DrawRectangle(Pens.Silver, column.X, 0, width, ClientSize.Height - 1);
                g.DrawString(date.ToString("ddd d MMM", CultureInfo.CurrentCulture), Font, Brushes.Black, column.X + 4, 4);
                int y = header + 2;
                foreach (var a in Appointments.Where(a => a.BeginDate.Date == date || (a.BeginDate < date.AddDays(1) && date < a.EndDate)).OrderBy(a => a.BeginDate))
                {
                    var box = new RectangleF(column.X + 2, y, width - 4, row - 2);
                    g.FillRectangle(a.IsAllDayEvent ? Brushes.LightGreen : Brushes.LightSteelBlue, box);
                    string when = a.IsAllDayEvent ? "" : a.BeginDate.ToString("t", CultureInfo.CurrentCulture) + " ";
                    g.DrawString(when + a.Text, Font, Brushes.Black, box);
                    y += row;
                }
            }
        }
    }

    /// <summary>Moves its scheduler a week back or forward, or to today, and shows the week shown.</summary>
    public class RadSchedulerNavigator : Control
    {
        private readonly Label range = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
        private RadScheduler scheduler;

        public RadSchedulerNavigator()
        {
            Height = 30;
            Controls.Add(range);
            AddButton("Next >", 7);
            AddButton("Today", 0);
            AddButton("< Previous", -7);
        }

        private void AddButton(string text, int days)
        {
            var button = new Button { Text = text, Dock = DockStyle.Left, Width = 80 };
            button.Click += (s, e) =>
            {
                if (scheduler != null)
                    scheduler.StartDate = days == 0 ? DateTime.Today : scheduler.StartDate.AddDays(days);
            };
            Controls.Add(button);
        }

        public RadScheduler AssociatedScheduler
        {
            get => scheduler;
            set
            {
                if (scheduler != null) scheduler.StartDateChanged -= ShowRange;
                scheduler = value;
                if (scheduler != null) scheduler.StartDateChanged += ShowRange;
                ShowRange(this, EventArgs.Empty);
            }
        }

        private void ShowRange(object sender, EventArgs e)
        {
            range.Text = scheduler == null ? "" : "  " + scheduler.StartDate.ToString("D", CultureInfo.CurrentCulture)
                + " - " + scheduler.StartDate.AddDays(6).ToString("D", CultureInfo.CurrentCulture);
        }
    }
}
