using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Reflection;
using System.IO;
using System.EnterpriseServices;
using Microsoft.Win32;
using System.Security;

namespace COMPlusRegistrationUtil
{
    public class Program
    {
        public const string INSTALL_PARAM = "install";
        public const string UNINSTALL_PARAM = "uninstall";
        public const int ERROR_CODE_SUCCESS = 0;
        public const int ERROR_CODE_TIMEOUT_REACHED = 1;
        public const int ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT = 2;
        public const int ERROR_CODE_FAILURE = -1;
        public const int ERROR_CODE_INVALID_TIMEOUT_PARAM = -2;
        public const int ERROR_CODE_TARGET_FILE_DOES_NOT_EXIST = -3;
        public const int ERROR_CODE_INVALID_OPERATION_PARAM = -4;
        public const int TIMEOUT_PERIOD_SEC = 10; // Minimum allowed timeout period in seconds
        /// <summary>
        /// The default log sits beside the executable with the same base name, e.g.
        /// C:\Tools\Util.exe logs to C:\Tools\Util.log.
        /// </summary>
        private static readonly string DEFAULT_LOG_PATH = string.Format("{0}.log", System.IO.Path.Combine(
            System.IO.Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath),
            System.IO.Path.GetFileNameWithoutExtension(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath)));
        private enum Operation { INSTALL, UNINSTALL, UNKNOWN };

        public static int Main(string[] args)
        {
            // Three arguments are required: operation, file path and timeout in seconds. A fourth,
            // optional argument is the log file path; any other count prints usage and exits with
            // ERROR_CODE_FAILURE.
            if (args.Length != 3 && args.Length != 4)
            {
                PrintInfo();
                return ERROR_CODE_FAILURE;
            }

            // The log is set up before validation, so parameter errors below are also written to
            // the file.
            InitLog(args);

            string operationIdentifier = args[0];
            string path = args[1];
            string timeoutStr = args[2];
            int timeout;

            // Parse timeout
            if (!Int32.TryParse(timeoutStr, out timeout))
            {
                ProgramLog.Log(string.Format("Timeout is not an integer value: '{0}'.", timeoutStr));
                return ERROR_CODE_INVALID_TIMEOUT_PARAM;
            }
            // Zero and negative values fall under this check too.
            if (timeout < TIMEOUT_PERIOD_SEC)
            {
                ProgramLog.Log(string.Format("Timeout must not be less than {0}. Actual value: '{1}'.", TIMEOUT_PERIOD_SEC, timeoutStr));
                return ERROR_CODE_INVALID_TIMEOUT_PARAM;
            }

            // Check if file exists
            if (!File.Exists(path))
            {
                ProgramLog.Error(string.Format("File '{0}' does not exist.", path));
                return ERROR_CODE_TARGET_FILE_DOES_NOT_EXIST;
            }

            int ret = ERROR_CODE_SUCCESS;

            Operation op = IdentifyOperation(operationIdentifier);
            switch (op)
            {
                case Operation.INSTALL:
                    ret = InstallExt(path, timeout);
                    break;
                case Operation.UNINSTALL:
                    ret = UninstallExt(path, timeout);
                    break;
                default:
                    // args[0] is logged as given, before case-insensitive matching.
                    ProgramLog.Error(string.Format("Operation '{0}' is unknown.", args[0]));
                    ret = ERROR_CODE_INVALID_OPERATION_PARAM;
                    break;
            }

            ProgramLog.Log(string.Format("Application closed. Status code: '{0}'.", ret));
            return ret;
        }

        /// <summary>
        /// Registration strategy: RegistrationHelper first, and on any non-success result (failure
        /// or timeout) RegAsm followed by RegSvcs. Each attempt gets the full timeout, so the worst
        /// case is three times the timeout.
        /// </summary>
        private static int InstallExt(string path, int timeout)
        {
            int ret = ERROR_CODE_FAILURE;

            ProgramLog.Log("Attempting to install using System.EnterpriseServices.RegistrationHelper class...");
            ret = InstallWithTimeoutUsingRegistrationHelper(path, timeout);
            if (ret == ERROR_CODE_SUCCESS)
                return ret;

            ProgramLog.Log("Attempting to install using RegAsm...");
            // The RegAsm result is discarded; only the RegSvcs result below decides the outcome,
            // so a RegAsm failure or timeout does not stop the RegSvcs attempt.
            InstallWithTimeoutUsingRegAsm(path, timeout);

            ProgramLog.Log("Attempting to install using RegSvcs...");
            ret = InstallWithTimeoutUsingRegSvcs(path, timeout);

            return ret;
        }

