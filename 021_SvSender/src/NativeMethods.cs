using System;
using System.Runtime.InteropServices;

namespace SvSender
{
    /// <summary>
    /// The order gives the values 0 to 3, which are passed straight to native code, so reordering
    /// changes their meaning.
    /// </summary>
    public enum Mode
    {
        Manual,
        FileFollowedByZero,
        FileCyclically,
        FileOnce
    }

    /// <summary>
    /// Numeric values must match the native status codes returned by SV_GetStatus.
    /// </summary>
    public enum Status
    {
        NotInitialized = 0x000,
        SendError = 0x001,
        Idle = 0x002,
        SendingGeneratedSamples = 0x003,
        LoadingFile = 0x004,
        SendingSamplesFromFile = 0x005,
        SendingInit = 0x006
    };

    /// <summary>
    /// P/Invoke bindings with the Cdecl convention. ANSI marshalling with best fit disabled and
    /// ThrowOnUnmappableChar set throws on characters with no ANSI mapping, and the wrappers turn
    /// that into a failure result.
    /// </summary>
    internal static class NativeMethods
    {
        #region ###################################### SV_Sender ######################################

        /// <summary>
        /// The mac pointer may be zero; interfaceName is marshalled as an ANSI string and may be
        /// null.
        /// </summary>
        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_Init(IntPtr mac, string interfaceName);

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_Start();    

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_Stop();

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_UpdateFrequency(double frequency);

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_UpdateSignal(byte channel, double amplitude, double phase);

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_PutSamplesFromComtradeFile(string fileName, string channelsOrder, string primariesOrder, string secondariesOrder, string psIdentifiers);

        /// <summary>
        /// bufferSize tells native code how much it may write into buffer, including the
        /// terminator.
        /// </summary>
        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_GetChannelsFromComtradeFile(string fileName, IntPtr buffer, uint bufferSize);

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_SetMode(Mode mode);

        /// <summary>
        /// The double is returned in native units; the wrapper does no scaling.
        /// </summary>
        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern double SV_GetSamplesProgress();

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern ushort SV_GetStatus();
        #endregion

        #region ###################################### SV_Sender ######################################

        /// <summary>
        /// The buffer is read back as UTF-8 up to the first zero byte.
        /// </summary>
        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_GetLastError(IntPtr messageBuffer, uint bufferSize);

        [DllImport("SvSender_c.dll", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl, BestFitMapping = false, ThrowOnUnmappableChar = true)]
        internal static extern byte SV_GetInterfaces(IntPtr messageBuffer, uint bufferSize);

        #endregion
    }
}
