using System.Runtime.InteropServices;

namespace Melrovex.Win32.Interop
{
    /// <summary>
    /// Win32 SIZE: width and height.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct SIZE
    {
        public int cx;
        public int cy;
    }
}
