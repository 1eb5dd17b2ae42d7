using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// The native structures of the C and Windows runtimes that the mixed-mode parts of this library
// pass around by pointer. Their contents are only ever touched by the native functions (or through
// the first pointer-sized field), so each is laid out with its native size and no named fields.

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 8)]
public struct _iobuf
{
	private long _Placeholder;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 36)]
internal struct tm
{
	private int tm_sec;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 48)]
internal struct tagMSG
{
	private long hwnd;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct HWND__
{
	private int unused;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct HINSTANCE__
{
	private int unused;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 24)]
internal struct tagVARIANT
{
	private long vt;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 24)]
internal struct _SECURITY_ATTRIBUTES
{
	private int nLength;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 40)]
internal struct _RTL_CRITICAL_SECTION
{
	private long DebugInfo;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 16)]
internal struct __std_exception_data
{
	private long _What;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 28)]
internal struct _s__ThrowInfo
{
	private uint attributes;
}

[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 16)]
internal struct _EXCEPTION_POINTERS
{
	private long ExceptionRecord;
}

/// <summary>
/// Holder of the GCHandle of the module's current load-error message (see
/// Module1.SetModuleErrorMessage).
/// </summary>
[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 8)]
internal struct StringGcRoot
{
	private long handle;
}

/// <summary>
/// Handle of the EEPROM ini file read by SchutzgeraetType (a C stream and its line buffer).
/// </summary>
[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 16)]
public struct IniFileHandle
{
	private long Datei;
}

/// <summary>
/// The EEPROM contents read from the device's slots (EEPromLesen); freed as a 1144-byte block.
/// </summary>
[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 1144)]
internal struct EEPromInhaltStruct
{
	private byte Daten;
}

/// <summary>
/// Native data model of a device; Module1.CheckDatenmodellSpontanTyp only passes it through.
/// </summary>
[NativeCppClass]
[StructLayout(LayoutKind.Sequential, Size = 8)]
internal struct Datenmodell
{
	private long Inhalt;
}
