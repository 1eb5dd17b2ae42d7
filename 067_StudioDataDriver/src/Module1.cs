// The module-level helpers of the driver (the C++ global functions and operators): single-byte
// (ANSI) string buffers handed to Studio.ModbusBridge.dll and the native memory the driver owns.
using System;
using System.Runtime.InteropServices;

internal static class Module1
{
    /// <summary>
    /// An ANSI copy of the path; freed by delete(p, 1).
    /// </summary>
    internal static unsafe sbyte* ToAnsiPath(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    /// <summary>
    /// An ANSI copy of a type or model name; freed by FreeAnsiString.
    /// </summary>
    internal static unsafe sbyte* ToAnsiString(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    /// <summary>
    /// An ANSI copy of a comment; freed by FreeAnsiString.
    /// </summary>
    internal static unsafe sbyte* ToAnsiComment(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    /// <summary>
    /// Frees a buffer of ToAnsiString or ToAnsiComment; null is allowed.
    /// </summary>
    internal static unsafe void FreeAnsiString(void* buffer)
    {
        if (buffer != null)
        {
            Marshal.FreeHGlobal((IntPtr)buffer);
        }
    }

    /// <summary>
    /// Native memory of the given size, zeroed; freed by delete.
    /// </summary>
    internal static unsafe void* @new(int size)
    {
        byte* buffer = (byte*)Marshal.AllocHGlobal(size);
        for (int i = 0; i < size; i++)
        {
            buffer[i] = 0;
        }
        return buffer;
    }

    internal static unsafe void delete(void* buffer)
    {
        if (buffer != null)
        {
            Marshal.FreeHGlobal((IntPtr)buffer);
        }
    }

    internal static unsafe void delete(void* buffer, uint size)
    {
        delete(buffer);
    }
}

/// <summary>
/// The C++ string and memory helpers of the driver.
/// </summary>
internal static class CPP
{
    /// <summary>
    /// An ANSI copy of the string; freed by FreeAnsiString.
    /// </summary>
    internal static unsafe sbyte* pchar(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    internal static unsafe void FreeAnsiString(sbyte* buffer)
    {
        Module1.FreeAnsiString(buffer);
    }

    internal static unsafe void delete(void* buffer)
    {
        Module1.delete(buffer);
    }
}

/// <summary>
/// Password buffers handed to the bridge.
/// </summary>
internal static class CSharpUtils
{
    /// <summary>
    /// An ANSI copy of the password; freed by ReleaseUnmanagedUInt8Array.
    /// </summary>
    internal static unsafe sbyte* GetSbytePassword(this string password)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(password);
    }

    internal static unsafe void ReleaseUnmanagedUInt8Array(sbyte* buffer)
    {
        Module1.FreeAnsiString(buffer);
    }
}
