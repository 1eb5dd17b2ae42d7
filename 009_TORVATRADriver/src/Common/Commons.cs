/*
 * Holds driver-wide constants and path settings, and loads the per-language description file that
 * defines groups. Path values are static fields seeded from the application settings and can be
 * reassigned at run time, while the Default properties reread the settings on every access.
 * LoadGroups reads the description file under rootPath joined with IndexPath. When that read
 * fails, it calls RecoverGroupFile, which copies the file kept beside the executing assembly, and
 * then reads once more. Other helpers check index version compatibility, detect installed data
 * models, turn language keys into messages and read a protocol's install folder from the registry.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using TORVATRA.Driver.ServiceSharedClasses;
using Melrovex.Common;
using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using Melrovex.DescriptionReader.Exceptions;
using Melrovex.Globalization;

namespace TORVATRA.Driver.Common
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Gendarme.Rules.Naming", "AvoidRedundancyInTypeNameRule", Justification = "Commons class contains only one base method for driver.")]
    /// <summary>
    /// Klasa zawiera stałe używane przez driver
    /// </summary>
    public sealed class Commons
    {
        /// <summary>
        /// Language value for model files that are selected whatever languages the user picks;
        /// ModbusProtocolServices compares model file languages against it.
        /// </summary>
        public const string LANGUAGE_INDEPENDENT = "lang_ind";

        public const string INDEX_CACHE_FOLDER_NAME = "Cache";

        public const string OLD_COMPRESSED_FILE_EXTENSION = "cdm";
        public const string COMPRESSED_FILE_EXTENSION = "scdm";

        public const string OLD_ARCHIVE_FILE_EXTENSION = "dma";
        public const string ARCHIVE_FILE_EXTENSION = "sdma";

        public const int MAX_NUMBER_OF_FILES_TO_EXTRACT = 30;

        /// <summary>
        /// The private constructor blocks instances, so the class is used only through its static
        /// members.
        /// </summary>
        private Commons()
        {
        }

        /// <summary>
        /// Each Default property reads the settings object on every access, so it keeps the
        /// configured value even after IndexPath, IndexFileName or the other settable properties
        /// below are reassigned.
        /// </summary>
        public static string DefaultIndexPath
        {
            get
            {
                return TORVATRA.Driver.Properties.Settings.Default.IndexPath;
            }
        }

        public static string DefaultIndexFileName
        {
            get
            {
                return TORVATRA.Driver.Properties.Settings.Default.IndexFileName;
            }
        }

        public static string DefaultCompressedIndexFileName
        {
            get
            {
                return TORVATRA.Driver.Properties.Settings.Default.CompressedIndexFileName;
            }
        }

        public static string DefaultCompressedDataModelsFileName
        {
            get
            {
                return TORVATRA.Driver.Properties.Settings.Default.CompressedDataModelsFileName;
            }
        }

        public static string DefaultServiceDirectoryPath
        {
            get
            {
                // Joins three parts: the common application data folder, the product version, and
                // the ServiceDataDirectoryName setting. For example, version 2.1 with directory
                // name Svc gives <common data folder>\2.1\Svc.
                return System.IO.Path.Combine(System.IO.Path.Combine(Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Store_CommonApplicationData), System.Windows.Forms.Application.ProductVersion), TORVATRA.Driver.Properties.Settings.Default.ServiceDataDirectoryName);
            }
        }

        /// <summary>
        /// Folder joined onto rootPath by LoadGroups and RecoverGroupFile to find the description
        /// file. It starts as the IndexPath setting.
        /// </summary>
        public static string IndexPath
        {
            get
            {
                return indexPath;
            }
            set
            {
                indexPath = value;
            }
        }
        /// <summary>
        /// Static initializers like this one copy the setting string once, when the class is first
        /// used. Later changes to the settings object do not reach the field.
        /// </summary>
        private static string indexPath
            = TORVATRA.Driver.Properties.Settings.Default.IndexPath;

        public static string IndexFileName
        {
            get
            {
                return indexFileName;
            }
            set
            {
                indexFileName = value;
            }
        }
        private static string indexFileName
            = TORVATRA.Driver.Properties.Settings.Default.IndexFileName;

        public static string CompressedIndexFileName
        {
            get
            {
                return compressedIndexFileName;
            }
            set
            {
                compressedIndexFileName = value;
            }
        }
        private static string compressedIndexFileName
            = TORVATRA.Driver.Properties.Settings.Default.CompressedIndexFileName;

        public static string CompressedDataModelsFileName
        {
            get
            {
                return compressedDataModelsFileName;
            }
            set
            {
                compressedDataModelsFileName = value;
            }
        }
        private static string compressedDataModelsFileName
            = TORVATRA.Driver.Properties.Settings.Default.CompressedDataModelsFileName;

        /// <summary>
        /// Has no initializer, so it stays null until something assigns it.
        /// </summary>
        public static string RemoteIndexCachePath { get; set; }

        public static string SourceFileName
        {
            get { return sourceFileName; }
            set { sourceFileName = value; }
        }
        private static string sourceFileName = TORVATRA.Driver.Properties.Settings.Default.SourceFileName;

        public static bool IsIndexVersionCompatible(string indexVersion)
        {
            const string minSpecVersion = "3.2.0.0";

            //Temporary dirty patch
            //Driver generates versions x.x.1.501, spec has x.x.1, and this leads to incompatibility
            if (indexVersion.Equals("1.0.808.501"))
                return true;

            var minArray = minSpecVersion.Split('.');
            var indexVersionArray = indexVersion.Split('.');

            // Missing parts of the version count as zero; a part that is not a number makes it
            // incompatible.
            for (int i = 0; i < 4; i++)
            {
                // specNum is reset to zero on every pass, which is what lets a missing trailing
                // part compare as zero.
                int minNum, specNum = 0;
                if (!int.TryParse(minArray[i], out minNum))
                    return false;

                // The length check comes first, so a short version string never indexes past its
                // array.
                if (i < indexVersionArray.Length && !int.TryParse(indexVersionArray[i], out specNum))
                    return false;

                if (minNum > specNum)
                    return false;
                else if (minNum < specNum)
                    return true;
            }

            return true;
        }

        /// <summary>
        /// Formats the DescriptionFileName setting with the current language as the only argument,
        /// so each language gets its own file name.
        /// </summary>
        public static string GetDescriptionsFileName()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture,
                TORVATRA.Driver.Properties.Settings.Default.DescriptionFileName,
                Melrovex.Globalization.LanguageResources.Language);
        }

        /// <summary>
        /// Applies the same formatting to each key of AvailableLanguages, in that collection's
        /// order. An empty collection gives an empty list.
        /// </summary>
        public static List<string> GetDescriptionsFileNames()
        {
            List<string> descriptions = new List<string>();

            foreach (var keyValue in Melrovex.Globalization.LanguageResources.AvailableLanguages)
            {
                descriptions.Add(
                string.Format(System.Globalization.CultureInfo.InvariantCulture,
                TORVATRA.Driver.Properties.Settings.Default.DescriptionFileName,
                keyValue.Key));
            }

            return descriptions;
        }

        /// <summary>
        /// Copies the current language's description file from the executing assembly's folder to
        /// rootPath joined with IndexPath, overwriting any file already there. Returns true only
        /// when the copy succeeds. IO and description-reader errors are logged and give false;
        /// other exception types propagate to the caller.
        /// </summary>
        public static bool RecoverGroupFile(string rootPath)
        {
            string descriptionsFile = Commons.GetDescriptionsFileName();
            string descriptionsFileFolder = System.IO.Path.Combine(rootPath, Commons.IndexPath);
            string descriptionsFilePath = System.IO.Path.Combine(descriptionsFileFolder, descriptionsFile);

            // The folder is created before the copy because File.Copy does not create a missing
            // destination directory.
            IOServices.CreateDirectory(descriptionsFileFolder);

            try
            {
                string defaultDescriptions = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), descriptionsFile);
                Logger.TORVATRALog.Info(string.Format("{0} {1}", LanguageResources.GetString("AddingFile"), descriptionsFile));
                System.IO.File.Copy(defaultDescriptions, descriptionsFilePath, true);

                return true;
            }
            catch (IOException ioex)
            {
                Logger.TORVATRALog.Debug("Cannot copy description file due to error:");
                Logger.TORVATRALog.Debug(ioex.Message);
                Logger.TORVATRALog.Debug(".");
                Logger.TORVATRALog.Error(LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"));
            }
            catch (DescriptionReaderException readex)
            {
                Logger.TORVATRALog.Debug("Description reading fatal error:");
                Logger.TORVATRALog.Debug(readex.Message + ".");
            }

            return false;
        }

        /// <summary>
        /// Per-thread flag that lets LoadGroups recover only once within a call chain. Each thread
        /// has its own copy, so loads running on other threads can still recover.
        /// </summary>
        [ThreadStatic]
        private static bool recoveringGroups;

        /// <summary>
        /// Returns the groups parsed from the description file, or null. A missing file, a null
        /// result from the reader and any thrown exception are all logged, and each one leads to a
        /// recovery attempt. The reader's LastError only chooses which message is logged, and error
        /// kinds not listed here are not logged.
        /// </summary>
        public static GroupContainer LoadGroups(string rootPath)
        {
            GroupContainer groups = null;

            string descriptionsFile = Commons.GetDescriptionsFileName();
            string descriptionsFileFolder = System.IO.Path.Combine(rootPath, Commons.IndexPath);
            string descriptionsFilePath = System.IO.Path.Combine(descriptionsFileFolder, descriptionsFile);

            try
            {
                if (File.Exists(descriptionsFilePath))
                {
                    groups = DescriptionFileReader.GetGroupsFromXMLFile(descriptionsFilePath);

                    if (groups == null)
                    {
                        if (DescriptionFileReader.LastError == DescriptionReaderErrorType.NoDataInFile
                            || DescriptionFileReader.LastError == DescriptionReaderErrorType.SchemaError)
                        {
                            Logger.TORVATRALog.Error(descriptionsFilePath + ": " +
                                LanguageResources.GetString("DescriptionFileContainsWrongData"));
                        }
                        else if(DescriptionFileReader.LastError == DescriptionReaderErrorType.FileNotFound)
                        {
                            Logger.TORVATRALog.Error(LanguageResources.GetString("ApplicationUnableReadFile")
                                + ": " + descriptionsFilePath);
                        }
                    }
                }
                else
                {
                    Logger.TORVATRALog.Error(descriptionsFilePath + ": " +
                        LanguageResources.GetString("DescriptionFileDontExist"));
                }
            }
            catch (Exception e)
            {
                Logger.TORVATRALog.Debug("Cannot load description due to error:");
                Logger.TORVATRALog.Debug(e.Message);
                if (e.InnerException != null)
                    Logger.TORVATRALog.Debug(string.Format("inner exception {0}", e.InnerException.Message) + ".");
                Logger.TORVATRALog.Debug("Trying to copy default description file");
            }

            // Retries once after a successful copy; if the copied file still fails to load,
            // null is returned.
            if (groups == null && !recoveringGroups && RecoverGroupFile(rootPath))
            {
                // The flag is set only after RecoverGroupFile succeeds. The finally block clears
                // it even if the nested load throws, so a later call can recover again.
                recoveringGroups = true;
                try
                {
                    return LoadGroups(rootPath);
                }
                finally
                {
                    recoveringGroups = false;
                }
            }

            return groups;
        }

        public static bool DataModelsInstalled
        {
            get
            {
                // True when at least one of the three protocol folders under the data-models path
                // exists and directly contains a file; subfolders are not searched. A null or
                // empty data-models path gives false.
                string dataModelsPath = Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.RegistryKey_IEDModels);

                if (string.IsNullOrEmpty(dataModelsPath))
                {
                    return false;
                }

                string iec870 = Path.Combine(dataModelsPath, "IEC870-5-103");
                string modbus = Path.Combine(dataModelsPath, "Modbus");
                string courier = Path.Combine(dataModelsPath, "Courier");
                if ((!Directory.Exists(iec870) || Directory.GetFiles(iec870).Length == 0)
                    && (!Directory.Exists(modbus) || Directory.GetFiles(modbus).Length == 0)
                    && (!Directory.Exists(courier) || Directory.GetFiles(courier).Length == 0))
                {
                    return false;
                }

                return true;
            }
        }
        public static string TryGetMessagesFromLanguageKey(string key)
        {
            // Replace removes every occurrence of IDS_, not only the prefix: IDS_Save looks up
            // Save, and IDS_A_IDS_B looks up A_B. Null, empty or unprefixed keys get the fixed
            // fallback message.
            if (!string.IsNullOrEmpty(key) && key.StartsWith("IDS_"))
            {
                return Melrovex.Globalization.LanguageResources.GetString(key.Replace("IDS_", string.Empty));
            }

            return Melrovex.Globalization.LanguageResources.GetString("DefaultMsgFileCannotBeOverwrittenRemoveFirst");
        }

        /// <summary>
        /// Reads the InstallDirKeyValueName value from a local-machine registry subkey. For each of
        /// the three recognized protocols, the subkey is the RegistryKeyName setting, a backslash,
        /// and the CourierDataModelsRegistryKey setting.
        /// </summary>
        public static string DataModelsRootPath(string protocol)
        {
            string subKey = string.Empty;
            // The match is exact and case-sensitive; any other protocol leaves subKey empty, and
            // the empty subkey is still passed to the registry lookup.
            switch (protocol)
            {
                case "Courier":
                    subKey = string.Format("{0}\\{1}",
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName,
                        TORVATRA.Driver.Properties.Settings.Default.CourierDataModelsRegistryKey);
                    break;
                case "IEC870-5-103":
                    subKey = string.Format("{0}\\{1}",
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName,
                        TORVATRA.Driver.Properties.Settings.Default.CourierDataModelsRegistryKey);
                    break;
                case "Modbus":
                    subKey = string.Format("{0}\\{1}",
                        TORVATRA.Driver.Properties.Settings.Default.RegistryKeyName,
                        TORVATRA.Driver.Properties.Settings.Default.CourierDataModelsRegistryKey);
                    break;
                default:
                    break;
            }

            return AppRegistry.GetLocMachineSubkeyValueAsString(subKey, TORVATRA.Driver.Properties.Settings.Default.InstallDirKeyValueName);
        }
    }
}
