using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// Native result file of a memory dump or block transfer: the open C stream (null while closed)
/// and its name; 1296 bytes, the size Module1.DisposeResultFile frees.
/// </summary>
[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 1296)]
public unsafe struct ErgebnisDateiType
{
	internal _iobuf* Datei;

	internal fixed sbyte Name[1288];
}
