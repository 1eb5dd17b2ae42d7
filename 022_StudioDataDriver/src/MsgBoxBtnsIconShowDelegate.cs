/*
 * Stdcall callback type taking button and icon codes and returning an int.
 */
using System.Runtime.InteropServices;

[UnmanagedFunctionPointer(CallingConvention.StdCall)]
internal delegate int MsgBoxBtnsIconShowDelegate(int msgBoxButtons, int msgBoxIcon);
