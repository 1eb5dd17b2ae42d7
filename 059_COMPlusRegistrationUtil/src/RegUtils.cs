/*
 * Locates the .NET Framework 4 registration tools by reading the install directory from an HKLM
 * registry value and appending the tool's file name. Each Make...Path call reads the registry
 * again. When the key or the value is missing, or the value is not a string, the call logs an
 * error and returns null, so callers must handle a null path.
 */
using System;
using System.Linq;
using Microsoft.Win32;
using System.IO;
using System.Security;

namespace COMPlusRegistrationUtil
{
    public static class RegUtils
    {
        /// <summary>
        /// Reads NET Framework 4.x client installation directory from Windows Register
        /// </summary>
        /// <returns>
        /// .NET framework 4.x client installation directory (as specified in Windows Registry) on success, null in case of an error
        /// </returns>
        public static string ReadNetFrameworkV4x86ClientInstallPath()
        {
            string keyName = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client";
            string valueName = "InstallPath";

            try
            {
                // OpenSubKey gives null rather than throwing when the key is absent, and the using
                // block disposes the key on every return path.
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(keyName))
                {
                    // Check if key was opened
                    if (key == null)
                    {
                        ProgramLog.Error(string.Format("Unable to determine value of entry '{0}'. Parent Windows Registry key '{1}' is missing in HKLM.", valueName, keyName));
                        return null;
                    }

                    // Check if value exists
                    object val = key.GetValue(valueName);
                    if (val == null)
                    {
                        ProgramLog.Error(string.Format("Unable to determine value of entry '{0}'. The entry is missing in Windows Registry HKLM key '{1}'.", valueName, keyName));
                        return null;
                    }
                    // A value of another registry type, such as a DWORD, makes this cast yield
                    // null, which is why a wrong type is reported separately from a missing value.
                    string netFrameworkPath = val as string;

                    // Check if value has proper type
                    if (netFrameworkPath == null)
                    {
                        ProgramLog.Error(string.Format("Unable to determine value of entry '{0}'. The object retrieved from Windows Registry cannot be cast to string. Object's ToString() output: '{1}'.", valueName, val.ToString()));
                        return null;
                    }

                    return netFrameworkPath;
                }
            }
            catch (SecurityException e)
            {
                // Only a SecurityException is handled here; other exceptions from registry access
                // propagate to the caller.
                ProgramLog.Error(string.Format("Unable to determine value of entry '{0}' in HKLM key '{1}'. Unable to access due to security reasons. Exception message: '{2}'.", valueName, keyName, e.Message));
            }

            // This line is reached only after a SecurityException, because every path inside the
            // using block returns.
            return null;
        }

        public static string MakeRegAsmV4x86Path()
        {
            string netFrameworkPath = ReadNetFrameworkV4x86ClientInstallPath();
            // An empty install path is rejected just like a missing one.
            if (string.IsNullOrEmpty(netFrameworkPath))
            {
                ProgramLog.Error("Unable to determine RegAsm path. NET Framework 4 Client installation path is not available.");
                return null;
            }
            // Path.Combine adds a separator only when needed, so both "C:\X\" and "C:\X" give
            // "C:\X\RegAsm.exe".
            return Path.Combine(netFrameworkPath, "RegAsm.exe");
        }

        public static string MakeRegSvcsV4x86Path()
        {
            string netFrameworkPath = ReadNetFrameworkV4x86ClientInstallPath();
            if (string.IsNullOrEmpty(netFrameworkPath))
            {
                ProgramLog.Error("Unable to determine RegSvcs path. NET Framework 4 Client installation path is not available.");
                return null;
            }
            return Path.Combine(netFrameworkPath, "RegSvcs.exe");
        }
    }
}
