using Microsoft.Win32;
using System;

namespace Melrovex.AE2RConfig.Toolbox
{
    /// <summary>
    /// Per-user settings under one fixed HKCU key. Every accessor creates the key path if it does
    /// not exist yet.
    /// </summary>
    public static class AppRegistry
    {
        /// <summary>
        /// Registry key name in current user section: HKCU\Software\CompagyName\ApplicationName\ApplicationVersion
        /// </summary>
        private const string REGISTRY_KEY_NAME = @"Software\Zallanex Electric\AE2R Automatic Extract Events Records for Courier\1.0.0.0";

        /// <summary>
        /// Return registry value
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="valueName"></param>
        /// <returns></returns>
        public static T GetValue<T>(string valueName)
        {
            T result = default(T);

            object tempObj = null;
            RegistryKey mainKey = null;
            try
            {
                mainKey = OpenCurrUserSubKey(string.Empty);
                // Any failure yields default(T), including a missing key or a value of a type
                // other than T.
                tempObj = mainKey.GetValue(valueName, default(T));
                result = (T)tempObj;
            }
            catch (Exception)
            { }
            finally
            {
                if (mainKey != null)
                {
                    mainKey.Close();
                    mainKey = null;
                }
            }
            return result;
        }

        /// <summary>
        /// Open a registry sub-key (if subKeyName is invalid, the main sub-key will be return).
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static RegistryKey OpenCurrUserSubKey(string subKeyName)
        {
            // Creates the subkey if absent. A missing key is therefore not a reason for null; null
            // comes only from a failed registry call.
            return CreateCurrUserSubKey(subKeyName);
        }

        /// <summary>
        /// Save a a registry sub-key (if subKeyName is invalid, the main sub-key will be return).
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static RegistryKey SaveCurrUserSubKey(string subKeyName)
        {
            return CreateCurrUserSubKey(subKeyName);
        }

        private static RegistryKey CreateCurrUserSubKey(string subKeyName)
        {
            RegistryKey result = null;
            try
            {
                RegistryKey mainKey = Registry.CurrentUser.CreateSubKey(REGISTRY_KEY_NAME);
                // An empty or null name returns the main key itself. Keys are opened writable.
                // Returns null when the registry call throws, so callers must check.
                result = string.IsNullOrEmpty(subKeyName) ? mainKey : mainKey.CreateSubKey(subKeyName);
            }
            catch (Exception)
            { }
            return result;
        }
    }
}
