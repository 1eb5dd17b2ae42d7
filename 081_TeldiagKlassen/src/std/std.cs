using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// The standard-library containers (the string and its allocator, the debug container bases) that
// the mixed-mode half keeps in native memory; Module1 reaches them through their first field only.
namespace std
{
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct allocator { private byte unused; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct _Compressed_pair { private long _Bx; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct _Compressed_pair2 { private long _Bx; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct basic_string { private long _Bx; }

	[NativeCppClass]
	[StructLayout(LayoutKind.Sequential, Size = 32)]
	internal struct _String_val
	{
		[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 16)] internal struct _Bxty { private long _Ptr; }

		private long _Bx;
	}

	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct _Container_base0 { private byte unused; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct _Container_base12 { private long _Myproxy; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 16)] internal struct _Iterator_base12 { private long _Myproxy; }
}
