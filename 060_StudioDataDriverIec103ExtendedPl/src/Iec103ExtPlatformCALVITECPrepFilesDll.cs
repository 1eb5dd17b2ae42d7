using System.Runtime.InteropServices;
using System.Text;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    /// <summary>
    /// The native library that prepares download files (.hex to binary) for the extended platform.
    /// </summary>
    internal static class Iec103ExtPlatformCALVITECPrepFilesDll
    {
        public const int MAX_PATH = 260;
        public const int MAX_MESSAGE = 1024;

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_open();

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_close();

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_clearMsgList();

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_convert(string sourcePath, StringBuilder destinationPath, int destinationLength);

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_getFirstMsg(StringBuilder message, int messageLength);

        [DllImport("DLLP30CALVITECPrepDwnldFiles.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
        public static extern int iDLLP30CALVITECPrepDwnldFiles_getNextMsg(StringBuilder message, int messageLength);
    }
}
