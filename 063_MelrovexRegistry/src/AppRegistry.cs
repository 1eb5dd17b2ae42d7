#region Using directives
using Microsoft.Win32;
using System;
#endregion

namespace Melrovex.Registry
{
    /// <summary>
    /// Provides static methods for opening the application's registry keys.
    /// </summary>
    public static class AppRegistry
    {
        private const string COMPANY_KEY_NAME = "Software\\Zallanex Electric";
        private const string REGISTRY_KEY_NAME = "Software\\Zallanex Electric\\FennoZa S1 Studio";

        /// <summary>
        /// Gets the name of the key in the registry that contains
        /// all the keys and values stored by the application.
        /// </summary>
        public static string RegistryKeyName
        {
            get
            {
                return REGISTRY_KEY_NAME;
            }
        }
        /// <summary>
        /// Gets the name of the key in the registry that contains
        /// all the sub-company keys
        /// </summary>
        public static string CompanyKeyName
        {
            get
            {
                return COMPANY_KEY_NAME;
            }
        }
        /// <summary>
        /// Gets the value as string.
        /// </summary>
        /// <param name="valueName">Name of the value.</param>
        /// <returns></returns>
        public static string GetValueAsString(string valueName)
        {
            // Passing null as the default means a missing value, a missing key or any swallowed
            // error all come back as null, and an empty stored string collapses to the same
            // result, so callers always get String.Empty rather than null.
            string value = GetValue<String>(valueName, null, false);
            if (!String.IsNullOrEmpty(value))
            {
                return value;
            }
            return String.Empty;
        }
        /// <summary>
        /// Gets the current user value as string.
        /// </summary>
        /// <param name="valueName">Name of the value.</param>
        /// <returns></returns>
        public static string GetCurrentUserValueAsString(string valueName)
        {
            // Same rule as the machine-wide read, but this opens the per-user key through
            // CreateSubKey, so merely reading a value creates the application key under the
            // current user if it is absent.
            string value = GetValue<String>(valueName, null, true);
            if (!String.IsNullOrEmpty(value))
            {
                return value;
            }
            return String.Empty;
        }
        /// <summary>
        /// Sets the current user value as string.
        /// </summary>
        /// <param name="valueName">Name of the value.</param>
        /// <param name="value">The value.</param>
        public static void SetValue(string valueName, string value)
        {
            // Always writes to the current user branch as a REG_SZ string; the machine-wide branch
            // is only ever opened read-only here.
            SetValue<String>(valueName, value, RegistryValueKind.String);
        }
        /// <summary>
        /// Gets the value from the local machine OR CurrUser registry branch
        /// </summary>
        /// <typeparam name="T">Type</typeparam>
        /// <param name="valueName">Name of the value.</param>
        /// <param name="defaultValue">If value does not exist, then return this value</param>
        /// <param name="user">if true, use CurrUser registry branch</param>
        /// <returns></returns>
        public static T GetValue<T>(string valueName, T defaultValue, bool user)
        {
            // The default is returned whenever the key cannot be opened, the value is absent, or
            // any exception is thrown, including the cast below failing.
            T value = defaultValue;
            RegistryKey key = null;
            try
            {
                if (user)
                {
                    key = OpenCurrUserSubKey();
                }
                else
                {
                    key = OpenLocMachineSubKey();
                }

                if (key == null)
                {
                    return value;
                }

                // The cast is unchecked against the stored kind: asking for T as int when the
                // value is REG_SZ throws InvalidCastException, which is swallowed, so value keeps
                // the default.
                value = (T)key.GetValue(valueName, defaultValue);
            }
            catch (Exception)
            {
            }
            finally
            {
                // Each call opens and closes its own key, so no handle outlives the call; the key
                // must not be cached across calls.
                if (key != null)
                {
                    key.Close();
                    key = null;
                }
            }

            return value;
        }
        /// <summary>
        /// Sets the value in the CurrUser branch of the registry
        /// </summary>
        /// <typeparam name="T">Type</typeparam>
        /// <param name="valueName">Name of the value.</param>
        /// <param name="value">The value to store</param>
        /// <param name="kind">RegistryValueKind</param>
        public static void SetValue<T>(string valueName, T value, RegistryValueKind kind)
        {
            RegistryKey key = null;
            try
            {
                // Opening through CreateSubKey means the write creates the application key if
                // needed, so a null key here only arises when the open path failed.
                key = OpenCurrUserSubKey();
                if (key == null)
                {
                    return;
                }

                // A failed write, for example from denied access or a value of the wrong type for
                // kind, is swallowed; callers get no indication that nothing was stored.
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
        /// <summary>
        /// Opens the (read-only) local machine registry sub key
        /// </summary>
        public static RegistryKey OpenLocMachineSubKey()
        {
            return OpenLocMachineSubKey(String.Empty);
        }
        /// <summary>
        /// Opens the (read-only) local machine registry sub key.
        /// </summary>
        /// <param name="subKeyName">Subkey name (may contain multiple levels).</param>
        public static RegistryKey OpenLocMachineSubKey(string subKeyName)
        {
            // Uses OpenSubKey without write access, so the returned key is read-only and null when
            // the application key is not installed machine-wide.
            return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.LocalMachine);
        }
        /// <summary>
        /// Opens the (read/write) registry key hold by the current user.
        /// </summary>
        public static RegistryKey OpenCurrUserSubKey()
        {
            return OpenCurrUserSubKey(String.Empty);
        }
        /// <summary>
        /// Opens the (read/write) registry key hold by the current user.
        /// </summary>
        /// <param name="subKeyName">Subkey name (may contain multiple levels).</param>
        public static RegistryKey OpenCurrUserSubKey(string subKeyName)
        {
            // Uses CreateSubKey, so the returned key is writable and the path is created if
            // absent; the caller owns the key and must close it.
            return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.CurrentUser);
        }
        /// <summary>
        /// Opens the (read/write) CurrUser branch registry company sub-key
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static RegistryKey OpenCurrUserCompanySubKey(string subKeyName)
        {
            RegistryKey subKey = null;
            try
            {
                RegistryKey key = null;
                // Opens the company key rather than the application key, so sibling products under
                // the same company key can be reached.
                key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(COMPANY_KEY_NAME);
                if (key == null)
                {
                    return subKey;
                }
                // Return the supplied subkey.
                subKey = String.IsNullOrEmpty(subKeyName) ? key : key.CreateSubKey(subKeyName);
            }
            catch (Exception)
            {
            }
            return subKey;
        }
        /// <summary>
        /// Opens the (read-only) LocalMachine branch registry company sub-key
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static RegistryKey OpenLocMachineCompanySubKey(string subKeyName)
        {
            RegistryKey subKey = null;
            try
            {
                RegistryKey key = null;
                // Read-only open; returns null when the company key does not exist under the
                // machine branch, and never creates it.
                key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(COMPANY_KEY_NAME);
                if (key == null)
                {
                    return subKey;
                }

                // Return the supplied subkey.
                subKey = String.IsNullOrEmpty(subKeyName) ? key : key.OpenSubKey(subKeyName);
            }
            catch (Exception)
            {
            }
            return subKey;
        }
        /// <summary>
        /// Opens or creates a registry sub-key in the registry
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <param name="registry"></param>
        /// <returns></returns>
        private static RegistryKey OpenOrCreateSubKey(string subKeyName, AppRegistryEnum registry)
        {
            RegistryKey subKey = null;
            try
            {
                RegistryKey key = null;
                if (registry == AppRegistryEnum.LocalMachine)
                {
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(REGISTRY_KEY_NAME);
                    if (key != null)
                    {
                        // Return the supplied subkey.
                        subKey = String.IsNullOrEmpty(subKeyName) ? key : key.OpenSubKey(subKeyName);
                    }
                }
                else
                if (registry == AppRegistryEnum.CurrentUser)
                {
                    // CreateSubKey opens the key writable, creating every missing level, for
                    // example both the company and application levels on first use.
                    key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(REGISTRY_KEY_NAME);
                    // Return the supplied subkey.
                    subKey = String.IsNullOrEmpty(subKeyName) ? key : key.CreateSubKey(subKeyName);
                }
            }
            catch (Exception)
            {
                // Eat all exceptions.
            }
            return subKey;
        }
    }
}
