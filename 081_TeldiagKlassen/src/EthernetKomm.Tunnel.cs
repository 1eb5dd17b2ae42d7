using System;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>
/// The rest of EthernetKomm: the tunnel library is loaded by name and its exports (OpenTunnel,
/// CloseTunnel, SetTimeouts, WriteBuffer, ReadBuffer) are called through their addresses.
/// </summary>
public partial class EthernetKomm
{
	/// <summary>
	/// Protocol number of IEC 60870-5-103 in the tunnel library.
	/// </summary>
	private const int ProtocolT103 = 2;

	private unsafe delegate* unmanaged[Stdcall]<uint, uint, sbyte*, int, uint, void*> openTunnel;

	private unsafe delegate* unmanaged[Stdcall]<void*, void> closeTunnel;

	private unsafe delegate* unmanaged[Stdcall]<void*, uint, uint, void> setTimeouts;

	private unsafe delegate* unmanaged[Stdcall]<void*, byte*, uint, uint*, int> writeBuffer;

	private unsafe delegate* unmanaged[Stdcall]<void*, byte*, uint, uint*, uint, int, uint*, int> readBuffer;

	[DllImport("KERNEL32.dll", CharSet = CharSet.Ansi, ExactSpelling = true, EntryPoint = "GetProcAddress")]
	private unsafe static extern void* GetProcAddress(HINSTANCE__* hModule, string procName);

	/// <summary>
	/// Loads the library from the program's folder; false when it or one of its exports is missing.
	/// </summary>
	private unsafe bool InitLibrary(string dllName)
	{
		IntPtr name = Marshal.StringToHGlobalAnsi(Commons.GetFullyQualifiedLibraryPath(dllName));
		try
		{
			libHandle = Module1.LoadLibraryA((sbyte*)name.ToPointer());
		}
		finally
		{
			Marshal.FreeHGlobal(name);
		}
		if (libHandle == null)
		{
			return false;
		}
		openTunnel = (delegate* unmanaged[Stdcall]<uint, uint, sbyte*, int, uint, void*>)GetProcAddress(libHandle, "OpenTunnel");
		closeTunnel = (delegate* unmanaged[Stdcall]<void*, void>)GetProcAddress(libHandle, "CloseTunnel");
		setTimeouts = (delegate* unmanaged[Stdcall]<void*, uint, uint, void>)GetProcAddress(libHandle, "SetTimeouts");
		writeBuffer = (delegate* unmanaged[Stdcall]<void*, byte*, uint, uint*, int>)GetProcAddress(libHandle, "WriteBuffer");
		readBuffer = (delegate* unmanaged[Stdcall]<void*, byte*, uint, uint*, uint, int, uint*, int>)GetProcAddress(libHandle, "ReadBuffer");
		return openTunnel != null && closeTunnel != null && setTimeouts != null && writeBuffer != null && readBuffer != null;
	}

	private unsafe bool OpenTunnel(string ipAddress, int deviceAddress, int bayAddress, int timeout, int tcpPort)
	{
		this.tcpPort = tcpPort;
		this.timeout = timeout;
		IntPtr ip = Marshal.StringToHGlobalAnsi(ipAddress);
		try
		{
			tunnelHandle = openTunnel((uint)deviceAddress, (uint)bayAddress, (sbyte*)ip.ToPointer(), ProtocolT103, (uint)tcpPort);
		}
		finally
		{
			Marshal.FreeHGlobal(ip);
		}
		if (tunnelHandle == null || tunnelHandle == (void*)(-1))
		{
			tunnelHandle = (void*)(-1);
			return false;
		}
		setTimeouts(tunnelHandle, (uint)timeout, (uint)timeout);
		return true;
	}

	public unsafe override int ReadString(byte[] buffer, int maxRead)
	{
		uint read = 0;
		uint timestamp = 0;
		fixed (byte* data = buffer)
		{
			if (readBuffer(tunnelHandle, data, (uint)maxRead, &read, (uint)timeout, 1, &timestamp) == 0)
			{
				throw new TimeoutException();
			}
		}
		FileStream copy = stream;
		if (copy != null)
		{
			copy.Write(buffer, 0, (int)read);
		}
		return (int)read;
	}

	public unsafe override int WriteString(byte[] buffer, int bytesToWrite)
	{
		uint written = 0;
		fixed (byte* data = buffer)
		{
			if (writeBuffer(tunnelHandle, data, (uint)bytesToWrite, &written) == 0)
			{
				throw new IOException("Tunnel write failed");
			}
		}
		FileStream copy = stream;
		if (copy != null)
		{
			copy.Write(buffer, 0, (int)written);
		}
		return (int)written;
	}

	/// <summary>
	/// A tunnel opened outside stays open; the library is released either way.
	/// </summary>
	public unsafe override void Close()
	{
		if (!isTunnelMaintainedOutside && tunnelHandle != (void*)(-1))
		{
			closeTunnel(tunnelHandle);
			tunnelHandle = (void*)(-1);
		}
		if (libHandle != null)
		{
			Module1.FreeLibrary(libHandle);
			libHandle = null;
		}
	}
}
