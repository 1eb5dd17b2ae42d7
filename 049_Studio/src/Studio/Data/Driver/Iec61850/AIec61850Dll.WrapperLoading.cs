using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec61850
{
	public partial struct AIec61850Dll
	{
		/// <summary>
		/// Creates the bridge's class that implements the named interface; false when the bridge
		/// has none or it cannot be created.
		/// </summary>
		private static object CreateWrapper(string interfaceName)
		{
			foreach (Type type in bridgeAssembly.GetTypes())
			{
				if (type.IsClass && !type.IsAbstract && type.GetInterface(interfaceName) != null)
				{
					return Activator.CreateInstance(type);
				}
			}
			return null;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		private static bool LoadMclWrapper()
		{
			mclWrapper = CreateWrapper(MclWrapperName) as Studio.Iec61850Bridge.Interface.IMclWrapper;
			return mclWrapper != null;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		private static bool LoadCidWrapper()
		{
			cidWrapper = CreateWrapper(CidWrapperName) as Studio.Iec61850Bridge.Interface.ICidWrapper;
			return cidWrapper != null;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		private static bool LoadSclWrapper()
		{
			sclWrapper = CreateWrapper(SclWrapperName) as Studio.Iec61850Bridge.Interface.ISclWrapper;
			return sclWrapper != null;
		}
	}
}
