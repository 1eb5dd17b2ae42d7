using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// The standard-library containers (the string and its allocator, the debug container bases) that
// the mixed-mode half keeps in native memory; Module1 reaches them through their first field only.
namespace std
{
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct ei { private byte unused; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct ed { private long _Bx; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct ee { private long _Bx; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct cy { private long _Bx; }

	[NativeCppClass]
	[StructLayout(LayoutKind.Sequential, Size = 32)]
	internal struct ef
	{
		[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 16)] internal struct _Bxty { private long _Ptr; }

		private long _Bx;
	}

	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct _Container_base0 { private byte unused; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct _Container_base12 { private long _Myproxy; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 16)] internal struct _Iterator_base12 { private long _Myproxy; }
}
