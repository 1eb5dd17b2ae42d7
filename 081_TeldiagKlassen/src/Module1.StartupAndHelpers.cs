using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// The rest of Module1: the result-file helpers, the string helpers of the data-model code, the
/// message pump, and the start-up and exit bookkeeping of the C++ runtime for this module (the
/// exit lists, the module lock value and the load stages).
/// </summary>
internal partial class Module1
{
	internal enum __scrt_native_startup_state
	{
		uninitialized,
		initializing,
		initialized
	}

	/// <summary>
	/// 1 when the device of the running memory dump was found in the device list, 0 when not.
	/// </summary>
	internal static int PG88GeraeteTyp;

	internal static int DomainCount;

	/// <summary>
	/// Guards the thread-safe initialisation of function statics (_Init_thread_lock ... notify).
	/// </summary>
	internal static readonly object InitThreadLock = new object();

	internal static bool Entered;

	internal static bool InitializedPerProcess;

	internal static bool InitializedNative;

	internal static bool InitializedNativeFromCctor;

	internal static uint __scrt_native_dllmain_reason = uint.MaxValue;

	internal static __scrt_native_startup_state __scrt_current_native_startup_state;

	internal unsafe static delegate*<void>* ExitListBegin;

	internal unsafe static delegate*<void>* ExitListEnd;

	internal static ulong ExitListSize;

	// ---------------------------------------------------------------- result file

	internal unsafe static void ConstructResultFile(ErgebnisDateiType* self, sbyte* Name)
	{
		self->Datei = null;
		strncpy(self->Name, Name, 1287uL);
		self->Name[1287] = 0;
	}

	/// <summary>
	/// 1 while the result file is open.
	/// </summary>
	internal unsafe static long IsResultFileOpen(ErgebnisDateiType* self)
	{
		return (self != null && self->Datei != null) ? 1L : 0L;
	}

	/// <summary>
	/// Closes the result file.
	/// </summary>
	internal unsafe static void CloseResultFile(ErgebnisDateiType* self)
	{
		fclose(self->Datei);
		self->Datei = null;
	}

	/// <summary>
	/// Destructor of the result file: closes it when it is still open.
	/// </summary>
	internal unsafe static void DestructResultFile(ErgebnisDateiType* self)
	{
		ReleaseResultFile(self);
	}

	/// <summary>
	/// End of a procedure: the result file is closed if one was opened.
	/// </summary>
	internal unsafe static void CloseResultFileIfOpen(ErgebnisDateiType* self)
	{
		if (IsResultFileOpen(self) == 1L)
		{
			CloseResultFile(self);
		}
	}

	internal unsafe static void ReleaseResultFile(ErgebnisDateiType* self)
	{
		if (self->Datei != null)
		{
			CloseResultFile(self);
		}
	}

	// ---------------------------------------------------------------- strings and files

	/// <summary>
	/// Writes the value as upper-case hex digits (at least two) and a terminating zero; returns the
	/// number of digits.
	/// </summary>
	internal unsafe static int IntToHexString(int Zahl, sbyte* HexWertString)
	{
		string text = Zahl.ToString("X2");
		for (int i = 0; i < text.Length; i++)
		{
			HexWertString[i] = (sbyte)text[i];
		}
		HexWertString[text.Length] = 0;
		return text.Length;
	}

	/// <summary>
	/// A spontaneous-message type is valid when it names an MMI type that has a data unit.
	/// </summary>
	internal unsafe static bool DatModCheckSpontanTyp(sbyte* HelpString)
	{
		return MmiTypToSpontanMldDtUr(atoi(HelpString)) != -1111;
	}

	internal unsafe static void DeleteBlanksEnd(sbyte* ZeileString)
	{
		int length = 0;
		while (ZeileString[length] != 0)
		{
			length++;
		}
		while (length > 0 && (ZeileString[length - 1] == 32 || ZeileString[length - 1] == 9 || ZeileString[length - 1] == 10 || ZeileString[length - 1] == 13))
		{
			length--;
			ZeileString[length] = 0;
		}
	}

	internal unsafe static void DeleteBlanksAnf(sbyte* ZeileString)
	{
		int start = 0;
		while (ZeileString[start] == 32 || ZeileString[start] == 9)
		{
			start++;
		}
		if (start > 0)
		{
			int i = 0;
			do
			{
				ZeileString[i] = ZeileString[i + start];
			}
			while (ZeileString[i++] != 0);
		}
	}

	internal unsafe static int GetFileSize(sbyte* Dateiname)
	{
		return (int)new FileInfo(new string(Dateiname)).Length;
	}

	/// <summary>
	/// Empties the thread's window message queue, so the user interface stays responsive during
	/// long transfers.
	/// </summary>
	internal unsafe static void ReadMessageBuf()
	{
		tagMSG msg;
		while (PeekMessageA(&msg, null, 0u, 0u, 1u) != 0)
		{
			TranslateMessage(&msg);
			DispatchMessageA(&msg);
		}
	}

	/// <summary>
	/// Appends one character to a native string (pointer or 16-byte inline buffer, then size and
	/// capacity), growing its buffer when it is full.
	/// </summary>
	internal unsafe static void PushBackChar(std.basic_string* self, sbyte _Ch)
	{
		ulong* size = (ulong*)((byte*)self + 16);
		ulong* capacity = (ulong*)((byte*)self + 24);
		if (*size >= *capacity)
		{
			ulong newCapacity = Math.Max(*capacity * 2 + 1, 31uL);
			sbyte* buffer = (sbyte*)@new(newCapacity + 1);
			sbyte* old = (*capacity >= 16) ? *(sbyte**)self : (sbyte*)self;
			Buffer.MemoryCopy(old, buffer, newCapacity + 1, *size);
			if (*capacity >= 16)
			{
				delete(old, *capacity + 1);
			}
			*(sbyte**)self = buffer;
			*capacity = newCapacity;
		}
		sbyte* data = (*capacity >= 16) ? *(sbyte**)self : (sbyte*)self;
		data[*size] = _Ch;
		*size += 1;
		data[*size] = 0;
	}

