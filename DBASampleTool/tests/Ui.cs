using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace DBASampleTool.Tests
{
    // Runs the editor's windows on a UI thread of their own and answers its modal dialogs.
    static class Ui
    {
        public static void Run(Action body)
        {
            Exception error = null;
            var thread = new Thread(() =>
            {
                try { body(); }
                catch (Exception ex) { error = ex; }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (error != null)
                throw new Exception(error.Message, error);
        }

        public static object Call(object target, string method, params object[] args)
        {
            var m = target.GetType().GetMethods(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
                .First(x => x.Name == method && x.GetParameters().Length == args.Length);
            try { return m.Invoke(target, args); }
            catch (TargetInvocationException ex) { throw ex.InnerException; }
        }

        public static T Get<T>(object target, string field)
        {
            for (var t = target.GetType(); t != null; t = t.BaseType)
            {
                var f = t.GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                if (f != null) return (T)f.GetValue(target);
                var p = t.GetProperty(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                if (p != null) return (T)p.GetValue(target);
            }
            throw new MissingMemberException(field);
        }

        public static void Set(object target, string field, object value)
        {
            target.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(target, value);
        }

        public static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "dbatest-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // The text of a message box (Mono's message box form keeps it in a field).
        public static string MessageText(Form form)
        {
            var f = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
            return f == null ? form.Text : (string)f.GetValue(form);
        }
    }

    // Answers the modal dialogs the code opens, in order: each handler gets the dialog and returns
    // the result to close it with. The dialogs seen are kept as "Type: text".
    sealed class Dialogs : IDisposable
    {
        readonly System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
        readonly Queue<Func<Form, DialogResult>> handlers;
        public readonly List<string> Seen = new List<string>();

        // Only the innermost answerer answers.
        static readonly List<Dialogs> active = new List<Dialogs>();

        public Dialogs(params Func<Form, DialogResult>[] handlers)
        {
            active.Add(this);
            this.handlers = new Queue<Func<Form, DialogResult>>(handlers);
            timer.Tick += Tick;
            timer.Start();
        }

        void Tick(object sender, EventArgs e)
        {
            if (active[active.Count - 1] != this)
                return;
            Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            if (dialog == null)
                return;
            Seen.Add(dialog.GetType().Name + ": " + Ui.MessageText(dialog));
            Func<Form, DialogResult> handler = Dialogs.Answer(DialogResult.Cancel);
            if (handlers.Count == 0)
            {
                Seen.Add("unexpected");
                Console.Error.WriteLine("unexpected dialog: " + Seen[Seen.Count - 2]);
            }
            else
                handler = handlers.Dequeue();
            // closed after this tick: what the closing opens gets answered by the next ticks
            timer.Stop();
            dialog.BeginInvoke((Action)(() => { timer.Start(); dialog.DialogResult = handler(dialog); }));
        }

        // Queues the answers to the next dialogs.
        public void Expect(params Func<Form, DialogResult>[] more)
        {
            foreach (var h in more)
                handlers.Enqueue(h);
        }

        public void Dispose()
        {
            active.Remove(this);
            timer.Dispose();
        }

        public static Func<Form, DialogResult> Answer(DialogResult result)
        {
            return f => result;
        }

        public static Func<Form, DialogResult> With<T>(Action<T> fill) where T : Form
        {
            return f => { fill((T)f); return DialogResult.OK; };
        }
    }
}
