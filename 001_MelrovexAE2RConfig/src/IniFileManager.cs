using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

using Melrovex.AE2RConfig;

namespace Melrovex.AE2RConfig
{
    /// <summary>
    /// Holds the whole file in memory as (section, key) -&gt; value. Keys are upper-cased on load
    /// and values kept as written. Changes stay in the table until SaveSettings writes them out.
    /// </summary>
    public class IniFileManager
    {
        public const string GeneralSectionName = "AE2R_GENERAL";
        public const string SerialSectionName = "AE2R_SERIAL";
        public const string ModemSectionName = "AE2R_MODEM";
        public const string EthertnetSectionName = "AE2R_ETHERNET";
        public const string PasswordsSectionName = "AE2R_PASSWORDS";
        
        private const string UseEthernetKey = "UseEthernet";
        private const string UseModemKey = "UseModem";
        
        /// <summary>
        /// Used as the dictionary key. Struct equality compares both strings by case, so a lookup
        /// hits only if both match exactly.
        /// </summary>
        private struct SectionPair
        {
            public string Section;
            public string Key;
        }

        private string iniFilePath;
        private readonly Dictionary<SectionPair, string> keyPairs = new Dictionary<SectionPair, string>();

        /// <summary>
        /// Throws FileNotFoundException if the path does not exist. Read errors pass to the caller.
        /// After loading, entries with invalid names are removed from the serial, modem and
        /// ethernet sections.
        /// </summary>
        public IniFileManager(string iniPath)
        {
            string[] keys;

            iniFilePath = iniPath;
            if (File.Exists(iniPath))
            {
                TextReader reader = null;
                try
                {
                    reader = new StreamReader(iniPath);
                    
                    string currentUltraReaderLine = reader.ReadLine();
                    string sectionName = string.Empty;
                    while (currentUltraReaderLine != null)
                    {
                        // Trimmed first so indented headers and comments are still recognised.
                        currentUltraReaderLine = currentUltraReaderLine.Trim();

                        // Skip blank lines
                        if (string.IsNullOrEmpty(currentUltraReaderLine))
                        {}
                        // Is this a new section?
                        else if (currentUltraReaderLine.StartsWith("[", StringComparison.Ordinal) &&
                                 currentUltraReaderLine.EndsWith("]", StringComparison.Ordinal))
                        {
                            // "[AE2R_SERIAL]" gives "AE2R_SERIAL". The name is upper-cased.
                            // Lines before any header fall into the section with an empty name.
                            sectionName = currentUltraReaderLine.Substring(1, currentUltraReaderLine.Length - 2).ToUpperInvariant();
                        }
                        // Skip comments
                        else if (currentUltraReaderLine.StartsWith(";", StringComparison.Ordinal))
                        {}
                        // The line must contain a key-value pair.
                        else
                        {
                            // Process the key, and make the key be case-insensitive
                            // to facilitate other coding.
                            keys = currentUltraReaderLine.Split(new char[] { '=' }, 2);

                            SectionPair sectionPair;
                            string value = null;
                            sectionPair.Section = sectionName;
                            sectionPair.Key = keys[0].Trim().ToUpperInvariant();
                            if (keys.Length > 1)
                                value = keys[1].Trim();

                            // Make sure we trim off whitespace and add the value
                            // to the key-value pair list
                            if (!string.IsNullOrEmpty(value) && !keyPairs.ContainsKey(sectionPair))
                            {
                                keyPairs.Add(sectionPair, value);
                            }
                        }
                        // The next line
                        currentUltraReaderLine = reader.ReadLine();
                    }

                    // Runs only after the whole file is read, so entries under repeated section
                    // headers are also checked.
                    RemoveInvalidSerialSectionEntries();
                    RemoveInvalidModemSectionEntries();
                    RemoveInvalidEthernetSectionEntries();
                }
                catch (Exception)
                {
                    throw;
                }
                finally
                {
                    if (reader != null)
                    {
                        reader.Close();
                    }
                }
            }
            else
            {
                throw new FileNotFoundException("Unable to locate: " + iniPath);
            }
        }

