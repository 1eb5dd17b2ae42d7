/*
 * Model-file kind for ASettings databases: it installs into the registry-given data-models folder
 * and copies its metadata when cloned. ReadDetails adds nothing beyond the base class.
 */
using System;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;
using System.Security.Cryptography;
using System.IO;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    [Serializable]
    [XmlInclude(typeof(ModbusASettingsFile))]
    public class ModbusASettingsFile : AbstractModbusFile
    {
        public override string FileType
        {
            get
            {
                return GetType().Name;
            }
        }

        /// <summary>
        /// Returns null when the file has no InstallPath or the registry holds no data-models
        /// folder, and either case makes Install throw. Otherwise the destination is FileSource's
        /// relative path, with its brand folder removed, placed under the data-models folder.
        /// </summary>
        public override string GetDestinationFile()
        {
            if (string.IsNullOrEmpty(this.InstallPath))
            {
                return null;
            }

            string modbusDir = GetDataModelsPath();

            if (string.IsNullOrEmpty(modbusDir))
            {
                return null;
            }
            string destFileName = Supplier.RemoveBrandDirecory(this.FileSource);
            return Path.Combine(modbusDir, destFileName);
        }

        public ModbusASettingsFile(string fileSource, long size, string language, string rootPath)
          : base(fileSource, size, language)
        {
            this.ReadDetails(rootPath);
        }

        public ModbusASettingsFile()
        : base()
        {
        }


        public override void ReadDetails(string rootPath)
        {
            base.ReadDetails(rootPath);
        }

        /// <summary>
        /// The copy has Parent set to null, so it is detached from any owner, and takes the
        /// remaining metadata fields directly. InstallPath is not set on it.
        /// </summary>
        public override IModelFile Clone()
        {
            return new ModbusASettingsFile
            {
                FileSource = this.FileSource,
                Language = this.Language,
                Parent = null,
                Selected = this.Selected,
                Size = this.Size,
                SupplierName = this.SupplierName,
                ModificationDate = this.ModificationDate,
                CannotInstallMessage = this.CannotInstallMessage,
                IsNonReplaceable = this.IsNonReplaceable,
                ModelNumbers = this.ModelNumbers,
                MD5 = this.MD5,
            };
        }
    }
}
