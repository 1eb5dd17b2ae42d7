using System;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Wide strings in unmanaged memory for the bridge calls.
    /// </summary>
    internal static class StringUtils
    {
        public static IntPtr CreateFromString(string text)
        {
            return Marshal.StringToHGlobalUni(text);
        }

        public static void Free(IntPtr buffer)
        {
            Marshal.FreeHGlobal(buffer);
        }
    }
}
