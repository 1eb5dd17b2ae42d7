/*
 * Model-file kind for service DLLs kept in the services folder. Like the other Modbus kinds, it
 * installs into the registry-given data-models folder and copies its metadata when cloned. Its
 * constructor only stores the source, size and language.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    [Serializable]
    [XmlInclude(typeof(ModbusServiceFile))]
    public class ModbusServiceFile : AbstractModbusFile
    {
        public ModbusServiceFile(string fileSource, long size, string language, string rootPath)
          : base(fileSource, size, language)
        {
        }

        public ModbusServiceFile()
        {

        }

        /// <summary>
        /// Returns null when InstallPath is empty or the registry lacks the data-models folder.
        /// Otherwise FileSource, with its brand folder removed, is placed under that folder.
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

        public override string FileType
        {
            get
            {
                return GetType().Name;
            }
        }

        /// <summary>
        /// Parent is left null so the copy is detached, and InstallPath is not carried over.
        /// </summary>
        public override IModelFile Clone()
        {
            return new ModbusServiceFile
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
