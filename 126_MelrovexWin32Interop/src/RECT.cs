using System.Runtime.InteropServices;

namespace Melrovex.Win32.Interop
{
    /// <summary>
    /// Win32 RECT: left, top, right and bottom edges.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct RECT
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }
}
