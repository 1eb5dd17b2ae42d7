/*
 * Stdcall callback type receiving two native byte-string pointers and returning an int.
 */
using System.Runtime.InteropServices;

[UnmanagedFunctionPointer(CallingConvention.StdCall)]
unsafe internal delegate int UsernameAndPasswordAcceptedDelegate(sbyte* username, sbyte* strongPassword);
