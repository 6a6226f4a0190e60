using System;
using System.Diagnostics;

namespace VistaDB.Diagnostic
{
    /// <summary>
    /// A logging target registered through Logging.Add
    /// </summary>
    public interface ILog
    {
        void WriteMessage(TraceEventType severity, int skipFrames, Exception exception, string detailsXml, string category, string caption, string description);
    }

    /// <summary>
    /// Verbosity levels, each one including the ones before it
    /// </summary>
    public enum LogLevel
    {
        None,
        Normal,
        Detailed,
        Debug
    }
}
