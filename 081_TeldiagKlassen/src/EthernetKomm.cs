/*
 * Opens a tunnel to a device over Ethernet through a native library. It tries the secure wrapper
 * DLL first and falls back to the RPC DLL if loading or opening fails. A tunnel handle can also be
 * passed in; in that case only the secure library is loaded and the handle is adopted as is.
 */
using System;

public partial class EthernetKomm : IKomm
{
	private unsafe HINSTANCE__* libHandle;

	private unsafe void* tunnelHandle;

	private int timeout;

	private bool isTunnelMaintainedOutside;

	private int tcpPort;

	private const string RpcDllName = "RpcDll.dll";

	private const string BranobexDllName = "BRANOBEXWrapper.dll";

	public unsafe EthernetKomm(void* handle, int responseDelay)
	{
		tcpPort = 0;
		if (!InitLibrary("BRANOBEXWrapper.dll"))
		{
			throw new Exception("Failed to load Secure Communication library");
		}
		// Marks the handle as supplied by the caller rather than opened by this object.
		isTunnelMaintainedOutside = true;
		tunnelHandle = handle;
		timeout = responseDelay;
	}

	public unsafe EthernetKomm(EthernetSettings settings)
	{
		tcpPort = 0;
		isTunnelMaintainedOutside = false;
		// Holds -1 rather than null until a tunnel is opened.
		tunnelHandle = (void*)(-1);
		// If the secure library fails to load or its tunnel fails to open, the RPC library is
		// tried with the same arguments. The exception is thrown only when both attempts fail.
		if (!InitLibrary("BRANOBEXWrapper.dll") || !OpenTunnel(settings.IpAddress, settings.DeviceAddress, settings.BayAddress, settings.Timeout, settings.TcpPort))
		{
			if (!InitLibrary("RpcDll.dll") || !OpenTunnel(settings.IpAddress, settings.DeviceAddress, settings.BayAddress, settings.Timeout, settings.TcpPort))
			{
				throw new Exception("Failed to open Secure and RPC tunnel");
			}
		}
	}

	public unsafe EthernetKomm(string ipAddress, int deviceAddress, int bayAddress, int timeout, int tcpPort)
	{
		this.tcpPort = 0;
		this.timeout = timeout;
		isTunnelMaintainedOutside = false;
		tunnelHandle = (void*)(-1);
		// Same two-step order as the settings constructor: secure library first, RPC library
		// second.
		if (!InitLibrary("BRANOBEXWrapper.dll") || !OpenTunnel(ipAddress, deviceAddress, bayAddress, timeout, tcpPort))
		{
			if (!InitLibrary("RpcDll.dll") || !OpenTunnel(ipAddress, deviceAddress, bayAddress, timeout, tcpPort))
			{
				throw new Exception("Failed to open Secure and RPC tunnel");
			}
		}
	}
}