        /// <summary>
        /// Same fallback order as InstallExt, in reverse direction: RegistrationHelper, then RegAsm
        /// and RegSvcs on any non-success result.
        /// </summary>
        private static int UninstallExt(string path, int timeout)
        {
            int ret = ERROR_CODE_FAILURE;

            ProgramLog.Log("Attempting to uninstall using System.EnterpriseServices.RegistrationHelper class...");
            ret = UninstallWithTimeoutUsingRegistrationHelper(path, timeout);
            if (ret == ERROR_CODE_SUCCESS)
                return ret;

            ProgramLog.Log("Attempting to uninstall using RegAsm...");
            // The RegAsm result is discarded; only the RegSvcs result below decides the outcome of
            // the uninstall.
            UninstallWithTimeoutUsingRegAsm(path, timeout);

            ProgramLog.Log("Attempting to uninstall using RegSvcs...");
            ret = UninstallWithTimeoutUsingRegSvcs(path, timeout);

            return ret;
        }

        private static int InstallWithTimeoutUsingRegistrationHelper(string path, int timeout)
        {
            // Starts as failure, so a worker that ends without assigning it reports failure.
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { InstallUsingRegistrationHelper(path, out operationRes); }, timeout);
            // ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT only means the worker finished in time; the
            // worker's own result in operationRes is what gets returned. On timeout, operationRes
            // is ignored and ERROR_CODE_TIMEOUT_REACHED is returned instead.
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        /// <summary>
        /// Runs on the worker thread. Every exception is caught and mapped to outOperRes, so
        /// nothing escapes the thread; an abort after a timeout is also caught here, but the caller
        /// ignores that result.
        /// </summary>
        private static void InstallUsingRegistrationHelper(string path, out int outOperRes)
        {
            try
            {
                ProgramLog.Log(string.Format("Installing file '{0}'.", path));

                // Note: RegistrationHelper.Install method tends to hang when target assembly cannot be loaded by the CLR (when the file does not exist for instance).
                // How to reproduce: use RegistrationHelper.Install to install a non-existing file
                // Expected result: method returns false or throws exception such as System.IO.FileNotFoundException
                // Actual result: method hangs
                // Solution: prior to executing the method check manually if the target file exists
                // Unfortunately, hanging problem still occurs with unusual use of application ("install" operation with unusual parameters such as "install C:\MyAssembly.dll")
                // Although this should never happen in production environment, it could cause problems during debugging
                // Fortunately the program hangs only when MyAssembly.dll is not loadable (e.g. C:\MyAssembly.dll does not exist)

                String appName = null, typeLibName = null;
                RegistrationHelper rh = new RegistrationHelper();
                // With CreateTargetApplication and null names, the application and type library
                // names are chosen during registration and returned through the ref arguments.
                rh.InstallAssembly(path, ref appName, ref typeLibName, InstallationFlags.CreateTargetApplication);

                ProgramLog.Log(string.Format("Installation successfull. Application name: {0}, type library name: {1}.", appName, typeLibName));
                outOperRes = ERROR_CODE_SUCCESS;
            }
            catch (Exception e)
            {
                ProgramLog.Error(string.Format("Exception occured when installing file '{0}'. Exception: {1}", path, e.Message));
                outOperRes = ERROR_CODE_FAILURE;
            }
        }

        private static int UninstallWithTimeoutUsingRegistrationHelper(string assemblyPath, int timeout)
        {
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { UninstallUsingRegistrationHelper(assemblyPath, out operationRes); }, timeout);
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        private static void UninstallUsingRegistrationHelper(string path, out int outOperRes)
        {
            try
            {
                ProgramLog.Log(string.Format("Uninstalling file '{0}'.", path));

                RegistrationHelper rh = new RegistrationHelper();
                rh.UninstallAssembly(path, null);

                ProgramLog.Log(string.Format("Uninstallation successfull."));
                outOperRes = ERROR_CODE_SUCCESS;
            }
            catch (Exception e)
            {
                ProgramLog.Error(string.Format("Exception occured when uninstalling file '{0}'.  Exception: {1}", path, e.Message));
                outOperRes = ERROR_CODE_FAILURE;
            }
        }

