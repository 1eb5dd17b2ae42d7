/*
 * Model-file kind for Modbus data and set files; on construction it works out the device model
 * numbers a file supports. ReadDetails picks one of three sources: the binary header of a .SET
 * file, the Equipment table of an .MDB database mapped through the factory's shared DeviceId
 * table, or the name of the folder holding the file. The database source depends on
 * ModbusFileFactory.ReadModbusSupportedModels having filled that table first; while the table is
 * empty, database rows add no model numbers. Install comes from the base class, with
 * GetDestinationFile giving the target.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Common.Database;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;
using Melrovex.Globalization;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    [Serializable]
    [XmlInclude(typeof(ModbusFile))]
    public class ModbusFile : AbstractModbusFile
    {
        public override string FileType
        {
            get
            {
                return this.GetType().Name;
            }
        }

        /// <summary>
        /// Set only for .SET files, by ReadHeader; it stays null for all other files.
        /// </summary>
        public SetModbusHeader Header
        {
            get;
            private set;
        }

        /// <summary>
        /// Unlike its sibling kinds, it logs an error when the registry lacks the data-models
        /// folder. Both null cases make Install throw.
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
                TORVATRALog.Error(LanguageResources.GetString("ApplicationCannotFindRegistryEntry"));
                return null;
            }

            string destFileName = Supplier.RemoveBrandDirecory(this.FileSource);

            return Path.Combine(modbusDir, destFileName);
        }

        public ModbusFile(string fileSource, long size, string language, string rootPath)
          : base(fileSource, size, language)
        {
            this.ReadDetails(rootPath);
        }

        public ModbusFile()
          : base()
        {
        }

        /// <summary>
        /// ModelNumbers is replaced with a fresh list before any branch adds to it, so any earlier
        /// values are dropped.
        /// </summary>
        public override void ReadDetails(string rootPath)
        {
            base.ReadDetails(rootPath);

            this.Version = ModbusVersionHelper.GetVersion(this.FileSource);

            this.ModelNumbers = new NotRepeatingList<string>();
            FileInfo fileInfo = new FileInfo(this.FileSource);
            // For example, Pump.SET goes to the header, Protocols.mdb or Texts.mdb take the folder
            // name, and any other file is read as a database.
            if (ModbusFileType.Set == ModbusFileFactory.FileTypeByFileName(fileInfo.FullName))
            {
                ReadHeader(rootPath);
            }
            else if (!ModbusFileFactory.IsFileReadDuringIndexing(Path.GetFileName(this.FileSource)))
            {
                this.ModelNumbers.Add(ModbusFileFactory.GetModelNumberFromFilePath(this.FileSource));
            }
            else
            {
                ReadDataFile(rootPath);
            }
        }




        /// <summary>
        /// Adds model numbers from the database found at rootPath combined with FileSource. A
        /// missing Equipment table, an empty result set or any exception falls back to the model
        /// number taken from the folder name. A null connection adds nothing.
        /// </summary>
        private void ReadDataFile(string rootPath)
        {
            OleDbDataAdapter pDataAdapter = null;
            DatabaseAdapter dataAdapter = null;

            try
            {
                var fullPath = Path.Combine(rootPath, this.FileSource);
                using (dataAdapter = new DatabaseAdapter())
                {
                    dataAdapter.InitConnection(fullPath);
                    if (dataAdapter.Connection != null)
                    {
                        if (!ModbusMdbFileCommand.CheckIfEquipmentTableExist(dataAdapter.Connection))
                        {
                            this.ModelNumbers.Add(ModbusFileFactory.GetModelNumberFromFilePath(this.FileSource));
                            // Returning here still runs the finally block, which releases the
                            // adapters.
                            return;
                        }
                        // Each row's DeviceId is looked up in ModbusSupportedModelNumbers, and
                        // rows whose id is absent add nothing.
                        pDataAdapter = ModbusMdbFileCommand.CreateSelectEquipmentsAdapter(dataAdapter.Connection);

                        DataSet pModbusDataSet = new DataSet();
                        pDataAdapter.Fill(pModbusDataSet);
                        if (pModbusDataSet.Tables.Count > 0)
                        {
                            foreach (DataRow dataRow in pModbusDataSet.Tables[0].Rows)
                            {
                                var devid = dataRow["DeviceId"].ToString();
                                if (ModbusFileFactory.ModbusSupportedModelNumbers.ContainsKey(devid))
                                {
                                    this.ModelNumbers.Add(ModbusFileFactory.ModbusSupportedModelNumbers[devid]);
                                }
                            }
                        }
                        else
                        {
                            //add modbus model path
                            this.ModelNumbers.Add(ModbusFileFactory.GetModelNumberFromFilePath(this.FileSource));
                        }
                        dataAdapter.Connection.Close();
                    }
                }
            }
            catch
            {
                this.ModelNumbers.Add(ModbusFileFactory.GetModelNumberFromFilePath(this.FileSource));
            }
            finally
            {
                // Runs on every exit path, including the early return and the catch.
                if (pDataAdapter != null)
                {
                    pDataAdapter.Dispose();
                }
                if (dataAdapter != null)
                {
                    if (dataAdapter.Connection != null)
                    {
                        dataAdapter.Connection.Close();
                    }
                    dataAdapter.Dispose();
                }
            }
        }

        /// <summary>
        /// Reads the .SET header from rootPath combined with FileSource. A model number is added
        /// only when the header passed its signature checks and its name field is not blank, so an
        /// invalid header leaves ModelNumbers empty.
        /// </summary>
        protected void ReadHeader(string rootPath)
        {
            string fullPath = Path.Combine(rootPath, this.FileSource);

            this.Header = new SetModbusHeader(fullPath);

            if (this.Header.IsInicialized)
            {
                if (!string.IsNullOrEmpty(this.Header.ModelNumber))
                {
                    this.ModelNumbers.Add(this.Header.ModelNumber);
                }
            }
        }

        /// <summary>
        /// Parent is set to null so the copy belongs to no parent; InstallPath is not copied.
        /// </summary>
        public override IModelFile Clone()
        {
            return new ModbusFile
            {
                FileSource = this.FileSource,
                Language = this.Language,
                Parent = null,
                Selected = this.Selected,
                Size = this.Size,
                SupplierName = this.SupplierName,
                Version = this.Version,
                ModificationDate = this.ModificationDate,
                CannotInstallMessage = this.CannotInstallMessage,
                IsNonReplaceable = this.IsNonReplaceable,
                ModelNumbers = this.ModelNumbers,
                MD5 = this.MD5,
            };
        }
    }
}
