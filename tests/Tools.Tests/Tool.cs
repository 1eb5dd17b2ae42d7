using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Tools.Tests
{
    /// <summary>
    /// Runs a program of the test's folder as its own process (under Mono where the tests run),
    /// the way it is started from the command line.
    /// </summary>
    static class Tool
    {
        public static int Run(string exe, string[] args, out string output, IDictionary<string, string> environment = null)
        {
            string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe);
            bool mono = Type.GetType("Mono.Runtime") != null;
            ProcessStartInfo info = new ProcessStartInfo(mono ? "mono" : path);
            List<string> all = new List<string>();
            if (mono)
                all.Add(path);
            all.AddRange(args);
            info.Arguments = string.Join(" ", all.ConvertAll(a => "\"" + a + "\""));
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (environment != null)
                foreach (KeyValuePair<string, string> pair in environment)
                    info.EnvironmentVariables[pair.Key] = pair.Value;
            using (Process process = Process.Start(info))
            {
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return process.ExitCode;
            }
        }

        /// <summary>
        /// The exit code as the process reports it: outside Windows only its low byte is kept.
        /// </summary>
        public static int Code(int code)
        {
            return Environment.OSVersion.Platform == PlatformID.Unix ? code & 0xFF : code;
        }

        public static string NewFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "ToolsTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }
    }
}
