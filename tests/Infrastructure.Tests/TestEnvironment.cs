using System;
using System.IO;

namespace Infrastructure.Tests
{
    /// <summary>
    /// Process-wide settings the tests need before the first use of the logger: Mono writes the
    /// Windows event log into a local folder (MONO_EVENTLOG_TYPE=local:folder), and AsyncLogger
    /// reads log4netConf.xml from the working folder.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "InfrastructureTests-eventlog");

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
            {
                if (Directory.Exists(EventLogFolder))
                {
                    Directory.Delete(EventLogFolder, true);
                }
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
            }
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
        }

        public static void Init()
        {
        }

        public static string NewTempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "InfrastructureTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }
    }
}
