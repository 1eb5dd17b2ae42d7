using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Melrovex.AE2RConfig.Toolbox
{
    //http://blogs.msdn.com/debuggingtoolbox/archive/2008/04/02/why-getlasterror-isn-t-the-best-way-to-get-the-reason-why-a-pinvoke-call-fails.aspx
    internal class NativeMethods
    {
        /// <summary>
        /// Used as hwnd for PostMessage, it posts to all top-level windows.
        /// </summary>
        internal const int HWND_BROADCAST = 0xffff;
        /// <summary>
        /// Registered once at type initialization. The same string gives the same message id in
        /// every process, so running instances can signal each other through a broadcast.
        /// </summary>
        internal static readonly int WMSHOWME = RegisterWindowMessage("WM_SHOWME");

        #region Used in single instance solution

        /// <summary>
        /// Broadcasts a window message to top-level windows in the Windows Service & process.
        /// </summary>
        /// <see cref="https://docs.microsoft.com/fr-fr/windows/win32/api/winuser/nf-winuser-postmessagew"/>
        /// <returns>
        /// If the function succeeds, the return value is nonzero.
        /// 
        /// If the function fails, the return value is zero. To get extended error information, 
        /// call Marshal.GetLastWin32Error().
        /// </returns>
        [DllImport("user32", EntryPoint = "PostMessage")]
        internal static extern bool PostMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        /// <summary>
        /// Define a new Windows message that is guaranteed to be unique throughout the Windows service instance.
        /// 
        /// If you send this message, all your windows programs (and only your windows programs) will activate.
        /// </summary>
        /// <param name="message">text of the broadcast message.</param>
        /// <returns></returns>
        [DllImport("user32", EntryPoint = "RegisterWindowMessage")]
        internal static extern int RegisterWindowMessage([MarshalAs(UnmanagedType.LPStr)] string message);

        #endregion

        /// <summary>
        /// result is an output buffer, and its Capacity must be set before the call. The native
        /// side writes into that fixed-size buffer.
        /// </summary>
        [DllImport("AE2RTools.dll", EntryPoint = "encrypt")]
        internal static extern int Encrypt(string text, StringBuilder result);

        [DllImport("AE2RTools.dll", EntryPoint = "TestConnectionExt")]
        internal static extern int TestConn(string path, string keyAExxx);

        /// <summary>
        /// A null key deletes the whole section, and a null string deletes the key. Returns zero on
        /// failure.
        /// </summary>
        [DllImport("kernel32.dll")]
        internal static extern int WritePrivateProfileString(string lpApplicationName, string lpKeyName, string lpString,
                                                           string lpFileName);

        /// <summary>
        /// Holds only static declarations, so no instances are created.
        /// </summary>
        private NativeMethods()
        {
        }
    }
}
