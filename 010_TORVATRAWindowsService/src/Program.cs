/*
 * Entry point that runs WinService either under the Service Control Manager or, when the first
 * argument is /console, as a console process. In console mode it calls the same start and stop
 * logic through public wrappers and waits for Enter between them.
 */
namespace TORVATRA.WindowsService
{
    using TORVATRA.Driver.Common;
    using TORVATRA.WindowsService.Properties;
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.ServiceProcess;

    /// <summary>
    /// Program class to start service - static main method
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// Main entry for service
        /// </summary>
        private static void Main()
        {
            Trace.WriteLine("Starting service", "TORVATRAService");

            string[] args = Environment.GetCommandLineArgs();
            // GetCommandLineArgs puts the executable path at index 0, so args[1] is the first user
            // argument. The comparison ignores case, so "/CONSOLE" also matches.
            bool isConsole = args.Length > 1 && args[1].Equals("/console", StringComparison.CurrentCultureIgnoreCase);

            // A process started by the Service Control Manager has the system directory as its
            // current directory. Resetting it to the executable's folder makes relative paths
            // resolve next to the binaries.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;

            if (isConsole)
            {
                Trace.WriteLine("Service starting as console application", "TORVATRAService");

                if (isConsole)
                {
                    Console.WriteLine("SEDMMWinService is started as console application because of /console parameter. To run as service remove /console parameter");
                }

                WinService service = new WinService();

                // This blocks until OnStart returns, which includes waiting for the local index
                // read.
                service.CallOnStart(null);

                Console.WriteLine("Press Enter to close");
                Console.ReadLine();
                service.CallOnStop();
            }
            else
            {
                try
                {
                    Trace.WriteLine("Adding WinService to array ServiceBase[] ServicesToRun", "TORVATRAService");
                    ServiceBase[] servicesToRun = new ServiceBase[] { new WinService() };
                    Trace.WriteLine("Adding WinService to array ServiceBase[] ServicesToRun", "TORVATRAService");
                    // This blocks until the service stops, and it only works when the Service
                    // Control Manager launched the process.
                    ServiceBase.Run(servicesToRun);
                }
                catch (ArgumentException)
                {
                    Trace.WriteLine("ServiceBase.ServicesToRun array is null or empty", "TORVATRAService");
                }
                catch (Exception ex)
                {
                    Trace.WriteLine("ServiceBase.Run(ServicesToRun) threw an exception:", "TORVATRAService");
                    Trace.WriteLine(ex.ToString(), "TORVATRAService");
                }
            }
        }
    }
}
