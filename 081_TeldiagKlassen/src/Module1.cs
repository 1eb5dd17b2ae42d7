using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Threading;

internal partial class Module1
{
	/// <summary>
	/// The first OnModuleUnload call that passes the UnloadRequested check sets this to 1 with
	/// Interlocked.Exchange, so later unload events find it already 1 and skip the shutdown work;
	/// ResetUnloadGuard sets it back to 0. FixedAddressValueType keeps the field at one address, so
	/// that address stays valid across garbage collections, as it does for the other statics here.
	/// </summary>
	[FixedAddressValueType]
	internal static int UnloadGuard;

	/// <summary>
	/// This progress marker, like ShutdownProgress, ExitProgress and ThreadProgress, is only
	/// written in this class, by the Reset methods that set it to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static UninitializerSupport.Progress StartupProgress;

	[FixedAddressValueType]
	internal static UninitializerSupport.Progress ShutdownProgress;

	/// <summary>
	/// OnModuleUnload does nothing while this is 0; ResetUnloadRequested sets it back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int UnloadRequested;

	[FixedAddressValueType]
	internal static bool IsLoadPending;

	[FixedAddressValueType]
	internal static UninitializerSupport.Progress ExitProgress;

	[FixedAddressValueType]
	internal static UninitializerSupport.Progress ThreadProgress;

	/// <summary>
	/// End of the app-domain exit list. _initatexit_app_domain sets it equal to the begin pointer,
	/// which marks the list as empty.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Raw GCHandle value for the module lock object, or null when none is set.
	/// GetModuleValueHandle turns it back into a GCHandle, and SetModuleValue clears it before
	/// storing a new value.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static void* FlsValueHandle;

	/// <summary>
	/// Nesting depth of AcquireModuleLock calls. It is reset to 0 when a new lock object is
	/// created, and the object is cleared when DecrementLockDepth brings the count back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int LockCount;

	/// <summary>
	/// Capacity of the app-domain exit list, counted in entries. It is set to 32, which matches the
	/// 256-byte block at 8 bytes per function pointer.
	/// </summary>
	[FixedAddressValueType]
	internal static ulong __exit_list_size_app_domain;

	/// <summary>
	/// Start of the app-domain exit list, stored in the form returned by EncodePointer, so it must
	/// pass through DecodePointer before it is dereferenced.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// Salted SHA-256 entry of the 32-bit toolbox library, bound by export ordinal rather than by
	/// name. The StringBuilder arguments marshal as ANSI buffers, so HashValue needs enough
	/// Capacity before the call for the native side to write into it.
	/// </summary>
	[DllImport("SEGenToolbox.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#2")]
	public static extern uint _cs_crypto_sha256_with_salt_dll([MarshalAs(UnmanagedType.LPStr)] StringBuilder Data, int DataSize, [MarshalAs(UnmanagedType.LPStr)] StringBuilder Salt, [MarshalAs(UnmanagedType.LPStr)] StringBuilder HashValue);

	/// <summary>
	/// Salt is the output buffer for Size characters, so its Capacity bounds what can come back.
	/// </summary>
	[DllImport("SEGenToolbox.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#9")]
	public static extern uint _cs_crypto_generateRandomAlphaString([MarshalAs(UnmanagedType.LPStr)] StringBuilder Salt, uint Size);

	/// <summary>
	/// The _x64 twins import the same ordinals from the 64-bit library. A process can only load the
	/// library that matches its bitness, so callers must pick the matching pair.
	/// </summary>
	[DllImport("SEGenToolbox_x64.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#2")]
	public static extern uint _cs_crypto_sha256_with_salt_dll_x64([MarshalAs(UnmanagedType.LPStr)] StringBuilder Data, int DataSize, [MarshalAs(UnmanagedType.LPStr)] StringBuilder Salt, [MarshalAs(UnmanagedType.LPStr)] StringBuilder HashValue);

	[DllImport("SEGenToolbox_x64.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#9")]
	public static extern uint _cs_crypto_generateRandomAlphaString_x64([MarshalAs(UnmanagedType.LPStr)] StringBuilder Salt, uint Size);

	/// <summary>
	/// Unsalted variant, bound by ordinal in the 32-bit library; its x64 counterpart follows.
	/// </summary>
	[DllImport("SEGenToolbox.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#1")]
	public static extern uint _cs_crypto_sha256_dll([MarshalAs(UnmanagedType.LPStr)] StringBuilder a, uint b, [MarshalAs(UnmanagedType.LPStr)] StringBuilder C);

	[DllImport("SEGenToolbox_x64.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = false, CharSet = CharSet.Auto, EntryPoint = "#1")]
	public static extern uint _cs_crypto_sha256_dll_x64([MarshalAs(UnmanagedType.LPStr)] StringBuilder a, uint b, [MarshalAs(UnmanagedType.LPStr)] StringBuilder C);

	/// <summary>
	/// DecodePointer reverses EncodePointer within the same process. The exit-list begin pointers
	/// written by _initatexit_m and _initatexit_app_domain are stored encoded and need this call
	/// before use.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall, SetLastError = false, EntryPoint = "DecodePointer")]
	public unsafe static extern void* DecodePointer(void* _Ptr);

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall, SetLastError = false, EntryPoint = "EncodePointer")]
	public unsafe static extern void* EncodePointer(void* _Ptr);

