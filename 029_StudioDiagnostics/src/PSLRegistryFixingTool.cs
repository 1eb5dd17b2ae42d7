using System;
using System.Diagnostics;
using System.IO;

namespace Studio.Diagnostics
{
    public static class PSLRegistryFixingTool
    {
        private static string REGISTRY_FIXER_NAME = "RegistryFixer.exe";

        /// <summary>
        /// Executes RegistryFixer.exe script to fix PSL Editor COM server registration
        /// </summary>
        /// <param name="pathToRegistryFixer">Complete folder path to locate the tool</param>
        /// <returns>True if the tool exited with code 0</returns>
        public static bool Execute(string pathToRegistryFixer)
        {
            ProcessStartInfo oProcessStartInfo = new ProcessStartInfo();
            // The caller supplies the folder; the executable name is fixed.
            oProcessStartInfo.FileName = Path.Combine(pathToRegistryFixer, REGISTRY_FIXER_NAME);
            oProcessStartInfo.Arguments = "fix";
            oProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden;

            try
            {
                using (Process process = Process.Start(oProcessStartInfo)) // Static method
                {
                    // Wait time in milliseconds
                    uint maxWaitTime = 5000;
                    // Give the tool five seconds; if it is still running it is killed and given
                    // another five seconds to exit.
                    if (!process.WaitForExit((int)maxWaitTime))
                    {
                        process.Kill();
                        process.WaitForExit((int)maxWaitTime);
                    }
                    // If there is not any error returns true
                    if (process.ExitCode == 0) // Be carefull : Int is 0 (ExitCode is int)
                    {
                        return true;
                    }
                }
            }
            catch (Exception)
            {
            }
            // Reached on start failure, any exception or a non-zero exit code.
            return false;
        }
    }
}
