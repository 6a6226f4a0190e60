// Stand-in for the Telerik scheduler's iCalendar support (Telerik.WinControls.UI.Scheduler.ICalendar):
// the calendar object model, an exporter that writes iCalendar text (RFC 5545) and an importer
// that parses it; each calls the overridable members the application's exporter/importer override.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace Telerik.WinControls.UI.Scheduler.ICalendar
{
    public class CalProperty
    {
        private const string UtcFormat = "yyyyMMdd'T'HHmmss'Z'";

        public CalProperty(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        public string Value { get; set; }

        /// <summary>A date as an iCalendar UTC date-time (local times are converted).</summary>
        public static string GetCalDateValue(DateTime date)
        {
            return date.ToUniversalTime().ToString(UtcFormat, CultureInfo.InvariantCulture);
        }

        internal static DateTime ParseDate(string value)
        {
            var invariant = CultureInfo.InvariantCulture;
            DateTime date;
            value = (value ?? "").Trim();
            if (DateTime.TryParseExact(value, UtcFormat, invariant, DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out date))
                return date.ToLocalTime();
            if (DateTime.TryParseExact(value, new[] { "yyyyMMdd'T'HHmmss", "yyyyMMdd" }, invariant, DateTimeStyles.AssumeLocal, out date))
                return date;
            return DateTime.MinValue;
        }
    }

    /// <summary>A BEGIN:name ... END:name block: its properties and the blocks nested in it.</summary>
    public class CalObject
    {
        public CalObject(string name)
        {
            Name = name;
            CalProperties = new List<CalProperty>();
            CalComponents = new List<CalComponent>();
        }

        public string Name { get; set; }
        public List<CalProperty> CalProperties { get; }
        public List<CalComponent> CalComponents { get; }

        internal void Write(StringBuilder text)
        {
            WriteLine(text, "BEGIN:" + Name);
            foreach (var property in CalProperties)
                WriteLine(text, property.Name + ":" + Escape(property.Value));
            foreach (var component in CalComponents)
                component.Write(text);
            WriteLine(text, "END:" + Name);
        }

        // Content lines are folded after 75 characters: the rest continues on lines starting with a space.
        private static void WriteLine(StringBuilder text, string line)
        {
            text.Append(line, 0, Math.Min(75, line.Length)).Append("\r\n");
            for (int i = 75; i < line.Length; i += 74)
                text.Append(' ').Append(line, i, Math.Min(74, line.Length - i)).Append("\r\n");
        }

        private static string Escape(string value)
        {
            return (value ?? "").Replace("\\", "\\\\").Replace(";", "\\;").Replace(",", "\\,")
                .Replace("\r\n", "\\n").Replace("\n", "\\n");
        }

        internal static string Unescape(string value)
        {
            var result = new StringBuilder();
            for (int i = 0; i < value.Length; i++)
            {
                char c = value[i];
                if (c == '\\' && i + 1 < value.Length)
                {
                    c = value[++i];
                    if (c == 'n' || c == 'N') { result.Append(Environment.NewLine); continue; }
                }
                result.Append(c);
            }
            return result.ToString();
        }
    }

    public class CalComponent : CalObject
    {
        public CalComponent(string name) : base(name) { }
    }

    /// <summary>Parses iCalendar text and hands the calendar to GetAppointments.</summary>
    public abstract class AbstractICalImporter
    {
        /// <summary>An iCalendar date or date-time (UTC when it ends in Z) as a local date; MinValue when it is none.</summary>
        public static DateTime GetDateFromIcalDateStringGMT(string value)
        {
            return CalProperty.ParseDate(value);
        }

        /// <summary>Adds to appointments the events of each calendar in the text.</summary>
        public void Import(string text, ICollection<IEvent> appointments)
        {
            foreach (var calendar in Parse(text))
                GetAppointments(calendar, appointments);
        }

        protected abstract void GetAppointments(CalObject calendar, ICollection<IEvent> appointments);

        private static List<CalObject> Parse(string text)
        {
            var calendars = new List<CalObject>();
            var open = new Stack<CalObject>();
            foreach (var line in Unfold(text))
            {
                int colon = ValueStart(line);
                if (colon < 0) continue;
                string head = line.Substring(0, colon), value = line.Substring(colon + 1);
                int semicolon = head.IndexOf(';');
                string name = semicolon < 0 ? head : head.Substring(0, semicolon);
                if (name.Equals("BEGIN", StringComparison.OrdinalIgnoreCase))
                {
                    if (open.Count == 0) open.Push(new CalObject(value));
                    else
                    {
                        var component = new CalComponent(value);
                        open.Peek().CalComponents.Add(component);
                        open.Push(component);
                    }
                }
                else if (name.Equals("END", StringComparison.OrdinalIgnoreCase))
                {
                    if (open.Count == 0) throw new FormatException("END:" + value + " without BEGIN");
                    var closed = open.Pop();
                    if (open.Count == 0) calendars.Add(closed);
                }
                else if (open.Count > 0)
                    open.Peek().CalProperties.Add(new CalProperty(name, CalObject.Unescape(value)));
            }
            if (open.Count > 0) throw new FormatException("BEGIN:" + open.Peek().Name + " without END");
            return calendars;
        }

        // A line starting with a space or tab continues the line before it.
        private static IEnumerable<string> Unfold(string text)
        {
            var lines = new List<string>();
            var reader = new StringReader(text ?? "");
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                if (line.Length > 0 && (line[0] == ' ' || line[0] == '\t') && lines.Count > 0)
                    lines[lines.Count - 1] += line.Substring(1);
                else if (line.Length > 0)
                    lines.Add(line);
            }
            return lines;
        }

        // The value starts after the first colon that is not inside a quoted parameter value.
        private static int ValueStart(string line)
        {
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                if (line[i] == '"') quoted = !quoted;
                else if (line[i] == ':' && !quoted) return i;
            }
            return -1;
        }
    }

    /// <summary>The scheduler's iCalendar importer; ApplyAdditionalData is the hook for extra properties.</summary>
    public abstract class SchedulerICalendarImporter : AbstractICalImporter
    {
        protected virtual void ApplyAdditionalData(IEvent appointment, CalObject calComponent) { }
    }

    /// <summary>Writes appointments as an iCalendar calendar of VEVENTs. Each event gets its UID and
    /// DTSTAMP here; WriteAdditionalDataForAppointment adds the appointment's own properties.</summary>
    public class SchedulerICalendarExporter
    {
        public SchedulerICalendarExporter(SchedulerResourceCollection resources)
        {
            Resources = resources;
        }

        protected SchedulerResourceCollection Resources { get; }

        public string Export(IEnumerable<IEvent> appointments)
        {
            var calendar = new CalObject("VCALENDAR");
            calendar.CalProperties.Add(CreateCalProperty("VERSION", "2.0"));
            calendar.CalProperties.Add(CreateCalProperty("PRODID", "-//Scheduler//iCalendar export//EN"));
            string stamp = CalProperty.GetCalDateValue(DateTime.Now);
            foreach (var appointment in appointments)
            {
                var item = new CalComponent("VEVENT");
                item.CalProperties.Add(CreateCalProperty("UID", Guid.NewGuid().ToString()));
                item.CalProperties.Add(CreateCalProperty("DTSTAMP", stamp));
                WriteAdditionalDataForAppointment(appointment, item);
                calendar.CalComponents.Add(item);
            }
            var text = new StringBuilder();
            calendar.Write(text);
            return text.ToString();
        }

        protected CalProperty CreateCalProperty(string name, string value)
        {
            return new CalProperty(name, value);
        }

        protected virtual void WriteAdditionalDataForAppointment(IEvent appointment, CalObject calObject) { }
    }
}
