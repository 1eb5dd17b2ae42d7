using System;
using System.Runtime.InteropServices;
using System.Text;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Windows functions for the usage profile (location and keyboard of the user).
    /// </summary>
    internal static class NativeMethods
    {
        internal enum GeoClass
        {
            GEOCLASS_NATION = 16,
            GEOCLASS_REGION = 14
        }

        [DllImport("kernel32.dll")]
        private static extern int GetUserGeoID(GeoClass geoClass);

        [DllImport("kernel32.dll")]
        private static extern int GetUserDefaultLCID();

        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        private static extern int GetGeoInfo(int location, int geoType, StringBuilder geoData, int length, int langId);

        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        private static extern int GetWindowThreadProcessId(IntPtr handle, IntPtr processId);

        [DllImport("user32.dll")]
        private static extern IntPtr GetKeyboardLayout(int threadId);

        internal static int GetUserGeoIDWrapper(GeoClass geoClass)
        {
            return GetUserGeoID(geoClass);
        }

        internal static int GetUserDefaultLCIDWrapper()
        {
            return GetUserDefaultLCID();
        }

        internal static int GetGeoInfoWrapper(int location, int geoType, StringBuilder geoData, int length, int langId)
        {
            return GetGeoInfo(location, geoType, geoData, length, langId);
        }

        internal static IntPtr GetForegroundWindowWrapper()
        {
            return GetForegroundWindow();
        }

        internal static int GetWindowThreadPRocessIdWrapper(IntPtr handle, IntPtr processId)
        {
            return GetWindowThreadProcessId(handle, processId);
        }

        internal static IntPtr GetKeyboardLayoutWrapper(int threadId)
        {
            return GetKeyboardLayout(threadId);
        }
    }
}
