using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZenleZa.Tests
{
    /// <summary>
    /// Runs ZenleZa.Cmd.exe of the test's folder as its own process (under Mono where the tests
    /// run), the way it is started from the command line; gives its exit code and its output.
    /// </summary>
    static class Cmd
    {
        public static int Run(out string output, params string[] args)
        {
            string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZenleZa.Cmd.exe");
            bool mono = Type.GetType("Mono.Runtime") != null;
            ProcessStartInfo info = new ProcessStartInfo(mono ? "mono" : path);
            List<string> all = new List<string>();
            if (mono)
                all.Add(path);
            all.AddRange(args);
            info.Arguments = string.Join(" ", all.ConvertAll(a => "\"" + a + "\""));
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process process = Process.Start(info))
            {
                var error = process.StandardError.ReadToEndAsync();
                var text = process.StandardOutput.ReadToEndAsync();
                // A run that does not end within a minute is ended, so no test waits forever.
                if (!process.WaitForExit(60000))
                    process.Kill();
                process.WaitForExit();
                output = text.Result + error.Result;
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
            string path = Path.Combine(Path.GetTempPath(), "ZenleZaTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>
        /// What the program wrote to its log files in the folder's "log" (the console shows only
        /// warnings and errors once the log folder is set).
        /// </summary>
        public static string Log(string folder)
        {
            string text = "";
            foreach (string file in Directory.GetFiles(Path.Combine(folder, "log"), "*.log"))
                text += System.IO.File.ReadAllText(file);
            return text;
        }

        /// <summary>
        /// Writes a configuration file with Courier relays on Ethernet at 127.0.0.1, 127.0.0.2...
        /// (Relay1, Relay2...); extra is put inside each DeviceConfig element.
        /// </summary>
        public static string Config(string folder, string family = "Courier", string extra = "", int relays = 1)
        {
            string file = Path.Combine(folder, "config.xml");
            string devices = "";
            for (int i = 1; i <= relays; i++)
                devices +=
                "    <DeviceConfig>\n" +
                "      <DeviceName>Relay" + i + "</DeviceName>\n" +
                "      <DeviceFamily>" + family + "</DeviceFamily>\n" + extra +
                "      <Auth><Password>pw</Password><Username>Engineer</Username></Auth>\n" +
                "      <Conn xsi:type=\"EthernetConnection\"><Protocol>Courier</Protocol><PortType>Ethernet</PortType><EthernetAddress>127.0.0." + i + "</EthernetAddress></Conn>\n" +
                "    </DeviceConfig>\n";
            System.IO.File.WriteAllText(file,
                "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
                "<GlobalConfig xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\n" +
                "  <DeviceConfigs>\n" + devices +
                "  </DeviceConfigs>\n" +
                "  <LogFolderPath>" + Path.Combine(folder, "log") + "</LogFolderPath>\n" +
                "  <DataModelsFolderPath>" + folder + "</DataModelsFolderPath>\n" +
                "</GlobalConfig>\n");
            Directory.CreateDirectory(Path.Combine(folder, "log"));
            return file;
        }
    }
}
