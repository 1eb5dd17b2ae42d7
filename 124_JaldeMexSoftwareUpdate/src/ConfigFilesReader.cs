/*
 * Collects product descriptions from XML config files in two places: a main directory under the
 * 32-bit Common Program Files folder, and a legacy directory whose path is stored in the 32-bit
 * view of HKLM. LoadAllProductDescriptions reads the main directory first and then adds legacy
 * entries that do not match one already collected. ReadXmlConfigProduct parses one file, and
 * ReadXmlConfigSectionNode takes the code, version and display name from the product element's
 * attributes. MustReadLegacyXmlConfigDirectory is also used by the watcher, so reading and
 * watching cover the same directories.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml;
using Microsoft.Win32;
using SesuContracts;
using SesuUtilities;

namespace JaldeMex.SoftwareUpdate
{
    public static class ConfigFilesReader
    {
        /// <summary>
        /// Recomputed on every access from the special folder and a fixed relative path.
        /// </summary>
        public static string SesuConfigDirectoryPath
        {
            get
            {
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), StringTable.Product_SesuConfigPath);
            }
        }

        /// <summary>
        /// Never returns null. On an exception the list holds whatever was added before the
        /// failure, because one try block covers both directory scans, while errors in single files
        /// are caught inside ReadXmlConfigProduct.
        /// </summary>
        internal static List<ProductDescription> LoadAllProductDescriptions()
        {
            var cfgProducts = new List<ProductDescription>();

            try
            {
                // This if has no braces and guards only the foreach, so the legacy block below
                // runs even when the main directory is missing.
                if (Directory.Exists(SesuConfigDirectoryPath))
                foreach (string file in Directory.GetFiles(SesuConfigDirectoryPath, StringTable.Product_ConfigFile_wildCard))
                {
                    ProductDescription pd = ReadXmlConfigProduct(file);
                    if (pd != null)
                    {
                        cfgProducts.Add(pd);
                    }
                }

                {
                    // check if there is also an old legacy directory
                    string legacyXmlConfigDirectory = GetLegacyXmlConfigDirectory();
                    if (MustReadLegacyXmlConfigDirectory(legacyXmlConfigDirectory))
                    {
                        foreach (string file in Directory.GetFiles(legacyXmlConfigDirectory, StringTable.Product_ConfigFile_wildCard))
                        {
                            ProductDescription legacyPd = ReadXmlConfigProduct(file);
                            if (legacyPd != null)
                            {
                                bool isDuplicateOfNewSesuItem = false;
                                foreach (ProductDescription item in cfgProducts)
                                {
                                    // Matching uses Guid equality on Code and a case-insensitive
                                    // compare on Version. Example: the main directory holds code X
                                    // with version "2.0". A legacy file with X and "2.0" is
                                    // skipped with a warning, but X with "2.1" is added. The list
                                    // also contains legacy entries added earlier, so repeats among
                                    // legacy files are skipped as well.
                                    if (item.Code.Equals(legacyPd.Code) && item.Version.Equals(legacyPd.Version, StringComparison.OrdinalIgnoreCase))
                                    {
                                        isDuplicateOfNewSesuItem = true; // new item exists => read directory takes precedence
                                        break;
                                    }
                                }
                                if (isDuplicateOfNewSesuItem == false)
                                {
                                    cfgProducts.Add(legacyPd);
                                }
                                else
                                {
                                    Global.Log.WarnFormat(StringTable.Product_ConfigFile_confInLegacyDirectoryIgnored, legacyPd.Code.ToString(StringTable.Product_GUID_FormatString).ToUpper(), legacyPd.Version);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringTable.Product_ConfigFile_readDirectoryException, ex);
            }

            return cfgProducts;
        }

        /// <summary>
        /// Both paths get the same file name appended and are then compared case-insensitively, so
        /// "C:\A\" and "c:\a" count as the same directory. Null or empty input returns false
        /// without touching the disk.
        /// </summary>
        public static bool MustReadLegacyXmlConfigDirectory(string legacyPath)
        {
            bool mustRead = false;
            if (!string.IsNullOrEmpty(legacyPath))
            {
                // legacy directory path exists in the registry
                // Must never read from same directory twice.
                if (string.Compare(Path.Combine(legacyPath, StringTable.Product_ConfigFile_sesuConfFile), Path.Combine(SesuConfigDirectoryPath, StringTable.Product_ConfigFile_sesuConfFile), StringComparison.OrdinalIgnoreCase) !=0)
                {
                    if (Directory.Exists(legacyPath))
                    {
                        mustRead = true;
                    }
                }
            }
            return mustRead;
        }

        /// <summary>
        /// Returns null if the key is missing or reading fails, and an empty string if the key
        /// exists without the value. MustReadLegacyXmlConfigDirectory treats both results as "no
        /// legacy directory".
        /// </summary>
        public static string GetLegacyXmlConfigDirectory()
        {
            string path = null;

            try
            {
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    using (RegistryKey key = baseKey.OpenSubKey(StringTable.Registry_Path_FromBase, false))
                    {
                        if (key != null)
                        {
                            // path can remain null
                            path = key.GetValue(StringTable.Registry_ConfigPath, string.Empty).ToString();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringTable.Product_ConfigFile_LegacyDirRegistyReadError, ex);
            }
            return path;
        }

        /// <summary>
        /// A non-null value is written, creating the key if needed. A null value deletes an
        /// existing value, and it does nothing when the key is absent. Unlike the getter, registry
        /// exceptions are not caught here.
        /// </summary>
        public static void SetLegacyXmlConfigDirectory(string value)
        {
            using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
            {
                using (RegistryKey key = baseKey.OpenSubKey(StringTable.Registry_Path_FromBase, true))
                {
                    if (key != null)
                    {
                        if (value != null)
                        {
                            key.SetValue(StringTable.Registry_ConfigPath, value);
                        }
                        else
                        {
                            if (key.GetValue(StringTable.Registry_ConfigPath) != null)
                            {
                                key.DeleteValue(StringTable.Registry_ConfigPath);
                            }
                        }
                    }
                    else
                    {
                        // the key does not exist yet, create it now
                        if (value != null)
                        {
                            using (RegistryKey sesuKey = baseKey.CreateSubKey(StringTable.Registry_Path_FromBase, RegistryKeyPermissionCheck.ReadWriteSubTree))
                            {
                                if (sesuKey != null)
                                {
                                    sesuKey.SetValue(StringTable.Registry_ConfigPath, value);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns null when the file cannot be opened or parsed, when the code attribute is not a
        /// valid GUID, or when the resulting description reports itself invalid. Callers treat null
        /// as "skip this file".
        /// </summary>
        private static ProductDescription ReadXmlConfigProduct(string path)
        {
            Global.Log.Info(StringTable.Product_ConfigFile_readStartedVerbose + path);
            ProductDescription pd = null;

            var settings = new XmlReaderSettings();
            // By default the reader rejects DTDs and throws; ignoring them lets files that contain
            // a DOCTYPE still be read.
            settings.DtdProcessing = DtdProcessing.Ignore;
            try
            { // read a configuration file
                using (XmlReader reader = XmlReader.Create(path, settings))
                {
                    while (reader.Read())
                    {
                        // Only detect start elements.
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            pd = ReadXmlConfigSectionNode(reader);
                        }
                    }

                    if (pd != null)
                    {
                        Global.Log.InfoFormat(StringTable.Product_ConfigFile_infos, pd.DisplayName, pd.Version, pd.Code.ToString(StringTable.Product_GUID_FormatString));
                        if (pd.IsInvalid)
                        {
                            Global.Log.Warn(StringTable.Product_ConfigFile_missingData + path);
                            pd = null;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringTable.Product_ConfigFile_readException, ex);
                pd = null;
            }
            return pd;
        }

        /// <summary>
        /// Always returns a new ProductDescription. Its fields are filled only when the current
        /// element's name matches the product tag, case-insensitively.
        /// </summary>
        private static ProductDescription ReadXmlConfigSectionNode(XmlReader reader)
        {
            var pd = new ProductDescription();
            
            if (reader.Name.Equals(StringTable.Product_ConfigFile_productTag, StringComparison.InvariantCultureIgnoreCase))
            {
                while (reader.MoveToNextAttribute())
                {
                    // loop attributes
                    if (reader.Name.Equals(StringTable.Product_ConfigFile_codeTag, StringComparison.InvariantCultureIgnoreCase))
                    {
                        // The Guid constructor throws on a malformed value; the exception reaches
                        // the catch in ReadXmlConfigProduct, and that file is dropped.
                        pd.Code = new Guid(reader.Value);
                    }
                    else if (reader.Name.Equals(StringTable.Product_ConfigFile_versionTag, StringComparison.InvariantCultureIgnoreCase))
                    {
                        pd.Version = reader.Value;
                    }
                    else if (reader.Name.Equals(StringTable.Product_ConfigFile_displaynameTag, StringComparison.InvariantCultureIgnoreCase))
                    {
                        pd.DisplayName = reader.Value;
                    }
                }
                // Runs with the version just read, which stays at its default if the attribute was
                // absent. A non-null result replaces the version, and the original value is
                // logged.
                string remappedVersion = RegistryUtilities.ReadRegistryLikeOldSesu(pd.Version);
                if (remappedVersion != null)
                {
                    Global.Log.Info(StringTable.Product_ConfigFile_versionRemapped + pd.Version);
                    pd.Version = remappedVersion;
                }
            }
            return pd;
        }
    }
}
