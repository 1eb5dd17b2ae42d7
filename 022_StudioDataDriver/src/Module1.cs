// The module-level helpers of the driver (the C++ global functions): single-byte string buffers
// handed to the native IEC 103 bridge and freed after the call.
using System;
using System.Runtime.InteropServices;

internal static class Module1
{
    /// <summary>
    /// A single-byte (ANSI) copy of the string in unmanaged memory; freed by FreeAnsiString or delete.
    /// </summary>
    internal static unsafe sbyte* ToAnsiString(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    /// <summary>
    /// Frees a buffer of ToAnsiString; null is allowed.
    /// </summary>
    internal static unsafe void FreeAnsiString(sbyte* buffer)
    {
        if (buffer != null)
        {
            Marshal.FreeHGlobal((IntPtr)buffer);
        }
    }

    /// <summary>
    /// Frees a buffer of ToAnsiString (the C++ delete of one object); null is allowed.
    /// </summary>
    internal static unsafe void delete(void* buffer, uint size)
    {
        if (buffer != null)
        {
            Marshal.FreeHGlobal((IntPtr)buffer);
        }
    }

    /// <summary>
    /// Copies the zero-terminated source into the destination of the given size (terminator
    /// included); a longer source is cut short and still terminated.
    /// </summary>
    internal static unsafe int strcpy_s(sbyte* destination, uint size, sbyte* source)
    {
        if (destination == null || size == 0)
        {
            return 22;
        }
        uint i = 0;
        if (source != null)
        {
            for (; i < size - 1 && source[i] != 0; i++)
            {
                destination[i] = source[i];
            }
        }
        destination[i] = 0;
        return 0;
    }
}
