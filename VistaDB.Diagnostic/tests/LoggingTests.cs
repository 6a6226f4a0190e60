using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using Xunit;

namespace VistaDBDiagnostic.Tests
{
    class Target : ILog
    {
        public readonly List<string> Messages = new List<string>();
        public void WriteMessage(TraceEventType severity, int skipFrames, Exception exception, string detailsXml, string category, string caption, string description)
        {
            Messages.Add(severity + ":" + caption);
        }
    }

    // Logging is static: these tests share its state, so they run one after the other
    [Collection("Logging")]
    public class LoggingTests
    {
        // engine work: open a database and close it
        static void OpenAndClose(IVistaDBDDA dda, string path)
        {
            dda.OpenDatabase(path, VistaDBDatabaseOpenMode.NonexclusiveReadWrite, null).Close();
        }

        [Fact]
        public void TargetGetsTheEngineMessagesOnlyAtALevelThatLetsThemThrough()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".vdb5");
            var dda = VistaDBEngine.Connections.OpenDDA();
            dda.CreateDatabase(path, false, null, 0, 0, false).Close();
            var target = new Target();
            Logging.Add(target);
            try
            {
                Logging.LoggingLevel = LogLevel.None;
                OpenAndClose(dda, path);
                Assert.Empty(target.Messages);

                Logging.LoggingLevel = LogLevel.Normal;
                OpenAndClose(dda, path);
                Assert.Equal(new[] { "Information:Open database", "Information:Close database" }, target.Messages);
            }
            finally { Logging.Remove(target); Logging.LoggingLevel = LogLevel.Normal; File.Delete(path); }
        }

        [Fact]
        public void TargetAddedTwiceGetsEachMessageOnce()
        {
            var first = new Target();
            var second = new Target();
            Logging.Add(first);
            Logging.Add(first);
            Logging.Error("test", "one");
            Assert.Equal(new[] { "Error:one" }, first.Messages);

            // with two targets the message goes through the list instead of the sole logger
            Logging.Add(second);
            Logging.Error("test", "two");
            Assert.Equal(new[] { "Error:one", "Error:two" }, first.Messages);
            Assert.Equal(new[] { "Error:two" }, second.Messages);

            Assert.True(Logging.Remove(first));
            Assert.True(Logging.Remove(second));
            Logging.Error("test", "three");
            Assert.Equal(2, first.Messages.Count);
        }

        [Fact]
        public void RemoveOfUnknownTargetIsFalseAndNoTargetTurnsTheFlagsOff()
        {
            var target = new Target();
            Assert.False(Logging.Remove(new Target()));

            Logging.LoggingLevel = LogLevel.Debug;
            Logging.Add(target);
            Assert.True(Logging.LogNormal && Logging.LogDetailed && Logging.LogDebug);
            Logging.Remove(target);
            Assert.False(Logging.LogNormal || Logging.LogDetailed || Logging.LogDebug);
            Logging.LoggingLevel = LogLevel.Normal;
        }
    }
}
