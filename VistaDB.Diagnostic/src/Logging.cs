using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Xml;

namespace VistaDB.Diagnostic
{
    /// <summary>
    /// Global logging interface
    /// </summary>
    public static class Logging
    {
        internal const string LogCategorySchema = "VistaDB.Schema";
        internal const string LogCategoryCore = "VistaDB.Core";
        internal const string LogCategoryEngine = "VistaDB.Engine";
        internal const string LogCategoryStorage = "VistaDB.Storage";
        internal const string LogCategoryPack = "VistaDB.Core.Pack";
        internal const string LogCategoryOptimizer = "VistaDB.Engine.Optimization";

        /// <summary>
        /// Lock for log writtings, must be lightweight and doesn't allow
        /// to call code outside the Logging.cs module
        /// </summary>
        static readonly object Lock = new object();

        /// <summary>
        /// List of currently connected loggins
        /// </summary>
        static readonly List<ILog> Loggers = new List<ILog>();

        /// <summary>
        /// Current verbosity level
        /// </summary>
        static volatile LogLevel s_LoggingLevel = LogLevel.Normal;

        /// <summary>
        /// Globally add new logging target to the list of active logging targets
        /// </summary>
        /// <param name="loggingTarget">logging target, may not be null</param>
        /// <remarks>
        /// Adding a target that is already registered has no effect.
        /// </remarks>
        public static void Add(ILog loggingTarget)
        {
            // logging code must neither log nor catch exceptions, otherwise it will loop
            lock (Lock)
            {
                // Duplicates are ignored, so a target registered twice still gets each message
                // once and one Remove call takes it out fully.
                if (!Loggers.Contains(loggingTarget))
                {
                    // do not flip IsLogging to 'yes' until log target is added to the output collection
                    bool wasLoggin = s_HasLogger;
                    // The target is added to the list before s_HasLogger is set. A logging call
                    // that sees the flag set therefore also finds the target in the list or in
                    // SoleLogger.
                    Loggers.Add(loggingTarget);

                    // the sole logger is only set when exactly one logging target is registered
                    SoleLogger = (Loggers.Count == 1) ? loggingTarget : null;
                    // SoleLogger is written before s_HasLogger, so a reader that passes the
                    // s_HasLogger check already sees the new fast-path value.
                    s_HasLogger = true;

                    // IsLogging may become true as a result of this call, check whether it is so
                    if (!wasLoggin)
                        SetLevelFlags();
                }
            }
        }

        /// <summary>
        /// Globally remove logging target to the list of active logging targets
        /// </summary>
        /// <param name="loggingTarget">logging target, may not be null. If you pass non-existent logging target, no exceptions will be thrown</param>
        /// <returns>status of operation</returns>
        public static bool Remove(ILog loggingTarget)
        {
            // logging code must neither log nor catch exceptions, otherwise it will loop
            lock (Lock)
            {
                // List.Remove takes out only the first match. Because Add rejects duplicates, that
                // is the only copy.
                bool removed = Loggers.Remove(loggingTarget);

                // logging stays on only while at least one target remains
                s_HasLogger = Loggers.Count > 0;

                // the sole logger is only set when exactly one logging target remains
                SoleLogger = (Loggers.Count == 1) ? Loggers[0] : null;

                // The level flags are recomputed only when the last target has just gone, which
                // drops LogNormal, LogDetailed and LogDebug to false. While any target remains,
                // the flags still follow the current level.
                if (!s_HasLogger)
                {
                    // When Remove is called on an already empty list, removed is false and the
                    // flags are already false, so nothing needs recomputing.
                    if (removed)
                        SetLevelFlags();
                }

                // The result is false when the target was never registered. No exception is thrown
                // in that case.
                return removed;
            }
        }

        /// <summary>
        /// Global verbosity level
        /// </summary>
        public static LogLevel LoggingLevel
        {
            get { return s_LoggingLevel; }
            set
            {
                // The level is stored before the flags are recomputed, because SetLevelFlags reads
                // s_LoggingLevel.
                s_LoggingLevel = value;
                // Setting the level while no target is registered still leaves all flags false.
                // They take on this level later, when the first target is added.
                SetLevelFlags();
            }
        }

