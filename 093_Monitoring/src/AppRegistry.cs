using Microsoft.Win32;
using System;

namespace Monitoring
{
    /// <summary>
    /// Contains static methods which help with access to registry for S1S
    /// </summary>
    public static class AppRegistry
    {
        /// <summary>
        /// Specifies the registry key on whic the group works
        /// </summary>
        private const string REGISTRY_KEY_NAME = @"Software\Zallanex Electric\FennoZa S1 Studio\Settings";

        #region Public Static Methods

        /// <summary>
        /// Reads out a specified value in the application registry location.
        /// </summary>
        /// <typeparam name="T">Type of the resulting value</typeparam>
        /// <param name="valueName">Name of the registry value</param>
        /// <param name="defaultValue">Default value to return if the registry value does not exist</param>
        /// <param name="user">If true read from current user, otherwise from local machine</param>
        /// <returns>Value of the specified registry location with the specified type, or default value if it could not been obtained</returns>
        public static T GetValue<T>(string valueName, T defaultValue, bool user)
        {
            //Default value to be returned in case of nothing to be found
            T result = defaultValue;

            // The caller always closes this key in the finally block, including after an early
            // return or a caught exception.
            RegistryKey registryKey = null;

            try
            {
                //Open registry key to read value from
                if (user)
                {
                    // Reading from the current user goes through CreateSubKey, so even a plain
                    // read creates the application key under the current user if it is absent.
                    registryKey = OpenCurrUserSubKey();
                }
                else
                {
                    // The local machine key is opened read-only and is never created here, so it
                    // can be null when the application is not installed.
                    registryKey = OpenLocMachineSubKey();
                }

                //Any registry key returned
                if (registryKey == null)
                {
                    // A null key means the key could not be opened or created. The caller then
                    // gets its default value unchanged.
                    return result;
                }

                //Read out registry value for the specified value name
                result = (T)registryKey.GetValue(valueName, defaultValue);
            }
            catch (Exception)
            {
                //Empty
            }
            finally
            {
                //If there is an opened registry key, close it
                if (registryKey != null)
                {
                    registryKey.Close();
                    registryKey = null;
                }
            }

            return result;
        }

        /// <summary>
        /// Sets a specified value in current user registry location.
        /// </summary>
        /// <typeparam name="T">Type of the value to set</typeparam>
        /// <param name="valueName">Name of the registry value</param>
        /// <param name="value">Value to be set in the registry</param>
        /// <param name="kind">Kind of the value to be set in the registry</param>
        public static void SetValue<T>(string valueName, T value, RegistryValueKind kind)
        {
            // Writes only ever go to the current user hive. Nothing here writes to the local
            // machine.
            RegistryKey registryKey = null;

            try
            {
                //Open registry key to write value to
                registryKey = OpenCurrUserSubKey();

                //Any registry key returned
                if (registryKey == null)
                {
                    // The finally block still runs after this return, but there is no key to
                    // close.
                    return;
                }

                //Write registry value for the specified value name
                registryKey.SetValue(valueName, value, kind);
            }
            catch (Exception)
            {
                //Empty
            }
            finally
            {
                //If there is an opened registry key, close it
                if (registryKey != null)
                {
                    registryKey.Close();
                    registryKey = null;
                }
            }
        }

        /// <summary>
        /// Open the local machine's application registry key
        /// </summary>
        /// <returns>Application registry key on the local machine</returns>
        public static RegistryKey OpenLocMachineSubKey()
        {
            // An empty sub key name makes OpenOrCreateSubKey return the base application key
            // itself.
            return OpenLocMachineSubKey(string.Empty);
        }

        /// <summary>
        /// Open the local machine's application sub registry key
        /// </summary>
        /// <param name="subKeyName">Name of the sub key name to be opened</param>
        /// <returns>Application sub registry key on the local machine</returns>
        public static RegistryKey OpenLocMachineSubKey(string subKeyName)
        {
            // The caller owns the returned key and must close it. The result is null when the key
            // is missing or cannot be opened.
            return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.LocalMachine);
        }

        /// <summary>
        /// Opens the current user's application registry key
        /// </summary>
        /// <returns>Application registry key of the current user</returns>
        public static RegistryKey OpenCurrUserSubKey()
        {
            return OpenCurrUserSubKey(string.Empty);
        }

        /// <summary>
        /// Opens a give sub key of the cuurent user's application registry
        /// </summary>
        /// <param name="subKeyName">Name of the sub key name to be opened, or created, if it does not exist</param>
        /// <returns>Application sub registry key of the current user</returns>
        public static RegistryKey OpenCurrUserSubKey(string subKeyName)
        {
            // The key is opened writable and created if missing. The caller owns it and must close
            // it.
            return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.CurrentUser);
        }

        /// <summary>
        /// Opens the path of the application sub registry key
        /// </summary>
        /// <param name="subKeyName">Name of the sub key to be opened</param>
        /// <param name="registry">Registry location to be opened from</param>
        /// <returns>Registry key defined with the subKeyName and the registry</returns>
        private static RegistryKey OpenOrCreateSubKey(string subKeyName, AppRegistryEnum registry)
        {
            // Stays null for any exception, such as a security or access failure. Callers must
            // therefore treat null as "no key".
            RegistryKey result = null;

            try
            {
                RegistryKey baseSubKey = null;

                //Open from local machine
                if (registry == AppRegistryEnum.LocalMachine)
                {
                    //Open the base S1 Studio registry key
                    baseSubKey = Registry.LocalMachine.OpenSubKey(REGISTRY_KEY_NAME);

                    // Without this check, OpenSubKey on a missing base key would leave a null that
                    // is then dereferenced.
                    if (baseSubKey != null)
                    {
                        //Opened from local machine
                        result = string.IsNullOrEmpty(subKeyName) ? baseSubKey : baseSubKey.OpenSubKey(subKeyName);
                    }
                }
                //Open from current User
                else if (registry == AppRegistryEnum.CurrentUser)
                {
                    //Open or create a new base S1S registry key in current user
                    baseSubKey = Registry.CurrentUser.CreateSubKey(REGISTRY_KEY_NAME);

                    //Opened, or needed to be created
                    result = string.IsNullOrEmpty(subKeyName) ? baseSubKey : baseSubKey.CreateSubKey(subKeyName);
                }
            }
            catch (Exception)
            {
                //Empty
            }

            return result;
        }

        #endregion
    }
}