	/// <summary>
	/// Reports an invalid parameter to the C runtime and never returns to the caller.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_invalid_parameter_noinfo_noreturn", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _invalid_parameter_noinfo_noreturn();

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void* AllocateBlock(ulong p0)
	{
		// Zeroed, so the static name buffers start as empty strings.
		void* block = Marshal.AllocHGlobal(new IntPtr((long)p0)).ToPointer();
		byte* bytes = (byte*)block;
		// Memory from AllocHGlobal is not zeroed, so the block is cleared byte by byte; a size of
		// 0 skips the loop.
		for (ulong i = 0; i < p0; i++)
		{
			bytes[i] = 0;
		}
		return block;
	}

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__ExceptionPtrDestroy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __ExceptionPtrDestroy(void* p0);

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void delete(void* p0, ulong p1)
	{
		Marshal.FreeHGlobal(new IntPtr(p0));
	}

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__std_exception_copy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __std_exception_copy(__std_exception_data* p0, __std_exception_data* p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__ExceptionPtrCopy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __ExceptionPtrCopy(void* p0, void* p1);

	/// <summary>
	/// Plain allocation through AllocHGlobal. Unlike AllocateBlock, the contents are left as they
	/// are, and a failed allocation throws OutOfMemoryException instead of returning null.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void* @new(ulong p0)
	{
		return Marshal.AllocHGlobal(new IntPtr((long)p0)).ToPointer();
	}

	/// <summary>
	/// Like the sized delete, this ignores the size.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void FreeBlockSized(void* p0, ulong p1)
	{
		Marshal.FreeHGlobal(new IntPtr(p0));
	}

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__std_exception_destroy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __std_exception_destroy(__std_exception_data* p0);

	/// <summary>
	/// The C runtime imports here take sbyte* as NUL-terminated narrow strings and _iobuf* as C
	/// FILE streams, such as those that fopen returns.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "atol", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int atol(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "feof", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int feof(_iobuf* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "atoi", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int atoi(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fgets", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* fgets(sbyte* p0, int p1, _iobuf* p2);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "strncpy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* strncpy(sbyte* p0, sbyte* p1, ulong p2);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fclose", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int fclose(_iobuf* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fopen", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern _iobuf* fopen(sbyte* p0, sbyte* p1);

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void FreeBlock(void* p0)
	{
		Marshal.FreeHGlobal(new IntPtr(p0));
	}

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_itoa", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* _itoa(int p0, sbyte* p1, int p2);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_localtime64", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern tm* _localtime64(long* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_time64", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern long _time64(long* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "asctime", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* asctime(tm* p0);

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void delete(void* p0)
	{
		Marshal.FreeHGlobal(new IntPtr(p0));
	}

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "rewind", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void rewind(_iobuf* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "putc", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int putc(int p0, _iobuf* p1);

	/// <summary>
	/// LoadLibraryA and FreeLibrary share the HINSTANCE__ handle type, and each successful load is
	/// balanced by one FreeLibrary call on its handle.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "FreeLibrary", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int FreeLibrary(HINSTANCE__* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "LoadLibraryA", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HINSTANCE__* LoadLibraryA(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "calloc", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* calloc(ulong p0, ulong p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_ltoa", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* _ltoa(int p0, sbyte* p1, int p2);

	/// <summary>
	/// Sleep takes milliseconds and blocks the thread, whereas TimeDelay spins on clock().
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "Sleep", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void Sleep(uint p0);

	/// <summary>
	/// clock returns processor-clock ticks, which TimeDelay compares against its end time.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "clock", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int clock();

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("USER32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "DispatchMessageA", SetLastError = true)]
	internal unsafe static extern long DispatchMessageA(tagMSG* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "CreateDirectoryA", SetLastError = true)]
	internal unsafe static extern int CreateDirectoryA(sbyte* p0, _SECURITY_ATTRIBUTES* p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "atof", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern double atof(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "strncmp", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int strncmp(sbyte* p0, sbyte* p1, ulong p2);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_access", SetLastError = true)]
	internal unsafe static extern int _access(sbyte* p0, int p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "SetCurrentDirectoryA", SetLastError = true)]
	internal unsafe static extern int SetCurrentDirectoryA(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fgetc", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int fgetc(_iobuf* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetCurrentDirectoryA", SetLastError = true)]
	internal unsafe static extern uint GetCurrentDirectoryA(uint p0, sbyte* p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "fseek", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int fseek(_iobuf* p0, int p1, int p2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("USER32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "TranslateMessage", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int TranslateMessage(tagMSG* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "remove", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int @remove(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetDriveTypeA", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern uint GetDriveTypeA(sbyte* p0);

	/// <summary>
	/// PeekMessageA, TranslateMessage and DispatchMessageA (wrapped by DispatchMessage below) form
	/// a non-blocking message pump, and PostQuitMessage posts WM_QUIT to end it.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("USER32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "PeekMessageA", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int PeekMessageA(tagMSG* p0, HWND__* p1, uint p2, uint p3, uint p4);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "toupper", SetLastError = true)]
	internal static extern int toupper(int p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("USER32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "PostQuitMessage", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void PostQuitMessage(int p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "modf", SetLastError = true)]
	internal unsafe static extern double modf(double p0, double* p1);

	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "ftell", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int ftell(_iobuf* p0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetTempPathA", SetLastError = true)]
	internal unsafe static extern uint GetTempPathA(uint p0, sbyte* p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "FreeNarrowBuffer", SetLastError = true)]
	internal unsafe static extern void FreeNarrowBuffer(sbyte* p0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "FreeWideBuffer", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FreeWideBuffer(sbyte* p0);

	/// <summary>
	/// memmove handles overlapping ranges, which is why CopyCharsMove uses it.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "memmove", SetLastError = true)]
	internal unsafe static extern void* memmove(void* p0, void* p1, ulong p2);

	/// <summary>
	/// Binds to the InitializeCriticalSectionEx export with stdcall. Its two uint arguments are the
	/// spin count and the flags, and a return of 0 means failure, with the reason in GetLastError.
	/// </summary>
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall, EntryPoint = "InitializeCriticalSectionEx", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int TryEnterCriticalSectionSpin(_RTL_CRITICAL_SECTION* p0, uint p1, uint p2);

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static ATL.CAtlComModule* InitComModule(ATL.CAtlComModule* p0)
	{
		// The COM module's class factories are registered by native code only; nothing to set up here.
		return p0;
	}

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void TermComModule(ATL.CAtlComModule* p0)
	{
	}

	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void RegisterComModule(ATL.CAtlComModule* p0)
	{
	}

	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "strncat", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* strncat(sbyte* p0, sbyte* p1, ulong p2);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetProcessHeap", SetLastError = true)]
	internal unsafe static extern void* GetProcessHeap();

	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "DeleteCriticalSection", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void DeleteCriticalSection(_RTL_CRITICAL_SECTION* p0);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "free", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void free(void* p0);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_CxxThrowException", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

	/// <summary>
	/// HeapDestroy, HeapAlloc, HeapReAlloc, HeapSize and HeapFree all take the heap handle first,
	/// for example the one GetProcessHeap returns.
	/// </summary>
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "HeapDestroy", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int HeapDestroy(void* p0);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "HeapAlloc", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void* HeapAlloc(void* p0, uint p1, ulong p2);

	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "RaiseException", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern void RaiseException(uint p0, uint p1, uint p2, ulong* p3);

	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "HeapReAlloc", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* HeapReAlloc(void* p0, uint p1, void* p2, ulong p3);

	/// <summary>
	/// _errno returns the address of the calling thread's errno value.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_errno", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int* _errno();

	[DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "SysStringByteLen", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern uint SysStringByteLen(char* p0);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "SysAllocStringByteLen", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern char* SysAllocStringByteLen(sbyte* p0, uint p1);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "GetLastError", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern uint GetLastError();

	[DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "VariantCopy", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int VariantCopy(tagVARIANT* p0, tagVARIANT* p1);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_invalid_parameter_noinfo", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _invalid_parameter_noinfo();

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "HeapSize", SetLastError = true)]
	internal unsafe static extern ulong HeapSize(void* p0, uint p1, void* p2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_localtime64_s", SetLastError = true)]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int _localtime64_s(tm* p0, long* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("USER32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "UnregisterClassA", SetLastError = true)]
	internal unsafe static extern int UnregisterClassA(sbyte* p0, HINSTANCE__* p1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "HeapFree", SetLastError = true)]
	internal unsafe static extern int HeapFree(void* p0, uint p1, void* p2);

	/// <summary>
	/// Returns the managed thread id cast to a pointer. It is an identifier, not an address, and
	/// differs for each live thread, so it must never be dereferenced.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static void* _getFiberPtrId()
	{
		return (void*)Thread.CurrentThread.ManagedThreadId;
	}

	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_cexit", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern void _cexit();

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "abort", SetLastError = true)]
	internal static extern void abort();

	[SuppressUnmanagedCodeSecurity]
	internal static void __security_init_cookie()
	{
	}

	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "__FrameUnwindFilter", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal unsafe static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

	[DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "terminate", SetLastError = true)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	internal static extern void terminate();

	[SuppressUnmanagedCodeSecurity]
	internal static void _Init_thread_wait(uint p0)
	{
		// Waits (at most p0 ms) for another thread to finish initialising a static; needs the lock.
		Monitor.Wait(InitThreadLock, (int)p0);
	}

	/// <summary>
	/// Wakes every thread blocked in _Init_thread_wait. Like Wait, it requires InitThreadLock to be
	/// held, or Monitor throws SynchronizationLockException.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal static void _Init_thread_notify()
	{
		Monitor.PulseAll(InitThreadLock);
	}

	[SuppressUnmanagedCodeSecurity]
	internal static void _Init_thread_unlock()
	{
		Monitor.Exit(InitThreadLock);
	}

	/// <summary>
	/// Opens the section that _Init_thread_wait, _Init_thread_notify and _Init_thread_unlock rely
	/// on. Monitor.Enter is reentrant, so a thread that already holds the lock only raises its hold
	/// count, and each Enter needs its own _Init_thread_unlock.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal static void _Init_thread_lock()
	{
		Monitor.Enter(InitThreadLock);
	}

	/// <summary>
	/// Placement form: nothing is allocated, the caller's storage _Where is returned as is, and
	/// _Size is not used.
	/// </summary>
	internal unsafe static void* @new(ulong _Size, void* _Where)
	{
		return _Where;
	}

	/// <summary>
	/// Forwards to the runtime's exception_ptr destructor; CopyExceptionPtr below forwards the copy
	/// in the same way and returns self.
	/// </summary>
	internal unsafe static void DestroyExceptionPtr(std.exception_ptr* self)
	{
		__ExceptionPtrDestroy(self);
	}

	[SpecialName]
	internal unsafe static std.exception_ptr* CopyExceptionPtr(std.exception_ptr* self, std.exception_ptr* _Rhs)
	{
		__ExceptionPtrCopy(self, _Rhs);
		return self;
	}

	internal static long GetMaxLongValue()
	{
		return long.MaxValue;
	}

	/// <summary>
	/// Copies a single byte.
	/// </summary>
	internal unsafe static void AssignChar(sbyte* _Left, sbyte* _Right)
	{
		*_Left = *_Right;
	}

	internal unsafe static void ReleaseContainerBase(std._Container_base0* self)
	{
	}

	/// <summary>
	/// Writes 0 to the first 8 bytes of self and never reads other, so the result never shares that
	/// slot with the source.
	/// </summary>
	[SpecialName]
	internal unsafe static std._Container_base12* ResetContainerBase(std._Container_base12* self, std._Container_base12* other)
	{
		*(long*)self = 0L;
		return self;
	}

	/// <summary>
	/// Copies the first 8 bytes of _Parent into self only when _Parent is non-null; with null, self
	/// keeps whatever it held.
	/// </summary>
	internal unsafe static void CopyIteratorFromContainer(std._Iterator_base12* self, std._Container_base12* _Parent)
	{
		if (_Parent != null)
		{
			*(long*)self = *(long*)_Parent;
		}
	}

	internal static ulong IdentityCount(ulong _Count)
	{
		return _Count;
	}

	internal unsafe static void* AllocateBytes(ulong _Bytes)
	{
		return @new(_Bytes);
	}

	/// <summary>
	/// Releases the object's contents through ReleaseResultFile, then frees the 1296-byte object
	/// itself only when bit 0 of flags is set; with flags 0 the storage stays in place. The
	/// returned pointer is the same self, so after freeing it must not be used.
	/// </summary>
	internal unsafe static void* DisposeResultFile(ErgebnisDateiType* self, uint flags)
	{
		ReleaseResultFile(self);
		if ((flags & 1u) != 0)
		{
			delete(self, 1296uL);
		}
		return self;
	}

	internal unsafe static void ReleasePairBase(std._Compressed_pair* self)
	{
	}

	internal unsafe static void ReleasePair2Base(std._Compressed_pair2* self)
	{
	}

	internal unsafe static void ReleaseStringValBase(std._String_val* self)
	{
	}

	internal unsafe static void ReleaseStringValBufferType(std._String_val._Bxty* self)
	{
	}

	internal unsafe static std.allocator* AssignAllocator(std.allocator* self, std.allocator* _Al)
	{
		return self;
	}

	internal unsafe static std._String_val* CastPairToStringVal(std._Compressed_pair* self)
	{
		return (std._String_val*)self;
	}

	internal unsafe static std._String_val* CastPairToStringValAlt(std._Compressed_pair* self)
	{
		return (std._String_val*)self;
	}

	internal unsafe static std.allocator* CastPairToAllocator(std._Compressed_pair* self)
	{
		return (std.allocator*)self;
	}

	internal unsafe static std.allocator* CastPairToAllocatorAlt(std._Compressed_pair* self)
	{
		return (std.allocator*)self;
	}

	internal unsafe static void ReleasePairInstance(std._Compressed_pair* self)
	{
	}

	/// <summary>
	/// Reports long.MaxValue, converted to ulong, as the maximum length; self is not read.
	/// </summary>
	internal unsafe static ulong GetMaxSizeString(std.basic_string* self)
	{
		return long.MaxValue;
	}

	/// <summary>
	/// Returns whichever pointer points at the larger value and prefers _Left on a tie: with *_Left
	/// = 3 and *_Right = 5 it yields _Right.
	/// </summary>
	internal unsafe static ulong* MaxPointerLeft(ulong* _Left, ulong* _Right)
	{
		ulong* result;
		if (*_Left >= *_Right)
		{
			result = _Left;
		}
		else
		{
			result = _Right;
		}
		return result;
	}

	internal unsafe static sbyte* AllocateCountBuffer(std.allocator* self, ulong _Count)
	{
		void* result;
		if (_Count >= 4096)
		{
			result = AllocateAligned(_Count);
		}
		else if (_Count != 0)
		{
			result = @new(_Count);
		}
		else
		{
			result = null;
		}
		return (sbyte*)result;
	}

	internal unsafe static std._String_val* CastPair2ToStringVal(std._Compressed_pair2* self)
	{
		return (std._String_val*)self;
	}

	internal unsafe static std._String_val* CastPair2ToStringValAlt(std._Compressed_pair2* self)
	{
		return (std._String_val*)self;
	}

	internal unsafe static std.allocator* CastPair2ToAllocator(std._Compressed_pair2* self)
	{
		return (std.allocator*)self;
	}

	internal unsafe static std.allocator* CastPair2ToAllocatorAlt(std._Compressed_pair2* self)
	{
		return (std.allocator*)self;
	}

	/// <summary>
	/// Reports ulong.MaxValue; the allocator argument is not read.
	/// </summary>
	internal unsafe static ulong GetMaxSizeAllocator(std.allocator* allocator)
	{
		return ulong.MaxValue;
	}

	/// <summary>
	/// Returns the pointer to the smaller value and prefers _Left on a tie: with *_Left = 3 and
	/// *_Right = 5 it yields _Left, and with 5 and 3 it yields _Right.
	/// </summary>
	internal unsafe static ulong* MaxPointerRight(ulong* _Left, ulong* _Right)
	{
		ulong* result;
		if (*_Right >= *_Left)
		{
			result = _Left;
		}
		else
		{
			result = _Right;
		}
		return result;
	}

	internal unsafe static sbyte* IdentityCharPtr(sbyte* _Ptr)
	{
		return _Ptr;
	}

	internal unsafe static sbyte** IdentityCharPtrPtr(sbyte** _Val)
	{
		return _Val;
	}

	internal unsafe static void ReleaseAllocatorPtr(std.allocator* allocator, sbyte** _Ptr)
	{
	}

	/// <summary>
	/// Copies 8 bytes from source into _Ptr, which is the pointer value itself, not the characters
	/// it points to.
	/// </summary>
	internal unsafe static void AssignCharPtrPtr(std.allocator* allocator, sbyte** _Ptr, sbyte** source)
	{
		*(long*)_Ptr = *(long*)source;
	}

	internal unsafe static void* AllocateSizedBuffer(ulong _Bytes)
	{
		if (_Bytes >= 4096)
		{
			return AllocateAligned(_Bytes);
		}
		if (_Bytes != 0)
		{
			return @new(_Bytes);
		}
		return null;
	}

	internal unsafe static std._String_val._Bxty* IdentityBxty(std._String_val._Bxty* self)
	{
		return self;
	}

	internal unsafe static std.allocator* IdentityAllocator(std.allocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static sbyte** IdentityCharPtrPtrArg(sbyte** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// self is not read; the result comes from DatModCheckSpontanTyp, turned into 1 or 0.
	/// </summary>
	internal unsafe static int CheckDatenmodellSpontanTyp(Datenmodell* self, sbyte* HelpString)
	{
		return DatModCheckSpontanTyp(HelpString) ? 1 : 0;
	}

	internal unsafe static tm* GetLocalTime64(long* _Time)
	{
		return _localtime64(_Time);
	}

	internal unsafe static long GetTime64(long* _Time)
	{
		return _time64(_Time);
	}

	/// <summary>
	/// Constructs the object in place at self, in storage the caller supplies, and returns self.
	/// </summary>
	internal unsafe static ErgebnisDateiType* InitResultFile(ErgebnisDateiType* self, sbyte* Name)
	{
		ConstructResultFile(self, Name);
		return self;
	}

	/// <summary>
	/// Treats the first field of the result-file object as its FILE stream, so that field must hold
	/// an open stream. Any nonzero feof result is normalised to 1.
	/// </summary>
	internal unsafe static int IsResultFileAtEof(ErgebnisDateiType* self)
	{
		int result;
		if (feof(*(_iobuf**)self) != 0)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return result;
	}

	/// <summary>
	/// For int.MinValue, Math.Abs throws OverflowException.
	/// </summary>
	internal static int abs(int _X)
	{
		return Math.Abs(_X);
	}

	internal unsafe static tm* GetLocalTime64Alt(long* _Time)
	{
		return _localtime64(_Time);
	}

	internal unsafe static long GetTime64Alt(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static int SetCurrentDirectory(sbyte* lpPathName)
	{
		return SetCurrentDirectoryA(lpPathName);
	}

	internal unsafe static uint GetCurrentDirectory(uint nBufferLength, sbyte* lpBuffer)
	{
		return GetCurrentDirectoryA(nBufferLength, lpBuffer);
	}

	internal unsafe static int CreateDirectory(sbyte* lpPathName, _SECURITY_ATTRIBUTES* lpSecurityAttributes)
	{
		return CreateDirectoryA(lpPathName, lpSecurityAttributes);
	}

	internal unsafe static long DispatchMessage(tagMSG* lpMsg)
	{
		return DispatchMessageA(lpMsg);
	}

	/// <summary>
	/// Widens the byte to int and returns whatever IntToHexString returns for it.
	/// </summary>
	internal unsafe static int ByteToHexString(byte ByteZahl, sbyte* HexWertString)
	{
		return IntToHexString(ByteZahl, HexWertString);
	}

	/// <summary>
	/// atoi reads the leading decimal digits and gives 0 for non-numeric text. The uint cast folds
	/// the negative case into the upper check, so only 0 through 255 pass: "255" gives true, "256"
	/// gives false, "-1" becomes 4294967295 and gives false, and "abc" reads as 0 and gives true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool DatModCheckAdressByte(sbyte* HelpString)
	{
		bool result;
		if ((uint)atoi(HelpString) > 255u)
		{
			result = false;
		}
		else
		{
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Subtracting 300 and casting to uint lets one comparison cover both ends, so only 300 through
	/// 999 pass. "999" gives 699 and passes, "1000" gives 700 and fails, and "299" gives -1, which
	/// as uint is 4294967295 and fails.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool DatModCheckIntAdressByte(sbyte* HelpString)
	{
		bool result;
		if ((uint)(atoi(HelpString) - 300) > 699u)
		{
			result = false;
		}
		else
		{
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Splits the value into a 256-based high part and low part: 1000 gives hi 3 and lo 232.
	/// Integer division truncates toward zero, so a negative value such as -1 gives hi 0 and lo -1.
	/// </summary>
	internal unsafe static void LongintToHiLo(int* Adresse, int* AdresseHi, int* AdresseLo)
	{
		int high = *Adresse / 256;
		*AdresseHi = high;
		*AdresseLo = *Adresse - high * 256;
	}

	/// <summary>
	/// Inverse of LongintToHiLo: 3 * 256 + 232 = 1000. lo is not masked, so a value outside 0 to
	/// 255 carries into the result.
	/// </summary>
	internal unsafe static void HiLoToLongint(int* Adresse, int* AdresseHi, int* AdresseLo)
	{
		*Adresse = *AdresseHi * 256 + *AdresseLo;
	}

	/// <summary>
	/// Trims the end first, then the start, both on the same buffer.
	/// </summary>
	internal unsafe static void DeleteBlanks(sbyte* ZeileString)
	{
		DeleteBlanksEnd(ZeileString);
		DeleteBlanksAnf(ZeileString);
	}

	/// <summary>
	/// Returns remove's result, which is 0 when the file was deleted and nonzero otherwise.
	/// </summary>
	internal unsafe static int DateiLoeschen(sbyte* Dateiname)
	{
		return @remove(Dateiname);
	}

	/// <summary>
	/// Mode 0 of _access tests only whether the file exists, not its permissions.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool DateiVorhanden(sbyte* Dateiname)
	{
		return _access(Dateiname, 0) == 0;
	}

	/// <summary>
	/// Returns the length in bytes of the longest line, counting the newline (byte 10) that ends
	/// it: for "ab\ncde" (6 bytes) both lines count 3, so the result is 3. A null stream gives -1.
	/// The file length comes from GetFileSize by name, not from the stream. The stream is rewound
	/// first but left where the scan stopped, so a caller reading afterwards must rewind again.
	/// </summary>
	internal unsafe static int GetFileLineLength(_iobuf* DateiFp, sbyte* Dateiname)
	{
		int maxLength = 0;
		int position = 0;
		if (DateiFp == null)
		{
			return -1;
		}
		int fileSize = GetFileSize(Dateiname);
		rewind(DateiFp);
		// A file size of 0, or a negative GetFileSize result, skips the scan and returns 0.
		if (0 < fileSize)
		{
			do
			{
				int lineLength = 0;
				while (position < fileSize)
				{
					lineLength++;
					position++;
					// fgetc returns 10 for a newline. EOF (-1) never matches, so the position
					// bound is what ends the last line.
					if (fgetc(DateiFp) == 10)
					{
						break;
					}
				}
				if (lineLength > maxLength)
				{
					maxLength = lineLength;
				}
			}
			while (position < fileSize);
		}
		return maxLength;
	}

	/// <summary>
	/// True only when GetDriveTypeA returns 5 for the given root path.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool CheckCdromDrive(sbyte* VerzeichnisName)
	{
		return GetDriveTypeA(VerzeichnisName) == 5;
	}

	/// <summary>
	/// Lookup for MmiTyp 40 to 69, indexed by MmiTyp - 40. Types 57 to 59 have no entry and, like
	/// any value outside the range, give the sentinel -1111. For example, 44 maps to case 4 and
	/// returns 1, and 56 returns 171.
	/// </summary>
	internal static int MmiTypToSpontanMldDtUr(int MmiTyp)
	{
		switch (MmiTyp - 40)
		{
		case 0:
			return 17;
		case 1:
			return 105;
		case 2:
			return 13;
		case 3:
			return 49;
		case 4:
			return 1;
		case 5:
			return 2;
		case 6:
			return 1;
		case 7:
			return 2;
		case 8:
			return 105;
		case 9:
			return 105;
		case 10:
			return 4;
		case 11:
			return 4;
		case 12:
			return 61;
		case 13:
			return 105;
		case 14:
			return 0;
		case 15:
			return 105;
		case 16:
			return 171;
		case 17:
		case 18:
		case 19:
			break;
		case 20:
			return 13;
		case 21:
			return 13;
		case 22:
			return 79;
		case 23:
			return 72;
		case 24:
			return 66;
		case 25:
			return 68;
		case 26:
			return 70;
		case 27:
			return 72;
		case 28:
			return 13;
		case 29:
			return 73;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Uses the same index scheme. Every listed type yields 129 except 53 and 54, which yield 0; 56
	/// to 59 and out-of-range values give -1111.
	/// </summary>
	internal static int MmiTypToSpontanMldAtUr(int MmiTyp)
	{
		switch (MmiTyp - 40)
		{
		case 0:
			return 129;
		case 1:
			return 129;
		case 2:
			return 129;
		case 3:
			return 129;
		case 4:
			return 129;
		case 5:
			return 129;
		case 6:
			return 129;
		case 7:
			return 129;
		case 8:
			return 129;
		case 9:
			return 129;
		case 10:
			return 129;
		case 11:
			return 129;
		case 12:
			return 129;
		case 13:
			return 0;
		case 14:
			return 0;
		case 15:
			return 129;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		case 20:
			return 129;
		case 21:
			return 129;
		case 22:
			return 129;
		case 23:
			return 129;
		case 24:
			return 129;
		case 25:
			return 129;
		case 26:
			return 129;
		case 27:
			return 129;
		case 28:
			return 129;
		case 29:
			return 129;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Only 40 to 43 give nonzero codes (4, 29, 29 and 4). The rest of 44 to 55 and 60 to 69 give
	/// 0, and 56 to 59 or anything outside 40 to 69 give -1111.
	/// </summary>
	internal static int MmiTypToZusatzMldDtUr(int MmiTyp)
	{
		switch (MmiTyp - 40)
		{
		case 0:
			return 4;
		case 1:
		case 2:
			return 29;
		case 3:
			return 4;
		case 4:
			return 0;
		case 5:
			return 0;
		case 6:
			return 0;
		case 7:
			return 0;
		case 8:
			return 0;
		case 9:
			return 0;
		case 10:
			return 0;
		case 11:
			return 0;
		case 12:
			return 0;
		case 13:
			return 0;
		case 14:
			return 0;
		case 15:
			return 0;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		case 20:
			return 0;
		case 21:
			return 0;
		case 22:
			return 0;
		case 23:
			return 0;
		case 24:
			return 0;
		case 25:
			return 0;
		case 26:
			return 0;
		case 27:
			return 0;
		case 28:
			return 0;
		case 29:
			return 0;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// ReadOnlyGeraet matters only for types 44 and 46. Each returns 232 when the device is not
	/// read-only and 0 when it is, so MmiTyp 44 with false gives 232 and with true gives 0. Type 56
	/// gives 203, and 57 to 59 give -1111.
	/// </summary>
	internal static int MmiTypToLannerelWriteBefDtSr(int MmiTyp, [MarshalAs(UnmanagedType.U1)] bool ReadOnlyGeraet)
	{
		switch (MmiTyp - 40)
		{
		case 0:
			return 144;
		case 1:
			return 232;
		case 2:
		case 3:
			return 0;
		case 4:
			// The nested conditional amounts to testing !ReadOnlyGeraet.
			return (byte)((ReadOnlyGeraet != true) ? 1 : 0) != 0 ? 232 : 0;
		case 5:
		case 7:
			return 0;
		case 6:
			return (byte)((ReadOnlyGeraet != true) ? 1 : 0) != 0 ? 232 : 0;
		case 8:
		case 9:
			return 232;
		case 10:
		case 11:
		case 12:
		case 13:
		case 14:
		case 15:
			return 0;
		case 16:
			return 203;
		case 17:
		case 18:
		case 19:
			break;
		case 20:
			return 46;
		case 21:
			return 45;
		case 22:
			return 232;
		case 23:
		case 24:
		case 25:
		case 26:
		case 27:
		case 29:
			return 0;
		case 28:
			return 47;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Follows the case layout of MmiTypToLannerelWriteBefDtSr and gives 129 wherever that method
	/// gives a nonzero code. The exception is 56, which has no entry here and gives -1111.
	/// </summary>
	internal static int MmiTypToLannerelWriteBefAtSr(int MmiTyp, [MarshalAs(UnmanagedType.U1)] bool ReadOnlyGeraet)
	{
		switch (MmiTyp - 40)
		{
		case 0:
		case 1:
			return 129;
		case 2:
		case 3:
			return 0;
		case 4:
			return (byte)((ReadOnlyGeraet != true) ? 1 : 0) != 0 ? 129 : 0;
		case 5:
		case 7:
			return 0;
		case 6:
			return (byte)((ReadOnlyGeraet != true) ? 1 : 0) != 0 ? 129 : 0;
		case 8:
		case 9:
			return 129;
		case 10:
		case 11:
		case 12:
		case 13:
		case 14:
		case 15:
			return 0;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		case 20:
		case 21:
			return 129;
		case 22:
			return 129;
		case 23:
		case 24:
		case 25:
		case 26:
		case 27:
		case 29:
			return 0;
		case 28:
			return 129;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Matches exact MmiTyp values rather than an offset: 44 gives 20, 60 gives 46, 61 gives 45, 68
	/// gives 47, and anything else gives -1111.
	/// </summary>
	internal static int MmiTypToVdewWriteBefDtSr(int MmiTyp)
	{
		switch (MmiTyp)
		{
		case 44:
			return 20;
		case 60:
			return 46;
		case 61:
			return 45;
		case 68:
			return 47;
		default:
			return -1111;
		}
	}

	/// <summary>
	/// Every listed type gives 140 except 52, which gives 0; 56 to 59 and out-of-range values give
	/// -1111.
	/// </summary>
	internal static int MmiTypToLannerelReadBefDtSr(int MmiTyp)
	{
		switch (MmiTyp - 40)
		{
		case 0:
		case 1:
		case 2:
		case 3:
		case 4:
		case 5:
		case 6:
		case 7:
		case 8:
		case 9:
		case 10:
		case 11:
			return 140;
		case 12:
			return 0;
		case 13:
		case 14:
		case 15:
			return 140;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		case 20:
		case 21:
		case 22:
		case 23:
		case 24:
		case 25:
		case 26:
		case 27:
		case 28:
		case 29:
			return 140;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Four outcomes. Code 1 is for 40 to 43, 48, 49, 52, 53, 60, 61 and 68. Code 2 is for 44 to
	/// 47, 50, 51, 55, 62 to 67 and 69. Code 0 is for 54, and -1111 is for 56 to 59 and anything
	/// outside 40 to 69.
	/// </summary>
	internal static int MmiTypToAdressCodeUr(int MmiTyp)
	{
		switch (MmiTyp - 40)
		{
		case 0:
		case 1:
		case 2:
		case 3:
		case 8:
		case 9:
		case 12:
		case 13:
		case 20:
		case 21:
		case 28:
			return 1;
		case 4:
		case 5:
		case 6:
		case 7:
		case 10:
		case 11:
		case 15:
		case 22:
		case 23:
		case 24:
		case 25:
		case 26:
		case 27:
		case 29:
			return 2;
		case 14:
			return 0;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// Code 2 is for 60, 61 and 68, code 0 is for 54, and -1111 is for 56 to 59 and out-of-range
	/// values. The remaining listed types give 1, except 44, where the flags decide: read-only
	/// gives 1, and otherwise LannerelWriteTel false gives 2 and true gives 1.
	/// </summary>
	internal static int MmiTypToAdressCodeSr(int MmiTyp, [MarshalAs(UnmanagedType.U1)] bool ReadOnlyGeraet, [MarshalAs(UnmanagedType.U1)] bool LannerelWriteTel)
	{
		switch (MmiTyp - 40)
		{
		case 0:
		case 1:
		case 2:
		case 3:
		case 5:
		case 6:
		case 7:
		case 8:
		case 9:
		case 10:
		case 11:
		case 12:
		case 13:
		case 15:
		case 22:
		case 23:
		case 24:
		case 25:
		case 26:
		case 27:
		case 29:
			return 1;
		case 4:
			if (ReadOnlyGeraet == true)
			{
				return 1;
			}
			// At this point ReadOnlyGeraet is false, so only LannerelWriteTel decides between 2 and 1.
			return (byte)((LannerelWriteTel != true) ? 1 : 0) != 0 ? 2 : 1;
		case 14:
			return 0;
		case 20:
		case 21:
		case 28:
			return 2;
		case 16:
		case 17:
		case 18:
		case 19:
			break;
		default:
			return -1111;
		}
		return -1111;
	}

	/// <summary>
	/// The BinFileRead methods reinterpret the bytes at ListePtr in the machine's byte order
	/// (little-endian on x86 and x64) and do not advance the pointer, so the caller steps ListePtr
	/// by the size it read. For example, bytes 0x34 0x12 read as a word give 0x1234.
	/// </summary>
	internal unsafe static int BinFileReadLongint(byte* ListePtr)
	{
		return *(int*)ListePtr;
	}

	internal unsafe static ushort BinFileReadWord(byte* ListePtr)
	{
		return *(ushort*)ListePtr;
	}

	internal unsafe static short BinFileReadShortInt(byte* ListePtr)
	{
		return *(short*)ListePtr;
	}

	internal unsafe static float BinFileReadFloat(byte* ListePtr)
	{
		return *(float*)ListePtr;
	}

	internal unsafe static byte BinFileReadByte(byte* ListePtr)
	{
		return *ListePtr;
	}

	internal unsafe static sbyte BinFileReadChar(byte* ListePtr)
	{
		return *(sbyte*)ListePtr;
	}

	/// <summary>
	/// Any nonzero byte counts as true, not only 1.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool BinFileReadbool(byte* ListePtr)
	{
		bool result;
		if (*ListePtr != 0)
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	/// <summary>
	/// Busy-waits, keeping the CPU occupied, until clock() has advanced by DelayTime ticks. The end
	/// time is computed once, and a DelayTime above int.MaxValue turns negative through the cast,
	/// so the method returns at once.
	/// </summary>
	internal static void TimeDelay(uint DelayTime)
	{
		int endTime = clock() + (int)DelayTime;
		while (clock() < endTime)
		{
		}
	}

	/// <summary>
	/// Uses memmove, so the source and destination may overlap; returns _First1.
	/// </summary>
	internal unsafe static sbyte* CopyCharsMove(sbyte* _First1, sbyte* _First2, ulong _Count)
	{
		return (sbyte*)memmove(_First1, _First2, _Count);
	}

	internal static ulong IdentityLength(ulong _Len)
	{
		return _Len;
	}

	internal unsafe static std.allocator* AssignAllocatorFromString(std.basic_string* self, std.allocator* allocator)
	{
		return allocator;
	}

	internal unsafe static std.allocator* IdentityAllocatorPtr(std.allocator* self)
	{
		return self;
	}

	internal unsafe static std.allocator* IdentityAllocatorArg(std.allocator* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// A value that is 0 or has the top bit set (non-positive as int) passes through unchanged. Any
	/// other value keeps its low 16 bits and gains 0x80070000: 5 becomes 0x80070005, and 0x12345
	/// becomes 0x80072345.
	/// </summary>
	internal static int HRESULT_FROM_WIN32(uint x)
	{
		uint result;
		if ((int)x <= 0)
		{
			result = x;
		}
		else
		{
			result = ((x & 0xFFFFu) | 0x80070000u);
		}
		return (int)result;
	}

	/// <summary>
	/// Multiplies in 64 bits so that overflow can be detected. 65536 * 65536 = 4294967296 exceeds
	/// uint.MaxValue, so the fixed error code is returned and *piResult is left untouched;
	/// otherwise the product is written and 0 is returned. The other checked helpers share this
	/// error code and also leave the output alone on failure.
	/// </summary>
	internal unsafe static int MultiplyUintChecked(uint* piResult, uint iLeft, uint iRight)
	{
		ulong product = (ulong)iLeft * (ulong)iRight;
		if (product > uint.MaxValue)
		{
			return -2147024362;
		}
		*piResult = (uint)product;
		return 0;
	}

	/// <summary>
	/// Raises the exception with no arguments.
	/// </summary>
	internal unsafe static void RaiseFailure(uint dwExceptionCode, uint dwExceptionFlags)
	{
		RaiseException(dwExceptionCode, dwExceptionFlags, 0u, null);
	}

	internal unsafe static ATL.CAtlException* SetHresultValue(ATL.CAtlException* self, int hr)
	{
		*(int*)self = hr;
		return self;
	}

	internal unsafe static void ReleaseComCriticalSection(ATL.CComCriticalSection* self)
	{
	}

	/// <summary>
	/// Returns 0 on success. On failure it turns GetLastError into an HRESULT by the same rule as
	/// HRESULT_FROM_WIN32, so last error 8 becomes 0x80070008. The spin count and flags are both
	/// passed as 0.
	/// </summary>
	internal unsafe static int EnterComCriticalSection(ATL.CComCriticalSection* self)
	{
		uint lastError;
		int result = 0;
		if (TryEnterCriticalSectionSpin((_RTL_CRITICAL_SECTION*)self, 0u, 0u) == 0)
		{
			lastError = GetLastError();
			uint hresult;
			if ((int)lastError <= 0)
			{
				hresult = lastError;
			}
			else
			{
				hresult = ((lastError & 0xFFFFu) | 0x80070000u);
			}
			result = (int)hresult;
		}
		return result;
	}

	/// <summary>
	/// Always returns 0.
	/// </summary>
	internal unsafe static int DeleteComCriticalSection(ATL.CComCriticalSection* self)
	{
		DeleteCriticalSection((_RTL_CRITICAL_SECTION*)self);
		return 0;
	}

	/// <summary>
	/// A null BSTR yields null. Otherwise a new BSTR of the same byte length is allocated from the
	/// existing bytes, so the caller owns the copy and must free it.
	/// </summary>
	internal unsafe static char* CopyComBstr(ATL.CComBSTR* self)
	{
		void* ptr = *(void**)self;
		if (ptr == null)
		{
			return null;
		}
		if (ptr != null)
		{
			return SysAllocStringByteLen(*(sbyte**)self, SysStringByteLen((char*)ptr));
		}
		return SysAllocStringByteLen(null, 0u);
	}

	/// <summary>
	/// Only a null pointer counts as empty; an allocated zero-length BSTR is not empty here.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsComBstrEmpty(ATL.CComBSTR* self)
	{
		return *(void**)self == null;
	}

	internal unsafe static int CopyVariant(ATL.CComVariant* self, tagVARIANT* pSrc)
	{
		return VariantCopy((tagVARIANT*)self, pSrc);
	}

	/// <summary>
	/// Transfers ownership: the source handle is cleared before self receives it, so afterwards
	/// only one CHandle holds it. Any handle self held before is overwritten without being closed.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.CHandle* MoveComHandle(ATL.CHandle* self, ATL.CHandle* h)
	{
		void* ptr = *(void**)h;
		*(long*)h = 0L;
		*(void**)self = ptr;
		return self;
	}

	internal unsafe static void SetComHandle(ATL.CHandle* self, void* h)
	{
		*(void**)self = h;
	}

	/// <summary>
	/// Returns the handle and clears the field, so the caller becomes responsible for closing it.
	/// </summary>
	internal unsafe static void* DetachComHandle(ATL.CHandle* self)
	{
		void* result = *(void**)self;
		*(long*)self = 0L;
		return result;
	}

	internal unsafe static ATL.CAtlReleaseManagedClassFactories* IdentityAtlReleaseManager(ATL.CAtlReleaseManagedClassFactories* self)
	{
		return self;
	}

	/// <summary>
	/// Registers AtExitHandler through _atexit_m; _initatexit_m is what sets up that exit list.
	/// </summary>
	internal unsafe static void RegisterAtExitHandler()
	{
		_atexit_m((delegate*<void>)(&AtExitHandler));
	}

	internal unsafe static void InitNilStringData(ATL.CNilStringData* self, ATL.IAtlStringMgr* pMgr)
	{
		*(void**)self = pMgr;
	}

	internal unsafe static ATL.IAtlStringMgr* CastStringMgrToInterface(ATL.CAtlStringMgr* self)
	{
		return (ATL.IAtlStringMgr*)self;
	}

	internal static void EmptyStaticInit()
	{
	}

	internal unsafe static void ReleaseStringMgr(ATL.CAtlStringMgr* self)
	{
	}

	/// <summary>
	/// Both initialiser forms run InitStringManager; the pointer form also returns self.
	/// </summary>
	internal unsafe static ATL.ATLImplementationDetails.CAtlStringMgrStaticInitializer* InitStaticInitializer(ATL.ATLImplementationDetails.CAtlStringMgrStaticInitializer* self)
	{
		InitStringManager();
		return self;
	}

	internal unsafe static void InitStaticInitializerVoid()
	{
		InitStringManager();
	}

	/// <summary>
	/// Stores the current time from _time64(null) as 64-bit seconds since the epoch.
	/// </summary>
	internal unsafe static ATL.CTime* InitTimeNow(ATL.CTime* self)
	{
		*(long*)self = _time64(null);
		return self;
	}

	internal unsafe static ATL.CTime* InitTimeFromValue(ATL.CTime* self, long time)
	{
		*(long*)self = time;
		return self;
	}

	[SpecialName]
	internal unsafe static ATL.CFileTimeSpan* AssignFileTimeSpan(ATL.CFileTimeSpan* self, ATL.CFileTimeSpan* span)
	{
		*(long*)self = *(long*)span;
		return self;
	}

	internal unsafe static std.basic_string* AppendChar(std.basic_string* self, sbyte _Ch)
	{
		PushBackChar(self, _Ch);
		return self;
	}

	/// <summary>
	/// The string's first field points at its characters, and the CStringData header sits 24 bytes
	/// before them, so a buffer at 0x1018 gives a header at 0x1000.
	/// </summary>
	internal unsafe static ATL.CStringData* GetStringDataFromBuffer(ATL.CSimpleStringT* self)
	{
		return (ATL.CStringData*)((ulong)(*(long*)self) - 24uL);
	}

	internal static void ThrowStringOverflow()
	{
		ThrowHresult(-2147024882);
	}

	/// <summary>
	/// nChars is widened to ulong, and CopyMemoryChecked bounds the copy by nDestLen.
	/// </summary>
	internal unsafe static void CopyStringChars(sbyte* pchDest, ulong nDestLen, sbyte* pchSrc, int nChars)
	{
		CopyMemoryChecked(pchDest, nDestLen, pchSrc, (ulong)nChars);
	}

	/// <summary>
	/// Tests the headroom before adding, so the sum never wraps. With tLeft = ulong.MaxValue - 1
	/// and tRight = 2, the headroom of 1 is below 2, so the error code is returned.
	/// </summary>
	internal unsafe static int AddUlongChecked(ulong* ptResult, ulong tLeft, ulong tRight)
	{
		if (ulong.MaxValue - tLeft < tRight)
		{
			return -2147024362;
		}
		*(long*)ptResult = (long)(tLeft + tRight);
		return 0;
	}

	/// <summary>
	/// CategoryHandle01 through CategoryHandle23 all ignore the category name and return self
	/// unchanged.
	/// </summary>
	internal unsafe static ATL.TraceCategory01* CategoryHandle01(ATL.TraceCategory01* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory02* CategoryHandle02(ATL.TraceCategory02* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory03* CategoryHandle03(ATL.TraceCategory03* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory04* CategoryHandle04(ATL.TraceCategory04* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory05* CategoryHandle05(ATL.TraceCategory05* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory06* CategoryHandle06(ATL.TraceCategory06* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory07* CategoryHandle07(ATL.TraceCategory07* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory08* CategoryHandle08(ATL.TraceCategory08* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory09* CategoryHandle09(ATL.TraceCategory09* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory10* CategoryHandle10(ATL.TraceCategory10* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory11* CategoryHandle11(ATL.TraceCategory11* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory12* CategoryHandle12(ATL.TraceCategory12* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory13* CategoryHandle13(ATL.TraceCategory13* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory14* CategoryHandle14(ATL.TraceCategory14* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory15* CategoryHandle15(ATL.TraceCategory15* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory16* CategoryHandle16(ATL.TraceCategory16* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory17* CategoryHandle17(ATL.TraceCategory17* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory18* CategoryHandle18(ATL.TraceCategory18* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory19* CategoryHandle19(ATL.TraceCategory19* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory20* CategoryHandle20(ATL.TraceCategory20* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory21* CategoryHandle21(ATL.TraceCategory21* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory22* CategoryHandle22(ATL.TraceCategory22* self, sbyte* pszCategoryName)
	{
		return self;
	}

	internal unsafe static ATL.TraceCategory23* CategoryHandle23(ATL.TraceCategory23* self, sbyte* pszCategoryName)
	{
		return self;
	}

	/// <summary>
	/// Delegates to ReleaseBuffer.
	/// </summary>
	internal unsafe static void ReleaseHeapBufferPtr(ATL.HeapBufferPtr* self)
	{
		ReleaseBuffer(self);
	}

	/// <summary>
	/// Zero is handled first because the check divides by tLeft; with tLeft 0 the result is 0 for
	/// any tRight. Otherwise ulong.MaxValue / tLeft is the largest tRight that fits: for tLeft =
	/// 2^32 that is 2^32 - 1, so tRight = 2^32 fails.
	/// </summary>
	internal unsafe static int MultiplyUlongChecked(ulong* ptResult, ulong tLeft, ulong tRight)
	{
		if (tLeft == 0)
		{
			*(long*)ptResult = 0L;
			return 0;
		}
		if (ulong.MaxValue / tLeft < tRight)
		{
			return -2147024362;
		}
		*(long*)ptResult = (long)(tLeft * tRight);
		return 0;
	}

	/// <summary>
	/// Tests headroom against int.MaxValue: tLeft = int.MaxValue - 1 with tRight = 2 leaves
	/// headroom 1, so the error code is returned.
	/// </summary>
	internal unsafe static int AddIntChecked(int* ptResult, int tLeft, int tRight)
	{
		if (int.MaxValue - tLeft < tRight)
		{
			return -2147024362;
		}
		*ptResult = tLeft + tRight;
		return 0;
	}

	/// <summary>
	/// Rounds n up to a multiple of nAlign, which must be a power of two for the mask to work. With
	/// n = 13 and nAlign = 8 the calculation is 20 &amp; ~7 = 16, and an exact multiple such as 16
	/// stays 16.
	/// </summary>
	internal static int AlignUp(int n, uint nAlign)
	{
		return n + (int)nAlign - 1 & ~((int)nAlign - 1);
	}

	/// <summary>
	/// Applies the same headroom test as AddUlongChecked to 32-bit unsigned values.
	/// </summary>
	internal unsafe static int AddUintChecked(uint* ptResult, uint tLeft, uint tRight)
	{
		if (uint.MaxValue - tLeft < tRight)
		{
			return -2147024362;
		}
		*(int*)ptResult = (int)(tLeft + tRight);
		return 0;
	}

	/// <summary>
	/// Keeps both exceptions, with the primary one as innerException, so neither is lost when the
	/// cleanup itself fails.
	/// </summary>
	internal static void ThrowHandlerFailure(Exception innerException, Exception nestedException)
	{
		throw new UninitializerSupport.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	internal static void ThrowModuleLoadFailure(string errorMessage)
	{
		throw new UninitializerSupport.ModuleLoadException(errorMessage);
	}

	internal static void ThrowModuleLoadFailure(string errorMessage, Exception innerException)
	{
		throw new UninitializerSupport.ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// FailUnloadRegistration uses this to register OnModuleUnload.
	/// </summary>
	internal static void RegisterUninitializer(EventHandler handler)
	{
		UninitializerSupport.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	/// <summary>
	/// True only when __scrt_native_dllmain_reason is greater than 1.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool __scrt_is_safe_for_managed_code()
	{
		int result;
		if (__scrt_native_dllmain_reason > 1)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return result != 0;
	}

	/// <summary>
	/// Keeps a boxed value alive and returns 0; cookie is not read.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static int KeepModuleAlive(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	/// <summary>
	/// True when a per-process part exists but is not initialised, or when a native part exists, is
	/// not initialised and the native startup state is still uninitialized; false otherwise.
	/// </summary>
	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ShouldRunShutdown()
	{
		int result;
		if ((HasPerProcess() && !InitializedPerProcess) || (HasNative() && !InitializedNative && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized))
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool GetInitFlag()
	{
		return Entered;
	}

	/// <summary>
	/// Each Reset method returns one piece of load or unload state to its starting value.
	/// </summary>
	internal static void ResetUnloadRequested()
	{
		UnloadRequested = 0;
	}

	internal static void ResetUnloadGuard()
	{
		UnloadGuard = 0;
	}

	internal static void ResetLoadPending()
	{
		IsLoadPending = false;
	}

	internal static void ResetExitProgress()
	{
		ExitProgress = UninitializerSupport.Progress.NotStarted;
	}

	internal static void ResetStartupProgress()
	{
		StartupProgress = UninitializerSupport.Progress.NotStarted;
	}

	internal static void ResetThreadProgress()
	{
		ThreadProgress = UninitializerSupport.Progress.NotStarted;
	}

	internal static void ResetShutdownProgress()
	{
		ShutdownProgress = UninitializerSupport.Progress.NotStarted;
	}

	/// <summary>
	/// The message is stored before InitializeDefaultDomain runs, so if that call throws, any later
	/// reader of the message, such as the catch in LoadModuleGuarded, sees this text.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static void FailAppDomainInit(UninitializerSupport.LanguageSupport* self)
	{
		SetModuleErrorMessage((StringGcRoot*)self, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		InitializeDefaultDomain();
	}

	/// <summary>
	/// Follows the same pattern for registering OnModuleUnload: the message is set first, then the
	/// registration runs.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void FailUnloadRegistration(UninitializerSupport.LanguageSupport* self)
	{
		SetModuleErrorMessage((StringGcRoot*)self, "The C++ module failed to load during registration for the unload events.\n");
		RegisterUninitializer(OnModuleUnload);
	}

	[SecurityCritical]
	internal static void RunAppExitCallback()
	{
		_app_exit_callback();
	}

	/// <summary>
	/// Order matters. The exit callback runs first, then the per-process flag is cleared. _cexit
	/// runs only if native startup was done from the static constructor, and in that case the
	/// startup state and that flag are reset too. InitializedNative is cleared in every case, and
	/// the result is always 0.
	/// </summary>
	[SecurityCritical]
	internal unsafe static int RunShutdownCallbacks(void* cookie)
	{
		_exit_callback();
		InitializedPerProcess = false;
		if (InitializedNativeFromCctor)
		{
			_cexit();
			__scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
			InitializedNativeFromCctor = false;
		}
		InitializedNative = false;
		return 0;
	}

	/// <summary>
	/// Runs the shutdown work only after UnloadRequested is set, and only once until UnloadGuard is
	/// reset: Interlocked.Exchange lets exactly one caller see 0. DomainCount is decremented before
	/// the exit callback runs, and only the caller that brings the count to 0 uninitialises the
	/// default domain.
	/// </summary>
	[PrePrepareMethod]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal static void OnModuleUnload(object sender, EventArgs e)
	{
		if (UnloadRequested != 0 && Interlocked.Exchange(ref UnloadGuard, 1) == 0)
		{
			bool lastDomain = Interlocked.Decrement(ref DomainCount) == 0;
			RunAppExitCallback();
			if (lastDomain)
			{
				UninitializeDefaultDomain();
			}
		}
	}

	/// <summary>
	/// Undoes the DomainCount increment made by LoadModuleGuarded and runs the same exit path as
	/// OnModuleUnload. An exception from that cleanup becomes a ModuleLoadExceptionHandlerException
	/// that carries both the original exception and the new one.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal unsafe static void HandleLoadFailure(UninitializerSupport.LanguageSupport* self, Exception innerException)
	{
		try
		{
			bool lastDomain = Interlocked.Decrement(ref DomainCount) == 0;
			RunAppExitCallback();
			if (lastDomain)
			{
				UninitializeDefaultDomain();
			}
		}
		catch (Exception nestedException)
		{
			ThrowHandlerFailure(innerException, nestedException);
		}
	}

	/// <summary>
	/// Gives self a GC handle with no target. SetModuleErrorMessage and GetModuleErrorMessage need
	/// this handle, and DisposeLanguageSupport frees it.
	/// </summary>
	[SecurityCritical]
	internal unsafe static UninitializerSupport.LanguageSupport* InitLanguageSupport(UninitializerSupport.LanguageSupport* self)
	{
		AllocGcHandle((StringGcRoot*)self);
		return self;
	}

	[SecurityCritical]
	internal unsafe static void DisposeLanguageSupport(UninitializerSupport.LanguageSupport* self)
	{
		FreeGcHandle((StringGcRoot*)self);
	}

	/// <summary>
	/// The generic message is set first, so any failure reports at least that text, unless a later
	/// step replaces it.
	/// </summary>
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal unsafe static void LoadModuleGuarded(UninitializerSupport.LanguageSupport* self)
	{
		bool allocated = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetModuleErrorMessage((StringGcRoot*)self, "The C++ module failed to load.\n");
			// The increment sits in the finally block of an empty try inside a constrained region,
			// so it cannot be interrupted halfway; allocated records that it happened.
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref DomainCount);
				allocated = true;
			}
			InitializeCore(self);
		}
		catch (Exception innerException)
		{
			// The domain count is undone only if it was incremented. The exception is then always
			// rethrown as ModuleLoadException, with whatever message the handle holds at that
			// moment.
			if (allocated)
			{
				HandleLoadFailure(self, innerException);
			}
			ThrowModuleLoadFailure(GetModuleErrorMessage((StringGcRoot*)self), innerException);
		}
	}

	/// <summary>
	/// The first 8 bytes of a StringGcRoot hold the GCHandle's IntPtr. The handle is rebuilt from
	/// that value and its target is read as a string, which is null when nothing was set.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static string GetModuleErrorMessage(StringGcRoot* self)
	{
		IntPtr value = new IntPtr(*(void**)self);
		GCHandle handle = (GCHandle)value;
		return (string)handle.Target;
	}

	/// <summary>
	/// Replaces the target of the existing handle instead of allocating a new one, so AllocGcHandle
	/// must have run first.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static StringGcRoot* SetModuleErrorMessage(StringGcRoot* self, string t)
	{
		IntPtr value = new IntPtr(*(void**)self);
		GCHandle handle = (GCHandle)value;
		handle.Target = t;
		return self;
	}

	/// <summary>
	/// Frees the handle and zeroes its slot, so the stored value no longer refers to a live handle.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void FreeGcHandle(StringGcRoot* self)
	{
		IntPtr value = new IntPtr(*(void**)self);
		GCHandle handle = (GCHandle)value;
		handle.Free();
		*(long*)self = 0L;
	}

	/// <summary>
	/// Allocates a normal handle with a null target and stores its IntPtr in the first field.
	/// </summary>
	[SecuritySafeCritical]
	[DebuggerStepThrough]
	internal unsafe static StringGcRoot* AllocGcHandle(StringGcRoot* self)
	{
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(void**)self = intPtr.ToPointer();
		return self;
	}

	/// <summary>
	/// Widens count to ulong and forwards to the overload that takes an unsigned count.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal unsafe static void __ehvec_dtor(void* ptr, ulong size, int count, delegate*<void*, void> destructor)
	{
		__ehvec_dtor(ptr, size, (ulong)count, destructor);
	}

	/// <summary>
	/// Returns the stored handle boxed as a GCHandle, or null when FlsValueHandle is null.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static ValueType GetModuleValueHandle()
	{
		if (FlsValueHandle != null)
		{
			IntPtr intPtr = new IntPtr(FlsValueHandle);
			return GCHandle.FromIntPtr(intPtr);
		}
		return null;
	}

	/// <summary>
	/// FlsValueHandle is cleared before SetModuleValueCore stores the new value.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void SetModuleValue(object value)
	{
		FlsValueHandle = null;
		SetModuleValueCore(value);
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasModuleValue()
	{
		int result;
		if (GetModuleValue() == null)
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return result != 0;
	}

	/// <summary>
	/// The first acquire creates a fresh lock object and resets LockCount; later calls only raise
	/// the count. DecrementLockDepth clears the object when the count returns to 0, so every
	/// acquire must be paired with a release.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void IncrementLockDepth()
	{
		if (!HasModuleValue())
		{
			// This new object becomes the monitor target for EnterModuleLock and ExitModuleLock.
			SetModuleValue(new object());
			LockCount = 0;
		}
		LockCount++;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void DecrementLockDepth()
	{
		LockCount += -1;
		if (LockCount == 0)
		{
			ClearModuleValue();
		}
	}

	/// <summary>
	/// If GetModuleValue returns null, Monitor.Enter throws ArgumentNullException;
	/// TryEnterModuleLock checks for an object first.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void EnterModuleLock()
	{
		Monitor.Enter(GetModuleValue());
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void ExitModuleLock()
	{
		Monitor.Exit(GetModuleValue());
	}

	/// <summary>
	/// Enters only when a lock object exists and reports whether it did, so the caller knows
	/// whether a matching exit is needed.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryEnterModuleLock()
	{
		bool result = false;
		if (HasModuleValue())
		{
			EnterModuleLock();
			result = true;
		}
		return result;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryExitModuleLock()
	{
		bool result = false;
		if (HasModuleValue())
		{
			ExitModuleLock();
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Increments the depth and reports whether a lock object is now present; _initatexit_m and
	/// _initatexit_app_domain set up their lists only when it is.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool AcquireModuleLock()
	{
		IncrementLockDepth();
		return HasModuleValue();
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void ReleaseModuleLock()
	{
		DecrementLockDepth();
	}

	/// <summary>
	/// Allocates a 256-byte block, which holds 32 function pointers of 8 bytes each, and stores its
	/// encoded address as both begin and end, so the list starts empty with capacity 32. Returns 1
	/// when the list was set up and 0 when the lock reports no object.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static int _initatexit_m()
	{
		bool expected = true;
		int result = 0;
		if (AcquireModuleLock() == expected)
		{
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			ExitListBegin = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			ExitListEnd = ExitListBegin;
			ExitListSize = 32uL;
			result = 1;
		}
		return result;
	}

	/// <summary>
	/// Performs the same setup for the app-domain list, but returns 1 whether or not the list was
	/// set up.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static int _initatexit_app_domain()
	{
		bool expected = true;
		if (AcquireModuleLock() == expected)
		{
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			__onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32uL;
		}
		return 1;
	}

	/// <summary>
	/// Takes the module of the ThisModule type, which is used to resolve tokens against this
	/// assembly's own metadata.
	/// </summary>
	[DebuggerStepThrough]
	internal static ModuleHandle GetThisModuleHandle()
	{
		return typeof(UninitializerSupport.ThisModule).Module.ModuleHandle;
	}

	/// <summary>
	/// Takes the pointer value as a metadata method token, resolves it against this module, and
	/// returns the method's native entry point, so callers get a pointer they can call directly.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
	{
		ModuleHandle moduleHandle = GetThisModuleHandle();
		RuntimeMethodHandle method = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
		IntPtr functionPointer = method.GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}
}
