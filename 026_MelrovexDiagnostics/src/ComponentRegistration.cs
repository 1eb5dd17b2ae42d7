/*
 * Registers or unregisters a COM server by starting an external process and blocking until it
 * ends. An executable registers itself with /regserver or /unregserver. Any other file is passed
 * to regsvr32 with /s, plus /u when unregistering. All callable members are static.
 */
using System;
using System.Diagnostics;
using System.Security;
using System.Security.Permissions;

namespace Melrovex.Diagnostics
{
    public sealed class ComponentRegistration
    {
        /// <summary>
        /// Private, so the class cannot be instantiated.
        /// </summary>
        ComponentRegistration() { }

        private static void CallRegistrationProcess(String fileName,
            String selfRegSwitches, String regSvrSwitches)
        {
            Process proc = null;
            try
            {
                string processName = String.Empty;
                string processParameters = String.Empty;

                // The suffix test is case-sensitive, so a name ending in .EXE is handed to
                // regsvr32.
                if (fileName.EndsWith(".exe")) // is self-registering exe
                {
                    processName = fileName;
                    processParameters = selfRegSwitches;
                }
                else // is a .ocx or .dll
                {
                    processName = "regsvr32";
                    // Quotes are stripped from the name before it is wrapped in quotes, giving for
                    // example /s "C:\x y.dll".
                    processParameters = String.Format("{0} \"{1}\"", regSvrSwitches, fileName.Replace("\"", String.Empty));
                }

                proc = Process.Start(processName, processParameters);
                proc.WaitForExit();
            }
            catch(Exception ex)
            {
                // Any failure, including one from Start or WaitForExit, is rethrown as a plain
                // Exception that carries only the original message.
                throw new Exception("Registration failed: " + ex.Message);
            }
            finally
            {
                // Releases the process handle whether or not the call succeeded.
                if (proc != null)
                {
                    proc.Close();
                    proc = null;
                }
            }
        }

        public static void Unregister(String fileName)
        {
            CallRegistrationProcess(fileName, "/unregserver", "/u /s");
        }

        public static void Register(String fileName)
        {
            CallRegistrationProcess(fileName, "/regserver", "/s");
        }
    }

}
