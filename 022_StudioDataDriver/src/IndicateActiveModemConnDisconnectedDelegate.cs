/*
 * Parameterless stdcall callback type; native code needs the delegate alive while it holds it.
 */
using System.Runtime.InteropServices;

[UnmanagedFunctionPointer(CallingConvention.StdCall)]
internal delegate void IndicateActiveModemConnDisconnectedDelegate();