        /// <summary>
        /// Recomputes the LogNormal/LogDetailed/LogDebug flags from the verbosity level
        /// and the presence of logging targets.
        /// </summary>
        static void SetLevelFlags()
        {
            // This takes the same lock as Add and Remove, so a level change cannot interleave with
            // a target change and leave flags that match neither. Monitor locks are reentrant, so
            // calls from Add and Remove, which already hold the lock, do not deadlock.
            lock (Lock)
            {
                // With no target registered, every flag is false whatever the level, so callers
                // that test LogNormal and similar flags do no formatting work.
                if (!s_HasLogger)
                {
                    LogDebug = false;
                    LogDetailed = false;
                    LogNormal = false;
                }
                else
                {
                    // The levels nest: Detailed implies Normal, and Debug implies both. For
                    // example, Detailed gives LogNormal = true, LogDetailed = true and LogDebug =
                    // false. A level value not listed here leaves the flags as they were.
                    switch (s_LoggingLevel)
                    {
                        case LogLevel.None:
                            {
                                LogDebug = false;
                                LogDetailed = false;
                                LogNormal = false;
                                break;
                            }
                        case LogLevel.Normal:
                            {
                                LogDebug = false;
                                LogDetailed = false;
                                LogNormal = true;
                                break;
                            }
                        case LogLevel.Detailed:
                            {
                                LogDebug = false;
                                LogNormal = true;
                                LogDetailed = true;
                                break;
                            }
                        case LogLevel.Debug:
                            {
                                LogNormal = true;
                                LogDetailed = true;
                                LogDebug = true;
                                break;
                            }
                    }
                }
            }
        }

        /// <summary>
        /// Cached reference to the sole logger. Non-null -> perform fastpath. Null -> perform conserv.path
        /// </summary>
        static volatile ILog SoleLogger;

        /// <summary>
        /// Volatile flag for logging of reader rows
        /// </summary>
        static volatile bool s_LogReaderRows;

        /// <summary>
        /// This flag is faster than non-null ref comparison at logging sites
        /// </summary>
        static volatile bool s_HasLogger;

        /// <summary>
        /// Set when the verbosity level is Normal or higher and a logging target is present
        /// </summary>
        internal static volatile bool LogNormal = false;

        /// <summary>
        /// see also comment for LogNormal field
        /// </summary>
        internal static volatile bool LogDetailed = false;


        /// <summary>
        /// Set when the verbosity level is Debug and a logging target is present
        /// </summary>
        internal static volatile bool LogDebug = false;

