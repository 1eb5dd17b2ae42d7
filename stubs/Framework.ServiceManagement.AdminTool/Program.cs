// Stand-in for Framework.ServiceManagement.AdminTool.exe, the tool that starts a Windows service through the service
// control manager and waits until it runs (078 ServiceManager.StartWinService runs it with /s "/n=<service>"
// /t=<seconds> and reads its exit code as a ServiceStarterStatus). There is no service control manager here: a service
// of the suite runs as its program with /console, started by the user. The stand-in starts nothing: it waits, up to
// the given time, for the service's program (the ImagePath Windows keeps under
// HKLM\SYSTEM\CurrentControlSet\Services\<service>) to be running, and answers Success (0) when it is, else
// AdminToolExecutionErrors (2); arguments it can't read give AdminToolInvalidArguments (3).
using System;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Win32;

namespace Framework.ServiceManagement.AdminTool
{
    class Program
    {
        static int Main(string[] args)
        {
            string name = args.Where(a => a.StartsWith("/n=")).Select(a => a.Substring(3)).FirstOrDefault();
            int seconds;
            if (!args.Contains("/s") || string.IsNullOrEmpty(name)
                || !int.TryParse(args.Where(a => a.StartsWith("/t=")).Select(a => a.Substring(3)).FirstOrDefault(), out seconds))
            {
                return 3;
            }

            string image = Registry.GetValue(@"HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" + name, "ImagePath", null) as string;
            if (string.IsNullOrEmpty(image))
            {
                return 2;
            }
            string program = Path.GetFileName(image.Trim().Trim('"').Replace('\\', '/'));

            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!IsRunning(program))
            {
                if (DateTime.Now >= end)
                {
                    return 2;
                }
                Thread.Sleep(500);
            }
            return 0;
        }

        /// <summary>
        /// Whether a running process has the program among the words of its command line.
        /// </summary>
        private static bool IsRunning(string program)
        {
            foreach (string process in Directory.GetDirectories("/proc"))
            {
                string[] words;
                try
                {
                    words = File.ReadAllText(Path.Combine(process, "cmdline")).Split('\0');
                }
                catch (Exception)
                {
                    continue;
                }
                if (words.Any(w => string.Equals(Path.GetFileName(w), program, StringComparison.OrdinalIgnoreCase)))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
