using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace std
{
	/// <summary>
	/// Sixteen-byte native-layout struct whose Copy and Destroy pass raw pointers on to Module1
	/// helpers. StructLayout pads it beyond its single 8-byte field.
	/// </summary>
	[NativeCppClass]
	[StructLayout(LayoutKind.Sequential, Size = 16)]
	internal struct exception_ptr
	{
		[SpecialName]
		public static unsafe void Copy(exception_ptr* A_0, exception_ptr* A_1)
		{
			Module1.__ExceptionPtrCopy((void*)A_0, (void*)A_1);
		}

		[SpecialName]
		public static unsafe void Destroy(exception_ptr* A_0)
		{
			Module1.__ExceptionPtrDestroy((void*)A_0);
		}

		private long value;
	}
}
