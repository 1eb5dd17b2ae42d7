/*
 * Loads the IEC 61850 bridge at run time and holds its shared static state. SetDataModelsPath
 * reads three install paths from the registry, loads the bridge assembly from the folder of the
 * running assembly, checks that its named dependencies can be loaded, and then loads the MCL, CID
 * and SCL wrappers in that order. It stops at the first failed step and returns -1, or returns 0
 * when every step succeeds. LoginUser turns a numeric login code into an authentication mode, asks
 * DeviceAuthenticationRequestHandler for credentials and records the result in SecurityContext.
 * UsernameAndPasswordAccepted records the device log on.
 */
using Melrovex.Globalization;
using Microsoft.Win32;
using Studio.Data.Security;
using Studio.Iec61850Bridge.Interface;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec61850
{
	public partial struct AIec61850Dll
	{
		/// <summary>
		/// Full key path with the hive prefix, the form Registry.GetValue expects; the value names
		/// below are read from this one key.
		/// </summary>
		private const string RegistryRootKey = @"HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\IED Configurator";
		
		private const string RegistryValueNameForTemplatesPath = "Data Path";
		
		private const string RegistryValueNameForTemplatesEd2Path = "Data Path Ed-2";
		
		private const string RegistryValueNameForBinPath = "Path";
		
		/// <summary>
		/// Set by SetDataModelsPath once each registry value checks out; the public setters can
		/// replace them later.
		/// </summary>
		private static string templatesPath;
		
		private static string templatesEd2Path;
		
		private static string binPath;
		
		private static Assembly bridgeAssembly;
		
		private static IMclWrapper mclWrapper;
		
		private static ICidWrapper cidWrapper;
		
		private static ISclWrapper sclWrapper;
		
		public static string TemplatesPath
		{
			get
			{
				return AIec61850Dll.templatesPath;
			}
			set
			{
				AIec61850Dll.templatesPath = value;
			}
		}
		
		public static string TemplatesEd2Path
		{
			get
			{
				return AIec61850Dll.templatesEd2Path;
			}
			set
			{
				AIec61850Dll.templatesEd2Path = value;
			}
		}
		
		public static string BinPath
		{
			get
			{
				return AIec61850Dll.binPath;
			}
			set
			{
				AIec61850Dll.binPath = value;
			}
		}
		
		private static string TemplatesDirectory
		{
			get
			{
				return "Templates";
			}
		}
		
		private static string TemplatesEd2Directory
		{
			get
			{
				return "Templates Ed-2";
			}
		}
		
		/// <summary>
		/// A bare file name, so SetDataModelsPath resolves it against the folder of the running
		/// assembly.
		/// </summary>
		private static string BridgeAssemblyName
		{
			get
			{
				return "Studio.Iec61850Bridge.dll";
			}
		}
		
		private static string MclWrapperName
		{
			get
			{
				return "Studio.Iec61850Bridge.Interface.IMclWrapper";
			}
		}
		
		private static string CidWrapperName
		{
			get
			{
				return "Studio.Iec61850Bridge.Interface.ICidWrapper";
			}
		}
		
		private static string SclWrapperName
		{
			get
			{
				return "Studio.Iec61850Bridge.Interface.ISclWrapper";
			}
		}
		
		/// <summary>
		/// These accessors stay null until SetDataModelsPath reaches the matching load step, so
		/// callers must run it first and check for 0.
		/// </summary>
		public static Assembly BridgeAssembly
		{
			get
			{
				return AIec61850Dll.bridgeAssembly;
			}
		}
		
		public static IMclWrapper MclWrapper
		{
			get
			{
				return AIec61850Dll.mclWrapper;
			}
		}
		
		public static ICidWrapper CidWrapper
		{
			get
			{
				return AIec61850Dll.cidWrapper;
			}
		}
		
		public static ISclWrapper SclWrapper
		{
			get
			{
				return AIec61850Dll.sclWrapper;
			}
		}
		
		/// <summary>
		/// Each path is stored as soon as its value checks out, so a later failure leaves the
		/// earlier paths set while the wrappers stay null.
		/// </summary>
		public static int SetDataModelsPath()
		{
			// Registry.GetValue returns null when the key does not exist and the given default
			// (string.Empty) when the value name is missing, and IsRegistryKeyValid reports these
			// two cases with different messages.
			var registryKey = Microsoft.Win32.Registry.GetValue(RegistryRootKey, RegistryValueNameForTemplatesPath, string.Empty);
			if (!IsRegistryKeyValid(registryKey, RegistryRootKey, RegistryValueNameForTemplatesPath))
			{
				return -1;
			}
			
			templatesPath = (string)registryKey;
			registryKey = Microsoft.Win32.Registry.GetValue(RegistryRootKey, RegistryValueNameForTemplatesEd2Path, string.Empty);
			
			if (!IsRegistryKeyValid(registryKey, RegistryRootKey, RegistryValueNameForTemplatesEd2Path))
			{
				return -1;
			}
			
			templatesEd2Path = (string)registryKey;
			registryKey = Microsoft.Win32.Registry.GetValue(RegistryRootKey, RegistryValueNameForBinPath, string.Empty);
			
			if (!IsRegistryKeyValid(registryKey, RegistryRootKey, RegistryValueNameForBinPath))
			{
				return -1;
			}
			
			binPath = (string)registryKey;
			string bridgeDllPath = null;
			try
			{
				bridgeDllPath = BridgeAssemblyName;
				// The constant is never rooted, so this always gives "<folder of running
				// assembly>\Studio.Iec61850Bridge.dll" rather than a path relative to the current
				// working directory.
				if (!Path.IsPathRooted(bridgeDllPath))
				{
					bridgeDllPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), bridgeDllPath);
				}
				
				bridgeAssembly = Assembly.LoadFrom(bridgeDllPath);
			}
			catch (Exception exception)
			{
				// Logging is skipped when no logger instance exists, but the method still returns
				// -1.
				if (EventLogger.Instance != null)
				{
					EventLogger.Instance.WriteError("Iec61850Bridge assembly cannot be loaded: " + exception.Message);
				}
				
				return -1;
			}
			
			// Dependencies are checked before any wrapper is created, so a missing library is
			// logged by name instead of surfacing later as a vague wrapper load failure.
			if (!CheckReferencedAssemblies())
			{
				return -1;
			}
			
			if (!LoadMclWrapper())
			{
				if (EventLogger.Instance != null)
				{
					EventLogger.Instance.WriteError("IMclWrapper cannot be loaded");
				}
				
				return -1;
			}
			
			if (!LoadCidWrapper())
			{
				if (EventLogger.Instance != null)
				{
					EventLogger.Instance.WriteError("ICidWrapper cannot be loaded");
				}
				
				return -1;
			}
			
			if (!LoadSclWrapper())
			{
				if (EventLogger.Instance != null)
				{
					EventLogger.Instance.WriteError("ISclWrapper cannot be loaded");
				}
				
				return -1;
			}
			
			// Debug.WriteLine is compiled only into debug builds, so release builds give no
			// success message.
			Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850Dll::SetDataModelsPath(): " + "Iec61850Bridge assembly loaded successfully");
			return 0;
		}
		
		/// <summary>
		/// Marshals the bool as a single byte when the result crosses an interop boundary.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		private static bool CheckReferencedAssemblies()
		{
			// Only the six named references are loaded; all others are ignored. The loop does not
			// stop at the first failure, so every bad dependency is logged. With two missing
			// libraries the log gets the summary line once, while result is still true, plus one
			// line for each, three errors in all.
			FileNotFoundException exceptionFileNotFound = null;
			Exception exception = null;
			bool result = true;
			AssemblyName[] referencedAssemblies = bridgeAssembly.GetReferencedAssemblies();
			for (int i = 0; i < referencedAssemblies.Length; i++)
			{
				AssemblyName assemblyName = referencedAssemblies[i];
				if (assemblyName.Name.Equals("c32cs_net_wrapper") || assemblyName.Name.Equals("CommunicationsLib") || assemblyName.Name.Equals("SCLLib") || assemblyName.Name.Equals("MCLLib") || assemblyName.Name.Equals("CIDLib") || assemblyName.Name.Equals("IEC61850_IED_Configurator"))
				{
					try
					{
						Assembly.Load(assemblyName);
					}
					catch (FileNotFoundException exceptionNew)
					{
						// FileNotFoundException is caught before the general Exception so a
						// missing file is logged as "cannot be found" and any other failure as
						// "cannot be loaded".
						exceptionFileNotFound = exceptionNew;
						Debug.WriteLine(exceptionFileNotFound.ToString());
						if (EventLogger.Instance != null)
						{
							if (result)
							{
								EventLogger.Instance.WriteError("Iec61850Bridge one or more referenced assembly cannot be found");
							}
							
							EventLogger.Instance.WriteError("Iec61850Bridge referenced assembly cannot be found: " + assemblyName.ToString());
						}
						
						result = false;
					}
					catch (Exception exceptionNew)
					{
						exception = exceptionNew;
						Debug.WriteLine(exception.ToString());
						if (EventLogger.Instance != null)
						{
							if (result)
							{
								EventLogger.Instance.WriteError("Iec61850Bridge one or more referenced assembly cannot be found");
							}
							
							EventLogger.Instance.WriteError("Iec61850Bridge referenced assembly cannot be loaded: " + assemblyName.ToString());
						}
						
						result = false;
					}
				}
			}
			
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		private static bool IsRegistryKeyValid(object key, string keyName, string valueName)
		{
			// A null value means the key itself is absent; an empty string means the value name is
			// absent or holds nothing. Either way the caller aborts with -1.
			if (key == null)
			{
				EventLogger.Instance.WriteError(string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("RegistryKeyDoesNotExist"), keyName));
				return false;
			}
			
			if (string.IsNullOrEmpty((string)key))
			{
				EventLogger.Instance.WriteError(string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("RegistryKeyDoesNotConatainName"), keyName, valueName));
				return false;
			}
			
			return true;
		}
		
		/// <summary>
		/// Codes 0–6 and 9 select a mode. Codes 7, 8 and any unlisted code leave authInfo at the
		/// enum's default value. errorArg is passed twice to the handler. The handler writes
		/// username through ref and password through out, so the caller's password is always
		/// replaced.
		/// </summary>
		private static int LoginUser(string type, string softwareVersion, string fNumber, string[] availableUsernames, ref string username, int usernameMaxLength, ref string password, int passwordMaxLength, int errorCode, int errorArg, int authenticationMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin, [MarshalAs(UnmanagedType.U1)] bool configDisabled, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed, int signatureKeysSupport)
		{
			var authInfo = new DeviceAuthenticationRequestHandler.AuthenticationMode();
			var extraInfo = new Dictionary<string, string>()
			{
				{"typeValue", type},
				{"softwareVersionValue", softwareVersion},
				{"fNumberValue", fNumber}
			};
			
			switch (errorCode)
			{
				case 0:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameAndPassword;
					break;
				case 1:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameAndPasswordWithWarning;
					break;
				case 2:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.PasswordOnlyError;
					break;
				case 3:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.PasswordOnlyWarning;
					break;
				case 4:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.PasswordOnlyBlocked;
					break;
				case 5:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameAndPasswordBlocked;
					break;
				case 6:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.RetrieveNewPassword;
					break;
				case 7:
					break;
				case 8:
					break;
				case 9:
					authInfo = DeviceAuthenticationRequestHandler.AuthenticationMode.PasswordChoiceRequest;
					break;
			}
			
			string firmwareSignatureProtocol = "";
			string serverAuthenticationProtocol = "";
			
			// new List<string>(availableUsernames) copies the array and throws if it is null.
			if (!DeviceAuthenticationRequestHandler.Instance.GetUsernameAndPasswordCSEd3(authInfo, errorArg, errorArg, new List<string>(availableUsernames), ref username, usernameMaxLength, out password, passwordMaxLength, extraInfo, 0, 0, firmwareSignatureProtocol, serverAuthenticationProtocol, false, true, 0))
			{
				// Aborted or Done is stored in SecurityContext so other code can tell whether the
				// credential exchange finished; the return is 1 for aborted and 0 for done.
				SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Aborted;
				return 1;
			}
			
			SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
			return 0;
		}
		
		private static int UsernameAndPasswordAccepted(string deviceType, string softwareVersion)
		{
			// Always returns 0 after recording the log on for this device type and software
			// version.
			DeviceLogOnHandler.Instance.AddLogOnCyberSecurityBrickIntegratedIEC103Device(deviceType, softwareVersion);
			return 0;
		}
	}
}
