using System;
using System.Collections.Specialized;

namespace Studio.Settings
{
    using Studio.Logger;
    using Studio.Settings.Properties;

    /// <summary>
    /// The tools
    /// </summary>
    public static class Tools
    {
        #region functions

        /// <summary>
        /// Set serial connection property in the specified setting object and values.
        /// </summary>
        /// <param name="settingObj"> setting serial setting object </param>
        /// <param name="comPort"> The com port. </param>
        /// <param name="boudRate"> The boud rate. </param>
        /// <param name="framing"> The framing type. </param>
        /// <param name="relayAddress"> The relay address. </param>
        /// <param name="dataBits"> The data bits. </param>
        /// <param name="parity"> The parity. </param>
        /// <param name="stopBits"> The stop bits. </param>
        /// <returns> setting value </returns>
        public static StringCollection SetSerialConnectionStringCollection(StringCollection settingObj, string comPort, int boudRate, int framing, int relayAddress, int dataBits, int parity, int stopBits)
        {
            // A null collection is returned unchanged, so callers get null back and nothing is
            // stored.
            if (settingObj == null)
            {
                return settingObj;
            }

            settingObj.Clear();
            // The order here is the layout that ParseSerialConnectionStringCollection reads by
            // index: port, baud, framing, address, data bits, parity, stop bits. For example,
            // "COM3", "9600", "0", "1", "8", "0", "1".
            settingObj.AddRange(new string[] { comPort,
                                               boudRate.ToString(),
                                               framing.ToString(),
                                               relayAddress.ToString(),
                                               dataBits.ToString(),
                                               parity.ToString(),
                                               stopBits.ToString() });

            return settingObj;
        }

        /// <summary>
        /// Parse serial setting
        /// </summary>
        /// <param name="settingObj">
        /// Input parameter : setting serial setting object
        /// </param>
        /// <param name="comPort">
        /// Output parameter : The com port. </param>
        /// <param name="boudRate">
        /// Output parameter : The boud rate. </param>
        /// <param name="framing">
        /// Output parameter : The framing type. </param>
        /// <param name="relayAddress">
        /// Output parameter : The relay address. </param>
        /// <param name="dataBits">
        /// Output parameter : The data bits. </param>
        /// <param name="parity">
        /// Output parameter : The parity. </param>
        /// <param name="stopBits">
        /// Output parameter : The stop bits. </param>
        /// <returns> true if success and false if not </returns>
        public static bool ParseSerialConnectionStringCollection(StringCollection settingObj, out string comPort, out int boudRate,
                                                                  out int framing, out int relayAddress, out int dataBits, out int parity, out int stopBits)
        {
            bool result = true;

            comPort = string.Empty;
            boudRate = 0;
            framing = 0;
            relayAddress = 0;
            dataBits = 0;
            parity = 0;
            stopBits = 0;

            // Any count other than seven means the layout does not match, and all outputs keep
            // their defaults.
            if (settingObj == null || settingObj.Count != 7)
            {
                result = false;
                return result;
            }

            // Indexing is in range after the count check, so the catch only covers unexpected
            // failures.
            try
            {
                comPort = settingObj[0];

                // The TryParse results are ignored, so a field that is not a number becomes 0
                // while the method still returns true.
                int.TryParse(settingObj[1], out boudRate);
                int.TryParse(settingObj[2], out framing);
                int.TryParse(settingObj[3], out relayAddress);
                int.TryParse(settingObj[4], out dataBits);
                int.TryParse(settingObj[5], out parity);
                int.TryParse(settingObj[6], out stopBits);
            }
            catch (Exception)
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Save the filter state in the settings
        /// </summary>
        /// <param name="filter"> The filter. </param>
        public static void SaveFilterInSettings(Melrovex.Common.IFilter filter)
        {
            // Only these filter names are saved; any other name is silently ignored.
            switch (filter.Name)
            {
                case "OnlyModifiedSettings":
                    Settings.Default.SettingsFilterOnlyModified = filter.Enabled;
                    break;
                case "OnlyEditableSettings":
                    Settings.Default.SettingsFilterOnlyEditable = filter.Enabled;
                    break;
                case "ShowControlSettings":
                    Settings.Default.SettingsFilterShowControl = filter.Enabled;
                    break;
                case "ShowProtectionSettings":
                    Settings.Default.SettingsFilterShowProtection = filter.Enabled;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Save the filter state in the settings
        /// </summary>
        /// <param name="filter"> The filter. </param>
        public static void SaveDNPFilterInSettings(Melrovex.Common.IFilter filter)
        {
            // DNP filters use their own settings fields, and only the two modification and
            // editability filters are saved.
            switch (filter.Name)
            {
                case "OnlyModifiedSettings":
                    Settings.Default.DnpFilterOnlyModified = filter.Enabled;
                    break;
                case "OnlyEditableSettings":
                    Settings.Default.DnpFilterOnlyEditable = filter.Enabled;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Save the event filter
        /// </summary>
        /// <param name="filter">
        /// Filter to save
        /// </param>
        public static void SaveEventFilter(Melrovex.Common.IFilter filter)
        {
            // The dictionary can be null when the settings have not held a value yet, so it is
            // created the first time a filter is saved.
            if (Settings.Default.EventFilterDictionary == null)
            {
                Settings.Default.EventFilterDictionary = new SerializableDictionary();
            }

            // Keys are stored in upper case so that ReadEventFilter matches them without regard to
            // case. For example, "Trip" and "TRIP" share one entry.
            Settings.Default.EventFilterDictionary[filter.Name.ToUpper()] = filter.Enabled;
        }

        /// <summary>
        /// Read the requested filed event
        /// </summary>
        /// <param name="key">
        /// Key associated to the field 
        /// </param>
        public static bool ReadEventFilter(string key)
        {
            try
            {
                var eventFilter = Settings.Default.EventFilterDictionary;

                // The key is upper-cased the same way as in SaveEventFilter; a null key is
                // rejected first so ToUpper cannot throw.
                if (!string.IsNullOrEmpty(key) &&
                    eventFilter != null &&
                    eventFilter.ContainsKey(key.ToUpper()))
                {
                    return Settings.Default.EventFilterDictionary[key.ToUpper()];
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }

            // An unknown or empty key, a missing dictionary, or an exception all count as enabled.
            return true;
        }
        #endregion
    }
}
