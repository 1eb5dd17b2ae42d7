using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Studio.Logger;
using Xunit;

namespace Infrastructure.Tests
{
    public class LoggerTests
    {
        public LoggerTests()
        {
            TestEnvironment.Init();
        }

        [Fact]
        public void EventLogger_WritesEntriesAndReadsThemBack()
        {
            string marker = Guid.NewGuid().ToString("N");
            EventLogger logger = EventLogger.Instance;
            logger.Open();
            Assert.True(logger.Initialized);

            logger.WriteInformation("info " + marker);
            logger.WriteWarning("warning " + marker);
            logger.WriteException("failed " + marker, new InvalidOperationException("outer " + marker, new ArgumentException("inner " + marker)));

            EventLogEntry[] entries = logger.Entries.Cast<EventLogEntry>().Where(e => e.Message.Contains(marker)).ToArray();
            Assert.Contains(entries, e => e.EntryType == EventLogEntryType.Information && e.Message == "info " + marker);
            Assert.Contains(entries, e => e.EntryType == EventLogEntryType.Warning && e.Message == "warning " + marker);
            // an exception is written with its inner exception as a second error entry
            Assert.Contains(entries, e => e.EntryType == EventLogEntryType.Error && e.Message.StartsWith("failed " + marker) && e.Message.Contains("outer " + marker));
            Assert.Contains(entries, e => e.EntryType == EventLogEntryType.Error && e.Message.StartsWith("Inner exception") && e.Message.Contains("inner " + marker));
            Assert.False(logger.ErrorAppeared);
        }

        [Fact]
        public void AsyncLogger_WritesSecurityEventToTheDevicesDailyEventFile()
        {
            string folder = TestEnvironment.NewTempFolder();
            AsyncLogger.Instance.PathToLogfile = folder;

            // CP56Time2a: 9.320 s, 38 min, 15 h, 15th, April, 2010
            string timestamp = new string(new char[] { (char)0x68, (char)0x24, (char)0x26, (char)0x0f, (char)0x8f, (char)0x04, (char)0x0a });
            AsyncLogger.Instance.Log(new SecurityEvent
            {
                ModelType = "P543 ",
                SerialNumber = " 123456",
                ModelNumber = "P543311A6M0430J",
                Text = "Password entered",
                Timestamp = timestamp,
                Value = "1",
                ValueType = 0x10,
                Row = 1,
                Column = 2
            });

            string file = Path.Combine(folder, "S1-Studio", "P543-123456", "P543-123456-2010-04-15-S1S.evt");
            for (int i = 0; i < 100 && !File.Exists(file); i++)
            {
                Thread.Sleep(100);
            }
            // stops the logger's dispatcher thread once the queue is written
            AsyncLogger.Instance.Dispose();
            Thread.Sleep(300);
            Assert.True(File.Exists(file), file);
            byte[] content = File.ReadAllBytes(file);
            Directory.Delete(folder, true);
            string header = "APP: Courier\r\nTYPE: EventList\r\nFORMAT: 1.0\r\nNEXTEXTENDED: 000000\r\n\r\ndescription\r\n";
            Assert.Equal(header, System.Text.Encoding.ASCII.GetString(content, 0, header.Length));
            Assert.Equal(0x1A, content[header.Length]);
            // The event record itself follows only where Framework.SecureFile.dll (native, not in
            // the code base) unlocks the file: Mono cannot marshal its AnsiBStr argument.
        }
    }
}
