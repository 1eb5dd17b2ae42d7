using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace Melrovex.Win32.Interop
{
    /// <summary>
    /// Helpers for kernel32 functions the program calls.
    /// </summary>
    public static class Kernel32
    {
        /// <summary>
        /// Closes an open object handle.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool CloseHandle(IntPtr hObject);

        /// <summary>
        /// Writes a key of a section into an initialization (.ini) file, done in managed code.
        /// A null value removes the key, a null key removes the whole section.
        /// </summary>
        public static bool WritePrivateProfileString(string lpAppName, string lpKeyName, string lpString, string lpFileName)
        {
            List<string> lines = File.Exists(lpFileName) ? new List<string>(File.ReadAllLines(lpFileName)) : new List<string>();
            string header = "[" + lpAppName + "]";
            int start = lines.FindIndex(l => string.Equals(l.Trim(), header, StringComparison.OrdinalIgnoreCase));
            if (start < 0)
            {
                if (lpKeyName == null || lpString == null)
                {
                    return true;
                }
                lines.Add(header);
                lines.Add(lpKeyName + "=" + lpString);
                File.WriteAllLines(lpFileName, lines.ToArray());
                return true;
            }

            int end = start + 1;
            while (end < lines.Count && !lines[end].TrimStart().StartsWith("["))
            {
                end++;
            }

            if (lpKeyName == null)
            {
                lines.RemoveRange(start, end - start);
            }
            else
            {
                int key = lines.FindIndex(start + 1, end - start - 1, l => l.Contains("=") &&
                    string.Equals(l.Substring(0, l.IndexOf('=')).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase));
                if (key < 0 && lpString != null)
                {
                    lines.Insert(end, lpKeyName + "=" + lpString);
                }
                else if (key >= 0 && lpString != null)
                {
                    lines[key] = lpKeyName + "=" + lpString;
                }
                else if (key >= 0)
                {
                    lines.RemoveAt(key);
                }
            }
            File.WriteAllLines(lpFileName, lines.ToArray());
            return true;
        }
    }
}
