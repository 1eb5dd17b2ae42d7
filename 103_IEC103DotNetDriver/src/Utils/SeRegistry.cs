using Studio.Logger;
using System;
using System.IO;
using System.Security;
using Microsoft.Win32;

namespace IEC103DotNetDriver.Utils
{
    /// <summary>
    /// Reads settings from the tool's registry node under the user or machine hive.
    /// </summary>
    public class SeRegistry
    {
        private string mRegistrySePath;

        /// <summary>
        /// Create a new instance of SeRegistry
        /// </summary>
        public SeRegistry()
        {
            mRegistrySePath = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio\";
        }

        /// <summary>
        /// Gets a value from HKEY_CURRENT_USER tree of current user
        /// </summary>
        /// <param name="subKeyName">Subkey from Zallanex Electric node to read value from</param>
        /// <param name="valueName">Name of value to read</param>
        /// <param name="valToGet">Value to get from registry</param>
        /// <returns>When true, registry operation was done without exception</returns>
        private bool GetHKCUValue(string subKeyName, string valueName, ref object valToGet)
        {
            const string hkeyCurrentUser = @"HKEY_CURRENT_USER\";
            return GetValueGeneric(hkeyCurrentUser, subKeyName, valueName, ref valToGet);
        }


        /// <summary>
        /// Gets a value from HKEY_LOCAL_MACHINE tree
        /// </summary>
        /// <param name="subKeyName">Subkey from Zallanex Electric node to read value from</param>
        /// <param name="valueName">Name of value to read</param>
        /// <param name="valToGet">Value to get from registry</param>
        /// <returns>When true, registry operation was done without exception</returns>
        public bool GetHKLMValue(string subKeyName, string valueName, ref object valToGet)
        {
            const string hkeyLocalMachine = @"HKEY_LOCAL_MACHINE\";
            return GetValueGeneric(hkeyLocalMachine, subKeyName, valueName, ref valToGet);
        }

        private bool GetValueGeneric(string regSource, string subKeyName, string valueName, ref object valToGet)
        {
            var success = false;
            // subKeyName is appended straight after the base path, which already ends in a
            // backslash.
            var keyFullPath = regSource + mRegistrySePath + subKeyName;
            try
            {
                // Registry.GetValue returns null when the key exists but the value does not; if
                // the key itself is missing it returns null too, and success is still true.
                valToGet = Registry.GetValue(keyFullPath, valueName, null);
                success = true;
            }
            catch (SecurityException se)
            {
                EventLogger.Instance.WriteException(se);
            }
            catch (ObjectDisposedException obex)
            {
                EventLogger.Instance.WriteException(obex);
            }
            catch (IOException ioex)
            {
                EventLogger.Instance.WriteException(ioex);
            }
            catch (UnauthorizedAccessException uex)
            {
                EventLogger.Instance.WriteException(uex);
            }
            return success;
        }

        /// <summary>
        /// Gets registry value following logic: check first in user registry tree, if not available tries to read it from common user registry tree
        /// If none of them is available it returns a default value
        /// </summary>
        /// <param name="subKeyName">Name of subkey from Zallanex Electric node containing value to get</param>
        /// <param name="valueName">Name of value to read from registry</param>
        /// <param name="defaultValue">Default value to return in case it is not possible to read registry</param>
        /// <param name="valToGet">Value to get from registry</param>
        /// <returns>When true, registry operation was done without exception</returns>
        public bool GetValueExt(string subKeyName, string valueName, object defaultValue, ref object valToGet)
        {
            // The result means the last read ran without exception, not that a value was found.
            var exists = false;

            // try to read value from current user space first
            exists = GetHKCUValue(subKeyName, valueName, ref valToGet);

            // check whether the value has been read from HKCU, but valToGet contains null 
            if (exists && valToGet == null)
            {
                // try to read the value from HKLM branch 
                exists = GetHKLMValue(subKeyName, valueName, ref valToGet);

                // if valToGet retrieved from HKCU or HKLM contains null
                if (exists && valToGet == null)
                {
                    // The default is used only when both reads succeeded and both returned null.
                    valToGet = defaultValue;
                }
            }

            return exists;
        }

    }
}