        /// <summary>
        /// Helper method for successfull flow performance analysis
        /// </summary>
        /// <param name="name"></param>
        /// <param name="delta"></param>
        internal static void Counter(string name, int delta = 1)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // Counter is only worth calling if there is some listener
            WriteCounter(name, null, delta);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="text"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, string text)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // Every overload passes skipFrames = 1 to account for its own stack frame.
            // WriteMessage adds one more for itself before calling a target.
            WriteMessage(TraceEventType.Verbose, 1, null, null, category, text, null);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="text"></param>
        /// <param name="details"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, string text, string details)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // The details string goes in the details slot, the same position used for XML, and has
            // no caption or description split.
            WriteMessage(TraceEventType.Verbose, 1, null, details, category, text, null);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        /// <param name="details"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, string caption, string description, string details)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // Caption and description are passed separately, so a target can show them as two
            // fields.
            WriteMessage(TraceEventType.Verbose, 1, null, details, category, caption, description);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="text"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, Exception exception, string text)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Verbose, 1, exception, null, category, text, null);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, Exception exception, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Verbose, 1, exception, null, category, caption, description);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="text"></param>
        /// <param name="xml"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, string text, XmlDocument xml)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // xml is dereferenced only after the s_HasLogger check. With no target a null xml is
            // never touched; with a target it throws NullReferenceException in the caller.
            WriteMessage(TraceEventType.Verbose, 1, null, xml.OuterXml, category, text, null);
        }

        /// <summary>
        /// Global method for verbose logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="text"></param>
        /// <param name="xml"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Verbose(string category, Exception exception, string text, XmlDocument xml)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // The XML text is passed in the details slot, the same position the string details
            // overloads use.
            WriteMessage(TraceEventType.Verbose, 1, exception, xml.OuterXml, category, text, null);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="text"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, string text)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, null, null, category, text, null);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="text"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, Exception exception, string text)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, exception, null, category, text, null);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, Exception exception, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, exception, null, category, caption, description);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        /// <param name="details"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, Exception exception, string caption, string description, string details)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, exception, details, category, caption, description);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, null, null, category, caption, description);
        }

        /// <summary>
        /// Global method for error logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="text"></param>
        /// <param name="xml"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Error(string category, string text, XmlDocument xml)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Error, 1, null, xml.OuterXml, category, text, null);
        }

        /// <summary>
        /// Global method for warning logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Warning(string category, Exception exception, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // Warnings always carry both caption and description, and they are routed the same way
            // as errors.
            WriteMessage(TraceEventType.Warning, 1, exception, null, category, caption, description);
        }

        /// <summary>
        /// Global method for warning logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        /// <param name="details"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Warning(string category, Exception exception, string caption, string description, string details)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Warning, 1, exception, details, category, caption, description);
        }

        /// <summary>
        /// Global method for info logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Info(string category, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // Informational messages go to every target regardless of the verbosity level. Level
            // filtering happens only at call sites that test the LogNormal, LogDetailed or
            // LogDebug flags.
            WriteMessage(TraceEventType.Information, 1, null, null, category, caption, description);
        }

        /// <summary>
        /// Global method for info logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="ex"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Info(string category, Exception ex, string caption, string description)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Information, 1, ex, null, category, caption, description);
        }

        /// <summary>
        /// Global method for info logging
        /// </summary>
        /// <param name="category"></param>
        /// <param name="caption"></param>
        /// <param name="description"></param>
        /// <param name="details"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Info(string category, string caption, string description, string details)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            WriteMessage(TraceEventType.Information, 1, null, details, category, caption, description);
        }

        /// <summary>
        /// Global method for assertion logging
        /// </summary>
        /// <param name="condition"></param>
        /// <param name="category"></param>
        /// <param name="message"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Assert(bool condition, string category, string message)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            // A true condition logs nothing. A message is written only when the assertion fails.
            if (condition)
                return;

            // A failed assertion carrying only a message is reported at Verbose severity, not
            // Error.
            WriteMessage(TraceEventType.Verbose, 1, null, null, category, message, null);
        }

        /// <summary>
        /// Global method for assertion logging
        /// </summary>
        /// <param name="condition"></param>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Assert(bool condition, string category, Exception exception)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            if (condition)
                return;

            // The exception's Message becomes the caption. This is read only when the assertion
            // fails and a target exists, so a null exception throws only in that case.
            WriteMessage(TraceEventType.Error, 1, exception, null, category, exception.Message, null);
        }

        /// <summary>
        /// Global method for assertion logging
        /// </summary>
        /// <param name="condition"></param>
        /// <param name="category"></param>
        /// <param name="exception"></param>
        /// <param name="message"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Assert(bool condition, string category, Exception exception, string message)
        {
            // this optimization lowers the number of calls to the less productive loggers
            if (!s_HasLogger)
                return;

            if (condition)
                return;

            // Here the caller's message is the caption and the exception is passed unchanged, both
            // at Error severity.
            WriteMessage(TraceEventType.Error, 1, exception, null, category, message, null);
        }

        /// <summary>
        /// Routes the logging call to multiple logging targets
        /// </summary>
        /// <param name="name">counter name</param>
        /// <param name="instanceName">optional instance name</param>
        /// <param name="delta">optional increment</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static void WriteCounter(string name, string instanceName, int delta)
        {
        }

        /// <summary>
        /// Routes the logging call to multiple logging targets
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static void WriteMessage(TraceEventType severity, int skipFrames, Exception exception, string detailsXml, string category, string caption, string description)
        {
            // fast path: a single logger needs no lock
            ILog sole = SoleLogger;

            // SoleLogger is read once into a local so the null check and the call use the same
            // reference even if Add or Remove swaps the field on another thread meanwhile. Without
            // the copy a concurrent Remove could null the field between the test and the call.
            if (null != sole)
            {
                // Every exception a target throws is swallowed, so a failing target never reaches
                // the engine code that logged. skipFrames is raised by one because this method
                // adds a frame between the public entry point and the target.
                try { sole.WriteMessage(severity, skipFrames + 1, exception, detailsXml, category, caption, description); }
                catch (Exception) { }
            }
            else if (s_HasLogger)
            {
                List<ILog> listeners;

                // if we have at least one logger, lock the collection and prepare a copy for browsing it
                lock (Lock) { listeners = new List<ILog>(Loggers); }

                // A target that throws does not stop the later targets in the copy from receiving
                // the message.
                foreach (ILog listener in listeners)
                {
                    try { listener.WriteMessage(severity, skipFrames + 1, exception, detailsXml, category, caption, description); }
                    catch (Exception) { }
                }
            }
        }
    }
}