        private static int InstallWithTimeoutUsingRegAsm(string path, int timeout)
        {
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { InstallUsingRegAsm(path, out operationRes); }, timeout);
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        private static void InstallUsingRegAsm(string assemblyPath, out int outOperRes)
        {
            // Example: "<LocalPathToFileWithVsVariables>/RegAsm.exe" "LocalPathToXYZAddIn.AddIn.dll" /codebase
            ProgramLog.Log(string.Format("Installing file '{0}'.", assemblyPath));

            string toolPath = RegUtils.MakeRegAsmV4x86Path();
            // /codebase records the file path in the registration, so the assembly is found at its
            // current location.
            string CmdArgs = string.Format("\"{0}\" /codebase", assemblyPath);

            outOperRes = ExecuteCmdLineTool(toolPath, CmdArgs);
        }

        private static int UninstallWithTimeoutUsingRegAsm(string path, int timeout)
        {
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { UninstallUsingRegAsm(path, out operationRes); }, timeout);
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        private static void UninstallUsingRegAsm(string assemblyPath, out int outOperRes)
        {
            // Example: "<LocalPathToFileWithVsVariables>/RegAsm.exe" /unregister "LocalPathToXYZAddIn.AddIn.dll"
            ProgramLog.Log(string.Format("Uninstalling file '{0}'.", assemblyPath));

            string toolPath = RegUtils.MakeRegAsmV4x86Path();
            string CmdArgs = string.Format("/unregister \"{0}\"", assemblyPath);

            outOperRes = ExecuteCmdLineTool(toolPath, CmdArgs);
        }

        private static int InstallWithTimeoutUsingRegSvcs(string path, int timeout)
        {
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { InstallUsingRegSvcs(path, out operationRes); }, timeout);
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        private static void InstallUsingRegSvcs(string assemblyPath, out int outOperRes)
        {
            // Example: "<LocalPathToFileWithVsVariables>/RegSvcs.exe" "LocalPathToXYZAddIn.AddIn.dll"
            ProgramLog.Log(string.Format("Installing file '{0}'.", assemblyPath));

            string toolPath = RegUtils.MakeRegSvcsV4x86Path();
            string CmdArgs = string.Format("\"{0}\"", assemblyPath);

            outOperRes = ExecuteCmdLineTool(toolPath, CmdArgs);
        }

        private static int UninstallWithTimeoutUsingRegSvcs(string path, int timeout)
        {
            int operationRes = ERROR_CODE_FAILURE; /// Receives the value that would be returned by the main thread.

            // The main thread to run an operation
            int ret = ThreadStartWithTimeout(delegate() { UninstallUsingRegSvcs(path, out operationRes); }, timeout);
            if (ret == ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT)
                return operationRes;
            else
                return ret;
        }

        private static void UninstallUsingRegSvcs(string assemblyPath, out int outOperRes)
        {
            // Example: "<LocalPathToFileWithVsVariables>/RegSvcs.exe" /u "LocalPathToXYZAddIn.AddIn.dll"
            ProgramLog.Log(string.Format("Uninstalling file '{0}'.", assemblyPath));

            string toolPath = RegUtils.MakeRegSvcsV4x86Path();
            string CmdArgs = string.Format("/u \"{0}\"", assemblyPath);

            outOperRes = ExecuteCmdLineTool(toolPath, CmdArgs);
        }

