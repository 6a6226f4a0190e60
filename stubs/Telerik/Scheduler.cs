// Stand-in for the Telerik scheduler (Telerik.WinControls.UI): appointments (IEvent, EventBase),
// a scheduler control that holds them, shows one week of them, edits one on double-click and
// keeps them in step with the rows of its data source; and its navigator.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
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

    /// <summary>
    /// Resources are held but never drawn or grouped by in this stub, unlike Telerik's scheduler,
    /// which can group appointments by resource.
    /// </summary>
    public class SchedulerResourceCollection : Collection<object> { }

    /// <summary>The scheduler's appointments; every change repaints the scheduler.</summary>
    public class SchedulerAppointmentCollection : Collection<IEvent>
    {
        private readonly RadScheduler owner;

        internal SchedulerAppointmentCollection(RadScheduler owner) { this.owner = owner; }

        protected override void InsertItem(int index, IEvent item) { base.InsertItem(index, item); owner.OnAppointmentAdded(item); }
        protected override void SetItem(int index, IEvent item) { owner.OnAppointmentRemoved(this[index]); base.SetItem(index, item); owner.OnAppointmentAdded(item); }
        protected override void RemoveItem(int index) { var item = this[index]; base.RemoveItem(index); owner.OnAppointmentRemoved(item); }
        protected override void ClearItems() { var items = this.ToList(); base.ClearItems(); foreach (var item in items) owner.OnAppointmentRemoved(item); }
    }

    /// <summary>The columns of the data source that hold each appointment property.</summary>
    public class AppointmentMappingInfo
    {
        public string Start { get; set; }
        public string End { get; set; }
        public string Summary { get; set; }
        public string Description { get; set; }
        public string Location { get; set; }
        public string AllDay { get; set; }
    }

    /// <summary>A binding source whose rows a scheduler shows as appointments, by the column mapping.</summary>
    public class SchedulerBindingDataSource : BindingSource
    {
        public SchedulerBindingDataSource() { }
        public SchedulerBindingDataSource(IContainer container) : base(container) { }

        public AppointmentMappingInfo EventMapping { get; } = new AppointmentMappingInfo();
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

        // Bound appointments and their rows; syncing is set while the scheduler itself writes to the rows.
        private SchedulerBindingDataSource dataSource;
        private readonly Dictionary<IEvent, DataRow> rows = new Dictionary<IEvent, DataRow>();
        private bool syncing;
        private readonly List<KeyValuePair<RectangleF, IEvent>> boxes = new List<KeyValuePair<RectangleF, IEvent>>();

        /// <summary>Raised after an added, edited or removed appointment was written to the data source.</summary>
        public event EventHandler AppointmentsChanged;

        /// <summary>The rows shown as appointments; adding, editing and removing appointments writes to them.</summary>
        public SchedulerBindingDataSource DataSource
        {
            get => dataSource;
            set
            {
                if (dataSource != null) dataSource.ListChanged -= SourceChanged;
                dataSource = value;
                if (dataSource != null) dataSource.ListChanged += SourceChanged;
                LoadRows();
            }
        }

        private void SourceChanged(object sender, ListChangedEventArgs e)
        {
            if (!syncing && e.ListChangedType != ListChangedType.ItemChanged) LoadRows();
        }

        private void LoadRows()
        {
            syncing = true;
            try
            {
                Appointments.Clear();
                rows.Clear();
                if (dataSource == null) return;
                foreach (DataRowView view in dataSource.List)
                {
                    var appointment = new EventBase();
                    var m = dataSource.EventMapping;
                    appointment.Text = Get(view.Row, m.Summary) as string;
                    appointment.Description = Get(view.Row, m.Description) as string;
                    appointment.Location = Get(view.Row, m.Location) as string;
                    appointment.BeginDate = Get(view.Row, m.Start) as DateTime? ?? DateTime.MinValue;
                    appointment.EndDate = Get(view.Row, m.End) as DateTime? ?? DateTime.MinValue;
                    appointment.IsAllDayEvent = Get(view.Row, m.AllDay) as bool? ?? false;
                    rows[appointment] = view.Row;
                    Appointments.Add(appointment);
                }
            }
            finally { syncing = false; }
        }

        private static object Get(DataRow row, string column)
        {
            return string.IsNullOrEmpty(column) || row.IsNull(column) ? null : row[column];
        }

        private void Write(DataRow row, IEvent appointment)
        {
            var m = dataSource.EventMapping;
            var values = new Dictionary<string, object> {
                { m.Summary ?? "", appointment.Text }, { m.Description ?? "", appointment.Description },
                { m.Location ?? "", (appointment as EventBase)?.Location }, { m.Start ?? "", appointment.BeginDate },
                { m.End ?? "", appointment.EndDate }, { m.AllDay ?? "", appointment.IsAllDayEvent } };
            foreach (var v in values)
                if (v.Key.Length > 0) row[v.Key] = v.Value ?? DBNull.Value;
        }

        internal void OnAppointmentAdded(IEvent appointment)
        {
            Invalidate();
            if (syncing || dataSource == null) return;
            syncing = true;
            try
            {
                var table = ((DataView)dataSource.List).Table;
                var row = table.NewRow();
                Write(row, appointment);
                table.Rows.Add(row);
                rows[appointment] = row;
            }
            finally { syncing = false; }
            AppointmentsChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void OnAppointmentRemoved(IEvent appointment)
        {
            Invalidate();
            DataRow row;
            if (syncing || dataSource == null || !rows.TryGetValue(appointment, out row)) return;
            syncing = true;
            try { row.Delete(); rows.Remove(appointment); }
            finally { syncing = false; }
            AppointmentsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Shows and writes back an appointment whose properties were changed.</summary>
        public void UpdateAppointment(IEvent appointment)
        {
            Invalidate();
            DataRow row;
            if (dataSource == null || !rows.TryGetValue(appointment, out row)) return;
            syncing = true;
            try { Write(row, appointment); }
            finally { syncing = false; }
            AppointmentsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Double-clicking an appointment opens the edit dialog.</summary>
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            var hit = boxes.FirstOrDefault(b => b.Key.Contains(e.Location)).Value;
            // Double-clicking empty space does nothing in this stub, while Telerik's scheduler
            // opens the edit dialog there for a new appointment.
            if (hit == null) return;
            using (var dialog = new EditAppointmentDialog(hit))
            {
                var result = dialog.ShowDialog(FindForm());
                if (result == DialogResult.OK) UpdateAppointment(hit);
                else if (result == DialogResult.Abort) Appointments.Remove(hit);
            }
        }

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
            // Only a seven-day week view is drawn in this stub; Telerik's scheduler also has day,
            // month and timeline views, chosen by its active view type.
            float width = ClientSize.Width / 7f;
            const int header = 22, row = 20;
            boxes.Clear();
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
                    boxes.Add(new KeyValuePair<RectangleF, IEvent>(box, a));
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

        /// <summary>
        /// Offers only Previous, Today and Next in this stub; Telerik's navigator also has buttons
        /// that switch the scheduler between its views.
        /// </summary>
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

namespace Telerik.WinControls.UI
{
    /// <summary>The scheduler's edit dialog: subject, description, location, start, end, all day; OK, Delete, Cancel.</summary>
    public class EditAppointmentDialog : Form
    {
        private readonly IEvent appointment;
        private readonly TextBox subject = new TextBox(), description = new TextBox(), location = new TextBox();
        private readonly DateTimePicker start = Picker(), end = Picker();
        private readonly CheckBox allDay = new CheckBox { Text = "All day" };

        private static DateTimePicker Picker()
        {
            return new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = "yyyy-MM-dd HH:mm" };
        }

        public EditAppointmentDialog(IEvent appointment)
        {
            this.appointment = appointment;
            Text = "Edit Appointment";
            ClientSize = new Size(330, 230);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            var fields = new Control[] { subject, description, location, start, end, allDay };
            var captions = new[] { "Subject", "Description", "Location", "Start", "End", "" };
            for (int i = 0; i < fields.Length; i++)
            {
                Controls.Add(new Label { Text = captions[i], Location = new Point(10, 13 + i * 30), AutoSize = true });
                fields[i].SetBounds(90, 10 + i * 30, 230, 23);
                Controls.Add(fields[i]);
            }
            subject.Text = appointment.Text;
            description.Text = appointment.Description;
            location.Text = (appointment as EventBase)?.Location;
            start.Value = appointment.BeginDate < start.MinDate ? DateTime.Now : appointment.BeginDate;
            end.Value = appointment.EndDate < end.MinDate ? start.Value : appointment.EndDate;
            allDay.Checked = appointment.IsAllDayEvent;
            AddButton("OK", DialogResult.OK, 80);
            AddButton("Delete", DialogResult.Abort, 160);
            AddButton("Cancel", DialogResult.Cancel, 240);
        }

        private void AddButton(string text, DialogResult result, int x)
        {
            var button = new Button { Text = text, DialogResult = result, Bounds = new Rectangle(x, 195, 75, 25) };
            if (result == DialogResult.OK) button.Click += (s, e) => Save();
            Controls.Add(button);
        }

        private void Save()
        {
            appointment.Text = subject.Text;
            appointment.Description = description.Text;
            if (appointment is EventBase) ((EventBase)appointment).Location = location.Text;
            appointment.BeginDate = start.Value;
            appointment.EndDate = end.Value;
            appointment.IsAllDayEvent = allDay.Checked;
        }
    }
}
