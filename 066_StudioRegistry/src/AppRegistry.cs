using Microsoft.Win32;
using System;

namespace Studio.Registry
{
	#region AppRegistry

	/// <summary>
	/// A wrapper class to manipulate(get/set) GENERIC values in registry. This class knows where the registry keys are located.<br/>
	/// <b>This class is meant for simple values(of string or DWORD) only. For manually editing the complex structures(such as reserved IDs,
	/// network configurations), the dedicated subclasses and respective XmlManagers shall be used.</b>
	/// </summary>
	public static class AppRegistry
	{
		/// <summary>
		/// Stores the name of the "FennoZa S1 Studio" registry key.
		/// </summary>
		private const string REGISTRY_KEY_NAME = @"Software\Zallanex Electric\FennoZa S1 Studio\Settings";

		/// <summary>
		/// Returns the value stored under the specified key.
		/// </summary>
		/// <param name="valueName">The name of the value.</param>
		/// <param name="defaultValue">Default value.</param>
		/// <param name="user">True to use current user registry key else local machine registry key.</param>
		/// <returns>The value stored under the specified key or the default value if the value does not exist.</returns>
		public static T GetValue<T>(string valueName, T defaultValue, bool user)
		{
			// Starts as the default so every early exit, failed open or caught exception returns
			// the caller's default.
			T val = defaultValue;

			RegistryKey key = null;

			try
			{
				if (user)
				{
					key = AppRegistry.OpenCurrUserSubKey();
				}
				else
				{
					key = AppRegistry.OpenLocMachineSubKey();
				}

				// The machine key is only opened, never created, so it is null when the settings
				// key is absent there.
				if (key == null)
				{
					return val;
				}

				// If the stored data cannot be cast to T, the exception is caught before the
				// assignment completes, so the default is returned.
				val = (T)key.GetValue(valueName, defaultValue);
			}
			catch (Exception)
			{
			}
			finally
			{
				// The key is closed on every path, including after the early return for a null
				// key.
				if (key != null)
				{
					key.Close();
					key = null;
				}
			}

			return val;
		}

		/// <summary>
		/// Sets a value in the registry.
		/// </summary>
		/// <typeparam name="T">Expected value type.</typeparam>
		/// <param name="valueName">The name of the value to be set.</param>
		/// <param name="value">The value to be stored.</param>
		/// <param name="kind">The registry data type.</param>
		public static void SetValue<T>(string valueName, T value, RegistryValueKind kind)
		{
			RegistryKey key = null;

			try
			{
				// Writes always go to the current user hive, which is created on demand; the
				// machine hive is only read.
				key = AppRegistry.OpenCurrUserSubKey();
				// Null here means the key could not be created or opened, and the write is
				// silently dropped.
				if (key == null)
				{
					return;
				}

				// Any exception from the write, such as a value that does not fit the given kind,
				// is swallowed.
				key.SetValue(valueName, value, kind);
			}
			catch (Exception)
			{
			}
			finally
			{
				if (key != null)
				{
					key.Close();
					key = null;
				}
			}
		}

		#region Registry Access Functions

		/// <summary>
		/// Opens the "FennoZa S1 Studio" key in local machine hive. If it doesn't exist, null is returned.
		/// </summary>
		/// <returns>The FennoZa S1 Studio registry object.</returns>
		public static RegistryKey OpenLocMachineSubKey()
		{
			// An empty name makes the helper return the settings key itself rather than a child.
			return OpenLocMachineSubKey(string.Empty);
		}

		/// <summary>
		/// Opens the specified registry key under LocalMachine hive.
		/// </summary>
		/// <param name="subKeyName">Name of the key to be opened.</param>
		/// <returns>The requested registry object.</returns>
		public static RegistryKey OpenLocMachineSubKey(string subKeyName)
		{
			return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.LocalMachine);
		}

		/// <summary>
		/// Opens the "FennoZa S1 Studio" key in current user hive. If it doesn't exist, creates it.
		/// </summary>
		/// <returns>The FennoZa S1 Studio registry object.</returns>
		public static RegistryKey OpenCurrUserSubKey()
		{
			// An empty name makes the helper return the settings key itself rather than a child.
			return OpenCurrUserSubKey(string.Empty);
		}

		/// <summary>
		/// Opens the specified registry key under HKCU hive.
		/// </summary>
		/// <param name="subKeyName">Name of the key to be created/opened.<br/>If null or empty is specified, opens S1 Studio key.</param>
		/// <returns>The requested key. If a problem encountered during opening/creating, null is returned.</returns>
		public static RegistryKey OpenCurrUserSubKey(string subKeyName)
		{
			return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.CurrentUser);
		}

		/// <summary>
		/// When the first parameter is null or empty then returns the settings key of the specified hive. Under LocalMachine keys are
		/// only opened, under CurrentUser they are created if missing. This method is used internally only.
		/// </summary>
		/// <param name="subKeyName">Name of the key to be created/opened under the specified hive.</param>
		/// <param name="registry">The hive which the key to be created/opened.</param>
		/// <returns>The RegistryKey which opened/created.</returns>
		private static RegistryKey OpenOrCreateSubKey(string subKeyName, AppRegistryEnum registry)
		{
			RegistryKey registryKey = null;
			try
			{
				RegistryKey appRegistry = null;

				if (registry == AppRegistryEnum.LocalMachine)
				{
					appRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(REGISTRY_KEY_NAME);
					if (appRegistry != null)
					{
						// A missing child under the machine key yields null, not a new key.
						registryKey = string.IsNullOrEmpty( subKeyName ) ? appRegistry : appRegistry.OpenSubKey( subKeyName );
					}
				}
				else if (registry == AppRegistryEnum.CurrentUser)
				{
					// Creating the key also opens it when it already exists, so this path does not
					// return null unless an exception is raised.
					appRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( REGISTRY_KEY_NAME );
					registryKey = string.IsNullOrEmpty( subKeyName ) ? appRegistry : appRegistry.CreateSubKey( subKeyName );
				}
			}
			catch (Exception)
			{
			}

			// Stays null when opening or creating fails, because exceptions are caught above.
			return registryKey;
		}

		#endregion
	}

	/// <summary>
	/// Helper enum, used while accessing to RegistryKey objects.
	/// </summary>
	internal enum AppRegistryEnum
	{
		/// <summary>
		/// Local machine user(involves ALL users)
		/// </summary>
		LocalMachine,
		/// <summary>
		/// Current user
		/// </summary>
		CurrentUser
	}

	#endregion
}
