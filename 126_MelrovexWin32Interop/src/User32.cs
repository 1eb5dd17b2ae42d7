using System;
using System.Media;
using System.Runtime.InteropServices;

namespace Melrovex.Win32.Interop
{
    /// <summary>
    /// Helpers for user32 functions the program calls.
    /// </summary>
    public static class User32
    {
        /// <summary>
        /// Brings the thread that created the window into the foreground and activates the window.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// Retrieves information about the window (e.g. GWL_STYLE).
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        public static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        /// <summary>
        /// Changes an attribute of the window (e.g. GWL_STYLE).
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        public static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        /// <summary>
        /// Plays the system sound of a message box type (MB_ICON* value), done in managed code.
        /// </summary>
        public static bool MessageBeep(uint uType)
        {
            switch (uType & 0xF0)
            {
                case 0x10:
                    SystemSounds.Hand.Play();
                    break;
                case 0x20:
                    SystemSounds.Question.Play();
                    break;
                case 0x30:
                    SystemSounds.Exclamation.Play();
                    break;
                case 0x40:
                    SystemSounds.Asterisk.Play();
                    break;
                default:
                    SystemSounds.Beep.Play();
                    break;
            }
            return true;
        }
    }
}
