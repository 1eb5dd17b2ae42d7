/*
 * Declares the CSVersion editions, with NoVersion as zero. It also declares a static class of
 * stdcall P/Invoke bindings into SEGenToolbox.dll that pass ANSI text through StringBuilder
 * buffers.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;  


namespace MelbeZo.Communication_Settings
{
    public enum CSVersion
    {
        NoVersion = 0,
        Ed1 = 1,
        Ed2 = 2,
        Ed3Basic = 3,
        Ed3Full = 4,
        Ed2003 = 5,
        Ed2013 = 6
    }
}

namespace MelbeZo.Cyber_Security
{
    public static class SEGenToolboxWrapper
    {
        // Function to Encrypt a data with a salt.
        [DllImport("SEGenToolbox.dll", EntryPoint = "#2", CallingConvention = CallingConvention.StdCall)]
        public static extern UInt32 Encrypt([MarshalAs(UnmanagedType.LPStr)] StringBuilder data, UInt32 dataSize, [MarshalAs(UnmanagedType.LPStr)] StringBuilder salt, [MarshalAs(UnmanagedType.LPStr)] StringBuilder resultString);

        /// <summary>
        /// Like Encrypt, this entry point is bound by export ordinal rather than by name, so it
        /// depends on the DLL keeping the same export order.
        /// </summary>
        [DllImport("SEGenToolbox.dll", EntryPoint = "#9", CallingConvention = CallingConvention.StdCall)]
        public static extern uint GenerateRandomAlphaString([MarshalAs(UnmanagedType.LPStr)] StringBuilder randomStringBuffer, uint size);

    }
}
