/*
 * Reads installation folders and the language setting from the Windows registry through
 * AppRegistry, with key and value names taken from the driver's settings. The three installation
 * paths are cached in static fields on first read. Because the cache test is IsNullOrEmpty, a null
 * or empty registry result is looked up again on every access.
 */
namespace TORVATRA.Driver.Common
{
    using TORVATRA.Driver.Abstract;
    using TORVATRA.Driver.Exceptions;
    using TORVATRA.Logger;

    using Microsoft.Win32;

    using System;
    using System.Diagnostics;
    using System.IO;

    /// <summary>
    /// Provide several information direct from the registry.
    /// </summary>
    [DebuggerDisplay("Courier path = {mCourierDMPath}")]
    [DebuggerDisplay("Modbus path = {mModbusDMPath}")]
    [DebuggerDisplay("IEC103 path = {mIEC103DMPath}")]
    public static class RegistryServices
    {
        /// <summary>
        /// Cached Courier path; empty means it has not been read yet or the registry gave nothing.
        /// </summary>
        private static string mCourierDMPath = string.Empty;

        private static string mModbusDMPath = string.Empty;

        private static string mIEC103DMPath = string.Empty;

        /// <summary>
        /// Gets the installation path direct from registry.
        /// </summary>
        /// <value>The Courier installation path.</value>
        public static string CourierInstallationPath
        {
            get
            {
                if (string.IsNullOrEmpty(mCourierDMPath))
                {
                    // The key path is the main registry key plus the Courier subkey, separated by
                    // a backslash, and the value read is the installation-directory value name.
                    mCourierDMPath = AppRegistry.GetLocMachineSubkeyValueAsString(
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName + "\\" + TORVATRA.Driver.Properties.Settings.Default.CourierDataModelsRegistryKey, 
                        TORVATRA.Driver.Properties.Settings.Default.InstallDirKeyValueName);
                }

                return mCourierDMPath;
            }
        }

        /// <summary>
        /// Gets the installation path direct from registry.
        /// </summary>
        /// <value>The Modbus installation path.</value>
        public static string ModbusInstallationPath
        {
            get
            {
                if (string.IsNullOrEmpty(mModbusDMPath))
                {
                    mModbusDMPath = AppRegistry.GetLocMachineSubkeyValueAsString(
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName + "\\" + TORVATRA.Driver.Properties.Settings.Default.ModbusDataModelsRegistryKey,
                        TORVATRA.Driver.Properties.Settings.Default.InstallDirKeyValueName);
                }

                return mModbusDMPath;
            }
        }

        /// <summary>
        /// Gets the installation path direct from registry.
        /// </summary>
        /// <value>The IEC 103 installation path.</value>
        public static string IEC103InstallationPath
        {
            get
            {
                if (string.IsNullOrEmpty(mIEC103DMPath))
                {
                    mIEC103DMPath = AppRegistry.GetLocMachineSubkeyValueAsString(
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName + "\\" + TORVATRA.Driver.Properties.Settings.Default.IEC103DataModelsRegistryKey,
                        TORVATRA.Driver.Properties.Settings.Default.InstallDirKeyValueName);
                }

                return mIEC103DMPath;
            }
        }

        public static string MainModbusInstallationFolder
        {
            get
            {
                // Built under the Courier installation path, not the Modbus one, by appending the
                // configured Modbus folder; if the Courier path is empty, Path.Combine returns
                // just the setting.
                return Path.Combine(CourierInstallationPath, TORVATRA.Driver.Properties.Settings.Default.ModbusInstallPath);
            }
        }

        /// <summary>
        /// Tries the current user's Settings Language value, then the local machine's, then
        /// defaultLanguage. A failure at either registry step is logged at debug level, and the
        /// next source is tried.
        /// </summary>
        public static string GetLanguageRegistryKey(string defaultLanguage)
        {
            var language = string.Empty;
            try
            {
                var keyForCurrSettings = AppRegistry.OpenCurrUserSubKey("Settings");
                // A value that is not a string becomes null through as and is treated like a
                // missing value.
                language = keyForCurrSettings.GetValue("Language", String.Empty) as string;
                keyForCurrSettings.Close();
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
            if (string.IsNullOrEmpty(language))
            {
                try
                {
                    var keyForLocMachineSettings = AppRegistry.OpenLocMachineSubKey("Settings");
                    language = keyForLocMachineSettings.GetValue("Language", String.Empty) as string;
                    keyForLocMachineSettings.Close();
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug(ex.ToString());
                }
            }
            if (string.IsNullOrEmpty(language))
            {
                language = defaultLanguage;
            }
            
            return language;
        }
    }
}