        private static Operation IdentifyOperation(string str)
        {
            Operation op = Operation.UNKNOWN;

            // Matching ignores case, so "INSTALL" and "Install" are both accepted.
            if (String.Compare(str, INSTALL_PARAM, StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                op = Operation.INSTALL;
            }
            else if (String.Compare(str, UNINSTALL_PARAM, StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                op = Operation.UNINSTALL;
            }

            return op;
        }

        /// <summary>
        /// NOTE: 
        ///   A not-null toolPath must be passed to this method.
        ///   A not-null args must be passed to this method.
        /// </summary>
        private static int ExecuteCmdLineTool(string strToolPath, string args)
        {
            try
            {
                int ret = ProcessStartAndWait(strToolPath, args);
                // Any non-zero exit code of the tool collapses to ERROR_CODE_FAILURE; the exact
                // code is only logged.
                if (ret == 0)
                {
                    ProgramLog.Log("Command executed successfully.");
                    return ERROR_CODE_SUCCESS;
                }
                else
                {
                    ProgramLog.Error("Command execution failed.");
                    return ERROR_CODE_FAILURE;
                }
            }
            catch (Exception e)
            {
                ProgramLog.Error(string.Format("Exception occured when executing a command. Exception message: '{0}'.", e.Message));
                return ERROR_CODE_FAILURE;
            }
        }

        private static int ThreadStartWithTimeout(ThreadStart delegateFun, int timeout)
        {
            Thread workerThread = new Thread(delegateFun);
            workerThread.Start();

            // Join takes milliseconds, so a timeout of 10 seconds waits up to 10000 ms. Main
            // rejects values below 10, but a very large value overflows the multiplication:
            // 2147484 seconds times 1000 exceeds Int32.MaxValue and wraps around.
            if (workerThread.Join(timeout * 1000) == false)
            {
                // if timeout reached, abort execution
                ProgramLog.Log("Timeout passed. Aborting thread...");
                workerThread.Abort();
                ProgramLog.Log("Thread aborted.");
                return ERROR_CODE_TIMEOUT_REACHED;
            }

            return ERROR_CODE_THREAD_TERMINATED_NO_TIMEOUT;
        }

        private static int ProcessStartAndWait(string fileToExec, string args)
        {
            ProgramLog.Log(string.Format("About to execute command: '\"{0}\" {1}'", fileToExec, args));

            Process proc = new Process();

            proc.StartInfo.CreateNoWindow = true;
            proc.StartInfo.FileName = fileToExec;
            proc.StartInfo.Arguments = args;
            proc.StartInfo.UseShellExecute = false;
            proc.StartInfo.RedirectStandardOutput = true;
            proc.StartInfo.RedirectStandardError = true;

            // A null tool path from RegUtils, when the registry lookup fails, makes Start throw;
            // ExecuteCmdLineTool turns that into ERROR_CODE_FAILURE.
            proc.Start(); // NOTE :exception can be thrown here when incorrect file path is passed

            // Wait till process terminates
            proc.WaitForExit();

            ProgramLog.Log(string.Format("Command standard output [START]:\n{0}", proc.StandardOutput.ReadToEnd()));
            ProgramLog.Log("Command standard output [END].");
            ProgramLog.Log(string.Format("Command standard error [START]:\n{0}", proc.StandardError.ReadToEnd()));
            ProgramLog.Log(string.Format("Command standard error [END]."));

            ProgramLog.Log(string.Format("Command exit code: '{0}'.", proc.ExitCode));
            return proc.ExitCode;
        }

        private static void PrintInfo()
        {
            string info =
                string.Format("COM+ Registration Utillity.\n" +
                    "Usage:\n\n" +
                    "{0} install/uninstall dll_file_path timeout_in_sec [log_file_path]",
                    Path.GetFileName(Assembly.GetExecutingAssembly().CodeBase));
            Console.Out.WriteLine(info);
        }

        /// <summary>
        /// A fourth argument is tried first. If it cannot be opened, the default path is used; if
        /// both fail, logging goes to the console only.
        /// </summary>
        private static void InitLog(string[] args)
        {
            // Init using the provided log file path, if any
            if (args.Length == 4)
            {
                Console.Out.WriteLine(string.Format("Initializing program log in the specified path: '{0}'.", args[3]));
                if (ProgramLog.Init(args[3]))
                    return;
                Console.Out.WriteLine("Warning: Unable to initialize program log in the specified path.");
            }

            // Init using default log file path, if the path is not provided or path previously provided cannot be used
            Console.Out.WriteLine(string.Format("Initializing program log in the default path: '{0}'.", DEFAULT_LOG_PATH));
            if (!ProgramLog.Init(DEFAULT_LOG_PATH))
                Console.Out.WriteLine("Warning: Unable to initialize program log.");
        }
    } // class Program
} // namespace COMPlusRegistrationUtil