	internal unsafe static void CopyMemoryChecked(sbyte* pchDest, ulong nDestLen, sbyte* pchSrc, ulong nCount)
	{
		if (nCount > nDestLen)
		{
			ThrowHresult(-2147024809);
		}
		Buffer.MemoryCopy(pchSrc, pchDest, nDestLen, nCount);
	}

	internal static void ThrowHresult(int hr)
	{
		Marshal.ThrowExceptionForHR(hr);
	}

	internal unsafe static void ReleaseBuffer(ATL.HeapBufferPtr* self)
	{
		void* buffer = *(void**)self;
		if (buffer != null)
		{
			FreeBlock(buffer);
			*(void**)self = null;
		}
	}

	/// <summary>
	/// Large blocks come from the same heap as small ones here.
	/// </summary>
	internal unsafe static void* AllocateAligned(ulong _Bytes)
	{
		return @new(_Bytes);
	}

	/// <summary>
	/// The ATL string manager lives in native code; nothing of it is set up from managed code.
	/// </summary>
	internal static void InitStringManager()
	{
	}

	// ---------------------------------------------------------------- module start-up and exit

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasPerProcess()
	{
		return ExitListSize != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasNative()
	{
		return __scrt_current_native_startup_state != __scrt_native_startup_state.uninitialized;
	}

	internal unsafe static void InitializeDefaultDomain()
	{
		_initatexit_m();
		InitializedPerProcess = true;
	}

	internal static void UninitializeDefaultDomain()
	{
		if (InitializedPerProcess)
		{
			_exit_callback();
			InitializedPerProcess = false;
		}
	}

	/// <summary>
	/// The load stages in order; each names itself first, so a failure reports where it happened.
	/// </summary>
	internal unsafe static void InitializeCore(UninitializerSupport.LanguageSupport* self)
	{
		FailAppDomainInit(self);
		FailUnloadRegistration(self);
		UnloadRequested = 1;
		Entered = true;
	}

	internal static void AtExitHandler()
	{
		InitStringManager();
	}

	/// <summary>
	/// Adds a function to the per-process exit list, doubling the list when it is full.
	/// </summary>
	internal unsafe static int _atexit_m(delegate*<void> func)
	{
		if (ExitListSize == 0)
		{
			_initatexit_m();
		}
		delegate*<void>* begin = (delegate*<void>*)DecodePointer(ExitListBegin);
		delegate*<void>* end = (delegate*<void>*)DecodePointer(ExitListEnd);
		ulong count = (ulong)(end - begin);
		if (count >= ExitListSize)
		{
			IntPtr grown = Marshal.ReAllocHGlobal(new IntPtr(begin), new IntPtr((long)(ExitListSize * 2 * (ulong)sizeof(void*))));
			begin = (delegate*<void>*)grown.ToPointer();
			end = begin + count;
			ExitListSize *= 2;
			ExitListBegin = (delegate*<void>*)EncodePointer(begin);
		}
		*end = func;
		ExitListEnd = (delegate*<void>*)EncodePointer(end + 1);
		return 0;
	}

	/// <summary>
	/// Runs the per-process exit list, last entry first, and frees it.
	/// </summary>
	internal unsafe static void _exit_callback()
	{
		if (ExitListSize == 0)
		{
			return;
		}
		delegate*<void>* begin = (delegate*<void>*)DecodePointer(ExitListBegin);
		delegate*<void>* end = (delegate*<void>*)DecodePointer(ExitListEnd);
		while (--end >= begin)
		{
			(*end)();
		}
		Marshal.FreeHGlobal(new IntPtr(begin));
		ExitListBegin = null;
		ExitListEnd = null;
		ExitListSize = 0uL;
	}

	/// <summary>
	/// Runs the app domain's exit list, last entry first, and frees it.
	/// </summary>
	internal unsafe static void _app_exit_callback()
	{
		if (__exit_list_size_app_domain == 0)
		{
			return;
		}
		delegate*<void>* begin = (delegate*<void>*)DecodePointer(__onexitbegin_app_domain);
		delegate*<void>* end = (delegate*<void>*)DecodePointer(__onexitend_app_domain);
		while (--end >= begin)
		{
			(*end)();
		}
		Marshal.FreeHGlobal(new IntPtr(begin));
		__onexitbegin_app_domain = null;
		__onexitend_app_domain = null;
		__exit_list_size_app_domain = 0uL;
	}

	/// <summary>
	/// Destroys an array of count elements of the given size, last element first.
	/// </summary>
	internal unsafe static void __ehvec_dtor(void* ptr, ulong size, ulong count, delegate*<void*, void> destructor)
	{
		byte* element = (byte*)ptr + size * count;
		while (count-- > 0)
		{
			element -= size;
			destructor(element);
		}
	}

	internal unsafe static object GetModuleValue()
	{
		if (FlsValueHandle == null)
		{
			return null;
		}
		return GCHandle.FromIntPtr(new IntPtr(FlsValueHandle)).Target;
	}

	internal unsafe static void SetModuleValueCore(object value)
	{
		FlsValueHandle = GCHandle.ToIntPtr(GCHandle.Alloc(value)).ToPointer();
	}

	internal unsafe static void ClearModuleValue()
	{
		if (FlsValueHandle != null)
		{
			GCHandle.FromIntPtr(new IntPtr(FlsValueHandle)).Free();
			FlsValueHandle = null;
		}
	}
}
