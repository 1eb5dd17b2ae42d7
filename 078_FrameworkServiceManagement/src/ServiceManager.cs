/*
 * Queries and starts Windows services by name. The two status queries each open a fresh
 * ServiceController, read its status once, and turn the expected failures into a Trace log plus a
 * neutral result (null or false) instead of an exception. Starting is handed to an external admin
 * tool process: the service name and wait time go in as command-line arguments, the caller blocks
 * until the tool exits, and its exit code becomes the result. Launch failures map to specific
 * ServiceStarterStatus values. Installing performs no work. The only shared state is the tool's
 * file name.
 */
using Melrovex.Common;
using System;
using System.Diagnostics;
using System.ServiceProcess;

namespace Framework.ServiceManagement
{
    public static class ServiceManager
    {
        /// <summary>
        /// No directory is given, so the tool has to be found by file name alone when the process
        /// is started.
        /// </summary>
        private static string adminToolFileName = "Framework.ServiceManagement.AdminTool.exe";

        public static ServiceControllerStatus? GetServiceStatus(string serviceName)
        {
            // Stays null when any caught exception occurs, for example InvalidOperationException
            // from reading Status for a name not installed on the machine.
            ServiceControllerStatus? status = null;

            try
            {
                ServiceController serviceController = new ServiceController(serviceName);
                status = serviceController.Status;

            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                Trace.WriteLine("GetServiceStatus Win32Exception:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }
            catch (System.InvalidOperationException ex)
            {
                Trace.WriteLine("GetServiceStatus InvalidOperationException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }
            catch (ArgumentException ex)
            {
                Trace.WriteLine("GetServiceStatus ArgumentException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }

            // Callers must treat null as "could not query", which is distinct from every real
            // status value.
            return status;

        }

        public static bool IsServiceRunning(string serviceName)
        {
            // Stays false both for a service that is not running and for any failed query, so
            // callers cannot tell the two apart.
            bool isRunning = false;

            try
            {
                ServiceController serviceController = new ServiceController(serviceName);

                // Only Running counts, so StartPending or ContinuePending also give false.
                if (serviceController.Status == ServiceControllerStatus.Running)
                {
                    isRunning = true;
                }

            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                Trace.WriteLine("IsServiceRunning Win32Exception:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }
            catch (System.InvalidOperationException ex)
            {
                Trace.WriteLine("IsServiceRunning InvalidOperationException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }
            catch (ArgumentException ex)
            {
                Trace.WriteLine("IsServiceRunning ArgumentException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }
            catch (NotImplementedException ex)
            {
                // Mono has no service control manager to ask.
                Trace.WriteLine("IsServiceRunning NotImplementedException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

            }

            return isRunning;
        }

        public static ServiceStarterStatus StartWinService(string serviceName, TimeSpan waitTimeTillRunning)
        {
            ServiceStarterStatus status = ServiceStarterStatus.Success;
            
            ProcessStartInfo processStartInfo = new ProcessStartInfo();
            processStartInfo.FileName = adminToolFileName;
            // Quotes are removed so the name cannot close the quoted /n= argument early, and
            // trailing backslashes are trimmed because a backslash before the closing quote would
            // escape it. For example, My"Svc\ becomes MySvc. A null name stays null and formats as
            // empty.
            string safeServiceName = serviceName == null ? null : serviceName.Replace("\"", String.Empty).TrimEnd('\\');
            // Convert.ToInt32 rounds to even, so 2.5 s gives /t=2 and 3.5 s gives /t=4. A span too
            // large for Int32 seconds throws OverflowException here, outside the try, so it
            // reaches the caller.
            processStartInfo.Arguments = String.Format("/s \"/n={0}\" /t={1}", safeServiceName, Convert.ToInt32(waitTimeTillRunning.TotalSeconds));

            try
            {
                Process process = System.Diagnostics.Process.Start(processStartInfo);
                // Waits with no timeout of its own, so any bound on the wait depends on the tool
                // honouring /t.
                process.WaitForExit();

                // The exit code is cast directly, so the tool's codes must match
                // ServiceStarterStatus values. Any other code yields an unnamed enum value.
                status = (ServiceStarterStatus)process.ExitCode;
            }
            catch (System.IO.FileNotFoundException)
            {
                Trace.WriteLine("StartWinService FileNotFoundException:", "Framework.ServiceManagement");

                status = ServiceStarterStatus.AdminToolNotFound;
            }
            catch (System.InvalidOperationException ex)
            {
                Trace.WriteLine("StartWinService InvalidOperationException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

                status = ServiceStarterStatus.AdminToolExecutionErrors;
            }
            catch (ArgumentNullException ex)
            {
                Trace.WriteLine("StartWinService ArgumentNullException:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

                status = ServiceStarterStatus.AdminToolInvalidArguments;

            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                Trace.WriteLine("StartWinService Win32Exception:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

                // Every Win32Exception maps to this status, whatever its native error code.
                status = ServiceStarterStatus.AdminToolInvalidCredentials;
            }

            catch (Exception ex)
            {
                Trace.WriteLine("StartWinService Exception:", "Framework.ServiceManagement");
                Trace.WriteLine(ex.ToString());

                // Any other exception becomes Unknown, so nothing thrown while launching or
                // waiting escapes this method.
                status = ServiceStarterStatus.Unknown;
            }

            return status;
            
        }

        public static ServiceInstallerStatus InstallWinService()
        {      
            // Performs no installation and returns NotInstalled on every call.
            return ServiceInstallerStatus.NotInstalled;
        }
    }
}
