/*
 * Parameterless stdcall callback type for native code; keep the instance referenced while
 * registered.
 */
using System.Runtime.InteropServices;

[UnmanagedFunctionPointer(CallingConvention.StdCall)]
internal delegate void IndicateActiveEthernetConnDisconnectedDelegate();
