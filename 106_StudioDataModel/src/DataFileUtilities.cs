/*
 * Static helpers for data files: they classify a file by its extension, map a file type to a
 * localized description, find the folder of a device that would accept a given file, and turn a
 * device type number into display text. ObtainDataFileTypeFromName only extracts the extension and
 * hands it to ObtainDataFileTypeFromExtension, which runs a chain of tests where the first match
 * wins. The other methods do not depend on each other.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using System;
using System.Text.RegularExpressions;

namespace Studio.Data.Model
{
    #region NamespaceImports
    using System.IO;
    #endregion
    // ----------------------------------------------------------------------------
    public class DataFileUtilities
    {
        #region Constructors
        /// <summary>
        /// Private, so the class cannot be instantiated from outside; every member shown is static.
        /// </summary>
        private DataFileUtilities()
        {
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Returns file type info from name.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static DataFileType ObtainDataFileTypeFromName(String name)
        {
            // Path.GetExtension keeps the dot, so "plan.001" passes ".001". A name without an
            // extension passes an empty string and ends as NotSet, while a null name passes null,
            // which Regex.IsMatch rejects with ArgumentNullException.
            return ObtainDataFileTypeFromExtension(Path.GetExtension(name));
        }

        /// <summary>
        /// Returns file type info from file extension.
        /// </summary>
        /// <param name="extension"></param>
        /// <returns></returns>
        public static DataFileType ObtainDataFileTypeFromExtension(String extension)
        {
            // No lowercasing happens here. Applying GetExtension again reduces both ".btc" and
            // "C:\data\a.btc" to ".btc", but a bare "btc" without its dot becomes empty and so
            // ends as NotSet. The fixed extensions below are compared ignoring case instead.
            String lowerCaseExtension = Path.GetExtension(extension);

            // A dot followed by exactly three digits, e.g. ".001" or ".250", marks a data model
            // file; because it is tested first, it takes precedence over every later rule.
            if (Regex.IsMatch(lowerCaseExtension, @"^.\d{3}$"))
            {
                return DataFileType.DataModelFile;
            }
            else if (String.Equals(lowerCaseExtension, ".btc", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.BtcFile;
            }
            else if (String.Equals(lowerCaseExtension, ".bbt", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.BbtFile;
            }
            else if (String.Equals(lowerCaseExtension, ".bmf", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.BmfFile;
            }
            else if (String.Equals(lowerCaseExtension, ".bcs", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.BcsFile;
            }
            else if (String.Equals(lowerCaseExtension, ".x3v", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.SettingFile;
            }
            else if (Regex.IsMatch(lowerCaseExtension, @"^.[dfkmpqrstuwDFKMPQRSTUW][1-9]v$"))
            {
                return DataFileType.SettingFile;
            }
            else if (String.Equals(lowerCaseExtension, ".x4v", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.SettingFile;
            }
            else if (String.Equals(lowerCaseExtension, ".set", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.SettingFile;
            }
            else if (String.Equals(lowerCaseExtension, ".hex", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.HexFile;
            }
            else if (String.Equals(lowerCaseExtension, ".xml", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.XmlFile;
            }
            else if (String.Equals(lowerCaseExtension, ".mkt", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.MktFile;
            }
            else if (String.Equals(lowerCaseExtension, ".szt", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.SztFile;
            }
            else if (String.Equals(lowerCaseExtension, ".log", StringComparison.InvariantCultureIgnoreCase))
            {
                return DataFileType.LogFile;
            }
            // Every extension not matched above, including an empty one, yields NotSet.
            return DataFileType.NotSet;
        }

        /// <summary>
        /// Returns description of file type.
        /// </summary>
        /// <param name="dataFileType"></param>
        /// <returns></returns>
        public static String ObtainDataFileDescription(DataFileType dataFileType)
        {
            // Types without a case below, such as DataModelFile, SettingFile, LogFile and NotSet,
            // leave this null, and null is what callers receive.
            String description = null;

            switch (dataFileType)
            {
                // Btc, hex and xml files share one resource key and therefore one description.
                case DataFileType.BtcFile:
                case DataFileType.HexFile:
                case DataFileType.XmlFile:
                    description = LanguageResources.GetString("BayTemplateConfiguratorFiles"); ;
                    break;

                case DataFileType.BbtFile:
                    description = LanguageResources.GetString("BinaryBayTemplateFiles"); ;
                    break;

                case DataFileType.BmfFile:
                    description = LanguageResources.GetString("BinaryMacroFiles"); ;
                    break;

                case DataFileType.BcsFile:
                    description = LanguageResources.GetString("BinaryCharactersetFiles"); ;
                    break;

                case DataFileType.MktFile:
                    description = LanguageResources.GetString("BTCMacroFiles"); ;
                    break;

                case DataFileType.SztFile:
                    description = LanguageResources.GetString("BTCCharactersetFiles"); ;
                    break;
            }

            return description;
        }

        /// <summary>
        /// Obtain destination folder for specified file.
        /// </summary>
        /// <param name="device"></param>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public static DataFileFolder ObtainDestinationFolder(DataDevice device, String filePath)
        {
            // A null device returns null before any lookup.
            if (device == null)
            {
                return null;
            }

            // Folders are tried in the order GetAllChildrenByType yields them, and the first
            // compatible one wins; when two folders accept the file, only the earlier one is
            // returned.
            foreach (DataFileFolder dataFileFolder in device.GetAllChildrenByType<DataFileFolder>())
            {
                // A probe DataFile with id -1 and this folder as parent is built for each folder.
                // Here it serves only to ask the folder's collection, through IsCompatible,
                // whether such a file would fit.
                DataFile file = new DataFile(-1, filePath, dataFileFolder);

                if (dataFileFolder.Elements.IsCompatible(file))
                {
                    return dataFileFolder;
                }
            }

            // No compatible folder, or a device without file folders, also gives null.
            return null;
        }
        #endregion
        /// <summary>
        /// Gets the string text associated with a device type.
        /// </summary>
        /// <param name="deviceType">The integer corresponding to a device type.</param>
        /// <returns>The string associated with the device type.</returns>
        public static string GetDeviceTypeDescription(int deviceType)
        {
            // The localized "Unknown" is the fallback for numbers with no DeviceTypeEnum member
            // and for members without a case below.
            String deviceTypeName = LanguageResources.GetString("Unknown");

            // IsDefined tests the raw number against the declared members, so a number beyond the
            // enum's range never reaches the switch.
            if (Enum.IsDefined(typeof(DeviceTypeEnum), deviceType))
            {
                switch ((DeviceTypeEnum)deviceType)
                {
                    case DeviceTypeEnum.KSeries:
                        deviceTypeName = "KSeries";       // Trans Scada
                        break;
                    case DeviceTypeEnum.LFZR:
                        deviceTypeName = "LFZR";                  // Line Dif with Charge
                        break;
                    case DeviceTypeEnum.LSeries:
                        deviceTypeName = "LSeries";       // Line
                        break;
                    case DeviceTypeEnum.Modulex:
                        deviceTypeName = "Modulex";
                        break;
                    case DeviceTypeEnum.MSeries:
                        deviceTypeName = "MSeries";      // Monitoring
                        break;
                    case DeviceTypeEnum.NonMelrovex:
                        deviceTypeName = "NonMelrovex";
                        break;
                    // None is shown as the localized "Any"; every other case writes fixed,
                    // untranslated text.
                    case DeviceTypeEnum.None:
                        deviceTypeName = LanguageResources.GetString("Any");
                        break;
                    case DeviceTypeEnum.P740:
                        deviceTypeName = "P740";          // Central Network
                        break;
                    // Apart from None, PX10 is the only member whose text differs from its name.
                    case DeviceTypeEnum.PX10:
                        deviceTypeName = "PX10/V11X";                  // Bay Ctrl and Monitoring
                        break;
                    case DeviceTypeEnum.PX20:
                        deviceTypeName = "PX20";                  // Bus Suppervising
                        break;
                    case DeviceTypeEnum.PX30:
                        deviceTypeName = "PX30";                  // Power Transformers
                        break;
                    case DeviceTypeEnum.PX40:
                        deviceTypeName = "PX40";          // Line Difference
                        break;
                    case DeviceTypeEnum.S30:
                        deviceTypeName = "S30";
                        break;
                    case DeviceTypeEnum.P3:
                        deviceTypeName = "P3";
                        break;
                    case DeviceTypeEnum.P5:
                        deviceTypeName = "P5";
                        break;
                    default:
                        break;
                }
            }

            return deviceTypeName;
        }
    }
}
