/*
 * Wraps access to one application key, whose name comes from settings, in the LocalMachine and
 * CurrentUser hives. The open helpers all go through CreateSubKey, which opens the LocalMachine
 * key without creating it, creates the CurrentUser key when absent, and returns null instead of
 * throwing. A separate reader fetches one string value from any LocalMachine path and returns an
 * empty string on every miss.
 */
using System;
using Microsoft.Win32;

using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Common
{
    public static class AppRegistry
    {
        /// <summary>
        /// Read once when the class is first used, so later changes to the setting are not seen.
        /// </summary>
        private static string REGISTRY_KEY_NAME = TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName;

        public static RegistryKey OpenLocMachineSubKey()
        {
            return CreateSubKey(string.Empty, AppRegistryEnum.LocalMachine);
        }

        public static RegistryKey OpenLocMachineSubKey(string subKeyName)
        {
            return CreateSubKey(subKeyName, AppRegistryEnum.LocalMachine);
        }

        public static RegistryKey OpenCurrUserSubKey(string subKeyName)
        {
            return CreateSubKey(subKeyName, AppRegistryEnum.CurrentUser);
        }

        /// <summary>
        /// Yields an empty string when the key or value is missing, or when the value isn't a
        /// string: the cast throws, and the exception is logged. Any other error gives the same
        /// result.
        /// </summary>
        public static string GetLocMachineSubkeyValueAsString(string subkeyPath, string valueName)
        {
            RegistryKey rootKey = null;
            RegistryKey subKey = null;
            try
            {
                rootKey = Registry.LocalMachine;
                if (rootKey != null)
                {
                    subKey = rootKey.OpenSubKey(subkeyPath);
                }
                if (subKey != null)
                {
                    return (string)subKey.GetValue(valueName, string.Empty);
                }
            }
            catch (Exception e)
            {
                TORVATRALog.Debug(e.ToString());
            }
            finally 
            {
                if (rootKey != null)
                {
                    rootKey.Close();
                }

                if (subKey != null)
                {
                    subKey.Close();
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Any exception is logged at debug level and turns into a null result. That includes a
        /// missing LocalMachine base key when a sub key name is given.
        /// </summary>
        private static RegistryKey CreateSubKey(string subKeyName, AppRegistryEnum registry)
        {
            RegistryKey retKey = null;
            try
            {
                RegistryKey subKey = null;
                if (registry == AppRegistryEnum.LocalMachine)
                {
                    subKey = Registry.LocalMachine.OpenSubKey(REGISTRY_KEY_NAME);

                    if (subKey != null)
                    {
                        retKey = string.IsNullOrEmpty(subKeyName) ? subKey : subKey.OpenSubKey(subKeyName);
                    }
                }
                else if (registry == AppRegistryEnum.CurrentUser)
                {
                    subKey = Registry.CurrentUser.CreateSubKey(REGISTRY_KEY_NAME);
                }

                retKey = string.IsNullOrEmpty(subKeyName) ? subKey : subKey.CreateSubKey(subKeyName);
            }
            catch (Exception e)
            {
                TORVATRA.Logger.TORVATRALog.Debug(e.ToString());
            }

            return retKey;
        }
    }
}