        /// <summary>
        /// Return the number of connections, i.e. the number of entries
        /// in the section matching the connection type of the ini file.
        /// </summary>
        public int ConnectionsCount
        {
            get
            {
                // Ethernet is checked first because it overrides the modem flag. A file with
                // neither flag counts as serial.
                if (IsEthernetINIFile)
                    return EnumSection(IniFileManager.EthertnetSectionName).Count;
                else if (IsSerialINIFile)
                    return EnumSection(IniFileManager.SerialSectionName).Count;
                else
                    return EnumSection(IniFileManager.ModemSectionName).Count;
            }
        }

        /// <summary>
        /// Returns True if the ini file is for an Ethernet connection,
        /// i.e. if UseEthernet = 1. Works also with older versions.
        /// </summary>
        public bool IsEthernetINIFile
        {
            get
            {
                string useEthernetValue = GetSetting(GeneralSectionName, UseEthernetKey);

                try
                {
                    // A missing value or text that is not an integer, such as "yes", counts as
                    // false.
                    if (string.IsNullOrEmpty(useEthernetValue) || int.Parse(useEthernetValue, System.Globalization.CultureInfo.InvariantCulture) == 0)
                    {
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
                // Only exactly 1 gives true. A value such as 2 gives false.
                return int.Parse(useEthernetValue, System.Globalization.CultureInfo.InvariantCulture) == 1;
            }
        }

        /// <summary>
        /// Returns True if the ini file is for a Serial connection,
        /// i.e. if no other connection specifier is set. This is to work
        /// seamlessly with old version of ini files.
        /// </summary>
        public bool IsSerialINIFile
        {
            get
            {
                // Serial is the fallback. It is true whenever neither flag reads as 1, including
                // when the general section is absent.
                if (IsEthernetINIFile)
                    return false;
                return !IsModemINIFile;
            }
        }

        /// <summary>
        /// Returns True if the ini file is for a Modem connection,
        /// i.e. if UseModem = 1.
        /// </summary>
        public bool IsModemINIFile
        {
            get
            {
                // When both flags are 1, the file counts as ethernet, not modem.
                if (IsEthernetINIFile)
                    return false;
                
                string useModemValue = GetSetting(GeneralSectionName, UseModemKey);

                try
                {
                    if (string.IsNullOrEmpty(useModemValue) || int.Parse(useModemValue, System.Globalization.CultureInfo.InvariantCulture) == 0)
                    {
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
                return int.Parse(useModemValue, System.Globalization.CultureInfo.InvariantCulture) == 1;
            }
        }

        public string IniFilePath
        {
            get
            {
                return this.iniFilePath;
            }
        }

        /// <summary>
        /// Retrieves a value from the ini file based on section and setting names.
        /// </summary>
        public string GetSetting(string sectionName, string settingName)
        {
            SectionPair sectionPair;
            sectionPair.Section = sectionName.ToUpperInvariant();
            sectionPair.Key = settingName.ToUpperInvariant();

            foreach (KeyValuePair<SectionPair, string> kvp in keyPairs)
            {
                // Both sides are upper-cased so the comparison ignores case.
                if (kvp.Key.Section.ToUpperInvariant().Equals(sectionName.ToUpperInvariant()) &&
                    kvp.Key.Key.ToUpperInvariant().Equals(settingName.ToUpperInvariant()))
                {
                    return kvp.Value;
                }
            }
            return (null);
        }

        /// <summary>
        /// Enumerates all the keys in a specified section.
        /// </summary>
        public List<string> EnumSection(string sectionName)
        {
            // Returns a new list, so callers may delete settings while iterating over it.
            List<string> returnList = new List<string>();

            foreach (SectionPair sectionPair in keyPairs.Keys)
            {
                if (sectionPair.Section.Equals(sectionName.ToUpperInvariant()))
                {
                    returnList.Add(sectionPair.Key);
                }
            }
            return returnList;
        }

        /// <summary>
        /// Adds or replaces a setting to the table to be saved.
        /// </summary>
        public void AddSetting(string sectionName, string settingName, string settingValue)
        {
            SectionPair sectionPair;
            sectionPair.Section = sectionName.ToUpperInvariant();
            sectionPair.Key = settingName.ToUpperInvariant();

            // Replaces any existing value, so a key never appears twice.
            if (keyPairs.ContainsKey(sectionPair))
            {
                keyPairs.Remove(sectionPair);
            }
            keyPairs.Add(sectionPair, settingValue);
        }

        /// <summary>
        /// Adds a section or key into the table. Keys with no value can be added too.
        /// It uses the AddSetting(string, string, string) method with a null parameter.
        /// </summary>
        public void AddSetting(string sectionName, string settingName)
        {
            // A null value is saved as a bare key without '='. On reload, such keys are dropped.
            this.AddSetting(sectionName, settingName, null);
        }

        /// <summary>
        /// Deletes a setting from the table.
        /// </summary>
        public void DeleteSetting(string sectionName, string settingName)
        {
            SectionPair sectionPair;
            sectionPair.Section = sectionName.ToUpperInvariant();
            sectionPair.Key = settingName.ToUpperInvariant();

            if (keyPairs.ContainsKey(sectionPair))
            {
                keyPairs.Remove(sectionPair);
            }
        }

        /// <summary>
        /// Saves all the key-value pairs back to a file with the .Ini file format.
        /// </summary>
        public void SaveSettings(string newFilePath)
        {
            ArrayList sections = new ArrayList();
            string tmpValue = string.Empty;
            string strToSave = string.Empty;

            // Add the unique section names to the section list array for
            // processing the publishing in the next step.
            foreach (SectionPair sectionPair in keyPairs.Keys)
            {
                // Sections are written in the order they first appear while enumerating the table.
                if (!sections.Contains(sectionPair.Section))
                    sections.Add(sectionPair.Section);
            }

            // Process Key by Key
            // Add a section and then iterate through to add the associated
            // keys, adding "[SectionName]" at the top.
            foreach (string section in sections)
            {
                // Entries with an empty section name are written without a header line.
                if (!string.IsNullOrEmpty(section))
                {
                    strToSave += "[" + section + "]\r\n";
                }

                // Add keys now
                foreach (SectionPair sectionPair in keyPairs.Keys)
                {
                    if (sectionPair.Section == section)
                    {
                        tmpValue = keyPairs[sectionPair];

                        if (tmpValue != null)
                        {
                            // A null value writes "KEY" only. An empty string writes "KEY=".
                            tmpValue = "=" + tmpValue;
                        }
                        strToSave += sectionPair.Key + tmpValue + "\r\n";
                    }
                }
                strToSave += "\r\n";
            }

            try
            {
                // Overwrites any existing file at the path, writing UTF-8 without a byte order
                // mark.
                TextWriter tw = new StreamWriter(newFilePath);

                // Write out the contents of the string to the file.
                tw.Write(strToSave);
                tw.Close();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Overload.
        /// </summary>
        public void SaveSettings()
        {
            this.SaveSettings(this.iniFilePath);
        }

        /// <summary>
        /// If the entry is not AE and 3 digits, the entry is removed.
        /// </summary>
        private void RemoveInvalidSerialSectionEntries()
        {
            List<string> serialEntries = this.EnumSection(IniFileManager.SerialSectionName);
            for (int i = 0; i < serialEntries.Count; i++)
            {
                // "AE001" is kept. "AE1", "AE0001" and "XAE001" are removed.
                if (!Regex.IsMatch(serialEntries[i].ToUpperInvariant(), "^AE[0-9][0-9][0-9]$"))
                {
                    this.DeleteSetting(IniFileManager.SerialSectionName, serialEntries[i]);
                }
            }
        }

        private void RemoveInvalidModemSectionEntries()
        {
            List<string> modemEntries = this.EnumSection(IniFileManager.ModemSectionName);
            for (int i = 0; i < modemEntries.Count; i++)
            {
                if (!Regex.IsMatch(modemEntries[i].ToUpperInvariant(), "^AE[0-9][0-9][0-9]$"))
                {
                    this.DeleteSetting(IniFileManager.ModemSectionName, modemEntries[i]);
                }
            }
        }

        private void RemoveInvalidEthernetSectionEntries()
        {
            List<string> ethernetEntries = this.EnumSection(IniFileManager.EthertnetSectionName);
            for (int i = 0; i < ethernetEntries.Count; i++)
            {
                if (!Regex.IsMatch(ethernetEntries[i].ToUpperInvariant(), "^AE[0-9][0-9][0-9]$"))
                {
                    this.DeleteSetting(IniFileManager.EthertnetSectionName, ethernetEntries[i]);
                }
            }
        }
    }
}
