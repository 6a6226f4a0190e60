using System;
using System.Collections.Generic;
using System.Diagnostics;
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
        // what an engine call site logs at each level: it tests the level flag first
        static void LogAtEachLevel()
        {
            if (Logging.LogNormal) Logging.Info("test", "normal", null);
            if (Logging.LogDetailed) Logging.Verbose("test", "detailed");
            if (Logging.LogDebug) Logging.Verbose("test", "debug", "details");
        }

        [Fact]
        public void TargetGetsMessagesAtAndAboveTheChosenLevel()
        {
            var target = new Target();
            Logging.LoggingLevel = LogLevel.Detailed;
            Logging.Add(target);
            try
            {
                LogAtEachLevel();
                Assert.Equal(new[] { "Information:normal", "Verbose:detailed" }, target.Messages);

                target.Messages.Clear();
                Logging.LoggingLevel = LogLevel.None;
                LogAtEachLevel();
                Assert.Empty(target.Messages);

                Logging.LoggingLevel = LogLevel.Debug;
                LogAtEachLevel();
                Assert.Equal(3, target.Messages.Count);
            }
            finally { Logging.Remove(target); Logging.LoggingLevel = LogLevel.Normal; }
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
