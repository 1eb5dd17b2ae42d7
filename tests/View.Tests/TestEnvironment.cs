using System;
using System.IO;
using Studio.Infrastructure;

namespace View.Tests
{
    /// <summary>
    /// Process-wide settings the tests need: Mono writes the Windows event log into a local folder
    /// (MONO_EVENTLOG_TYPE=local:folder) before the logger is first used, and the shell services
    /// the modules and presenters get injected are registered once.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "ViewTests-eventlog-" + Guid.NewGuid().ToString("N"));
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            ServicesManager.RegisterService(typeof(IApplicationController), new ApplicationController());
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), Sites);
        }

        public static void Init()
        {
        }

        public static string NewTempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "ViewTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }
    }
}
