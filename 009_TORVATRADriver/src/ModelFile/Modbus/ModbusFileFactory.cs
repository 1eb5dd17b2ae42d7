/*
 * Classifies Modbus files by extension, name and folder, creates the matching model-file object,
 * and keeps a process-wide map from device ids to model numbers. FileTypeByFileName is the core
 * test. DeviceTypeByFileName turns its result into a device-type string, and CreateByDeviceType or
 * CreateByFileType build an AbstractModbusFile from that string or from a stored type name,
 * falling back to ModbusFile. ReadModbusSupportedModels searches a folder tree for the ASettings
 * database and reloads ModbusSupportedModelNumbers from it. ModbusFile reads that map while
 * indexing database files, so the map must be loaded first.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using Melrovex.Globalization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Common.Database;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    public static class ModbusFileFactory
    {
        /// <summary>
        /// .MDB files directly inside a folder of this name are not classed as data files.
        /// </summary>
        public const string UPPER_FOLDER_NAME = "Defaults";
        /// <summary>
        /// .DLL files count as services only inside a folder of exactly this name, compared without
        /// regard to case.
        /// </summary>
        public const string SERVICES_FOLDER_NAME = "~ Services";
        public const string ASETTINGS_PREFIX = "ASettings";
        public const string ASETTINGS_DEVTYPE = "ASettings";
        public const string SERVICES_DEVTYPE = "Services";

        /// <summary>
        /// Maps a stored type name back to an empty object; any unmatched name, including null,
        /// yields ModbusFile.
        /// </summary>
        public static AbstractModbusFile CreateByFileType(string fileType)
        {
            if (fileType == typeof(ModbusASettingsFile).Name)
            {
                return new ModbusASettingsFile();
            }


            if (fileType == typeof(ModbusServiceFile).Name)
            {
                return new ModbusServiceFile();
            }

            return new ModbusFile();
        }

        /// <summary>
        /// Device-type strings come from DeviceTypeByFileName. Anything other than the ASettings or
        /// Services strings, including a model name, gives ModbusFile.
        /// </summary>
        public static AbstractModbusFile CreateByDeviceType(string deviceType)
        {
            switch (deviceType)
            {
                case ASETTINGS_DEVTYPE:
                    return new ModbusASettingsFile();
                case SERVICES_DEVTYPE:
                    return new ModbusServiceFile();
                default:
                    return new ModbusFile();
            }
        }

        public static AbstractModbusFile CreateByDeviceType(string deviceType, string fileSource,
          long size, string languageName, string rootPath)
        {
            switch (deviceType)
            {
                case ASETTINGS_DEVTYPE:
                    return new ModbusASettingsFile(fileSource, size, languageName, rootPath);
                case SERVICES_DEVTYPE:
                    return new ModbusServiceFile(fileSource, size, languageName, rootPath);
                default:
                    return new ModbusFile(fileSource, size, languageName, rootPath);
            }
        }

        /// <summary>
        /// Data and Set files fall to the default branch and get a model name from their folder.
        /// For example, for Pump Group/Foo.mdb the folder "Pump Group" becomes "PUMP". When
        /// Supplier.IsInBrandDirectory is true, the grandparent folder is used instead.
        /// </summary>
        public static string DeviceTypeByFileName(string filePath)
        {
            switch (FileTypeByFileName(filePath))
            {
                case ModbusFileType.Unknown:
                    return string.Empty;
                case ModbusFileType.ASettings:
                    return ASETTINGS_DEVTYPE;
                case ModbusFileType.Service:
                    return SERVICES_DEVTYPE;
                default:
                    string directoryName;
                    var fileInfo = new FileInfo(filePath);
                    if (Supplier.IsInBrandDirectory(fileInfo))
                    {
                        directoryName = fileInfo.Directory.Parent.Name; // XXXXXXXXXXX/BBBBBBBBBBBB/SSSSS.MDB -> XXXXXXXXX
                    }
                    else
                    {
                        directoryName = fileInfo.Directory.Name; // XXXXXXXXXXX/SSSSS.MDB -> XXXXXXXXX
                    }
                    return getModelDeviceTypeName(directoryName); // Model
            }
        }

        /// <summary>
        /// The tests run in order and the first match wins, so an .MDB file whose name starts with
        /// ASettings counts as ASettings even outside Defaults. Any other .MDB file counts as Data
        /// unless its folder is Defaults, in which case it ends up Unknown. Extension includes the
        /// dot and all comparisons ignore case, so data.mdb and DATA.MDB are classified alike.
        /// </summary>
        public static ModbusFileType FileTypeByFileName(string filePath)
        {
            var fileInfo = new FileInfo(filePath);

            if (fileInfo.Extension.EndsWith("MDB", StringComparison.InvariantCultureIgnoreCase) &&
              fileInfo.Name.StartsWith(ASETTINGS_PREFIX, StringComparison.InvariantCultureIgnoreCase))
            {
                // Is ASetting file 
                return ModbusFileType.ASettings;
            }
            if (fileInfo.Extension.EndsWith("MDB", StringComparison.InvariantCultureIgnoreCase) &&
              !fileInfo.Directory.Name.Equals(UPPER_FOLDER_NAME, StringComparison.InvariantCultureIgnoreCase))
            {
                // Is mdb file in specific folder (model name)
                return ModbusFileType.Data;
            }
            if (fileInfo.Extension.EndsWith("SET", StringComparison.InvariantCultureIgnoreCase))
            {
                // Is set file
                return ModbusFileType.Set;
            }

            if (fileInfo.Extension.EndsWith("DLL", StringComparison.InvariantCultureIgnoreCase) &&
              fileInfo.Directory.Name.Equals(SERVICES_FOLDER_NAME, StringComparison.InvariantCultureIgnoreCase))
            {
                // Is a service file
                return ModbusFileType.Service;
            }

            return ModbusFileType.Unknown;
        }

        /// <summary>
        /// Returns false for a null or empty name, and for a name containing PROTOCOLS or TEXTS in
        /// any case, such as ModbusTexts.mdb; every other name is read.
        /// </summary>
        public static bool IsFileReadDuringIndexing(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                return false;
            }

            var notIndexedDelimters = new[] { "PROTOCOLS", "TEXTS" };

            name = name.ToUpperInvariant();

            // Files whose name contains one of these parts are not read.
            foreach (var indexed in notIndexedDelimters)
            {
                if (name.Contains(indexed))
                {
                    return false;
                }
            }

            return true;
        }


        /// <summary>
        /// Shared, mutable map from DeviceId to model number. ReadModbusSupportedModels fills it
        /// and ModbusFile.ReadDataFile reads it.
        /// </summary>
        public static Dictionary<string, string> ModbusSupportedModelNumbers = new Dictionary<string, string>();

        /// <summary>
        /// True for .MDB files whose base name ends with ASettings. FindASettingsFile also requires
        /// the ASettings prefix, so a name such as ASettings.mdb satisfies both tests while
        /// ASettingsPump.mdb does not.
        /// </summary>
        public static bool IsBaseSettingFile(string filePath)
        {
            var fileInfo = new FileInfo(filePath);

            return fileInfo.Extension.EndsWith("MDB", StringComparison.InvariantCultureIgnoreCase) &&
                Path.GetFileNameWithoutExtension(filePath).EndsWith(ASETTINGS_PREFIX, StringComparison.InvariantCultureIgnoreCase);
        }

        /// <summary>
        /// Keeps the text before the first space, trimmed and upper-cased; a name with no space is
        /// upper-cased whole.
        /// </summary>
        private static string getModelDeviceTypeName(string folderName)
        {
            int endIndex = folderName.IndexOf(' ');
            if (endIndex >= 0 && endIndex <= folderName.Length)
            {
                return folderName.Remove(endIndex).Trim().ToUpper();
            }
            return folderName.Trim().ToUpper();
        }

        /// <summary>
        /// Searches the Modbus data-models root taken from Commons.
        /// </summary>
        public static void ReadModbusSupportedModels(BackgroundOperation owner)
        {
            ReadModbusSupportedModels(owner, Commons.DataModelsRootPath("Modbus"));
        }

        /// <summary>
        /// Does nothing for an empty path. The map is cleared only when an ASettings file is found,
        /// so a failed or cancelled search keeps the previous entries.
        /// </summary>
        public static void ReadModbusSupportedModels(BackgroundOperation owner, string directoryPath)
        {
            // Frame 0 is this method, whose signature is written to the trace.
            var method = new StackTrace().GetFrame(0).GetMethod();
            Trace.WriteLine(string.Format("Service run method {0}", method));
            Trace.WriteLine(string.Format("Directory path :{0}", directoryPath));
            if (string.IsNullOrEmpty(directoryPath))
            {
                return;
            }

            // Searching ASettings
            FileInfo infoFile;
            FindASettingsFile(owner, new DirectoryInfo(directoryPath), out infoFile);

            if (infoFile != null)
            {
                ModbusSupportedModelNumbers.Clear();
                ReadSuportedModelNumbers(infoFile);
            }
        }

        /// <summary>
        /// Fills the map from the ASettings equipment query. Dictionary.Add throws if a DeviceId
        /// appears twice, and a null connection leaves the map empty after the caller's clear.
        /// </summary>
        private static void ReadSuportedModelNumbers(FileInfo info)
        {
            using (DatabaseAdapter dataAdapter = new DatabaseAdapter())
            {
                dataAdapter.InitConnection(info.FullName);
                if (dataAdapter.Connection != null)
                {
                    OleDbDataAdapter pDataAdapter = ASettingsModbusCommand.CreateSelectEquipmentsAdapter(dataAdapter.Connection);
                    DataSet pModbusDataSet = new DataSet();
                    pDataAdapter.Fill(pModbusDataSet);
                    if (pModbusDataSet.Tables.Count > 0)
                    {
                        foreach (DataRow dataRow in pModbusDataSet.Tables[0].Rows)
                        {
                            var devid = dataRow["DeviceId"].ToString();
                            var modelNumber = dataRow["ModelNumber"].ToString();

                            ModbusSupportedModelNumbers.Add(devid, modelNumber);
                        }
                    }
                }
                Trace.WriteLine(string.Format("Loaded supported models numbers count {0}", ModbusSupportedModelNumbers.Count));
            }
        }

        /// <summary>
        /// Searches depth first: a directory's files are checked before its subfolders, and the
        /// first match ends the search. When owner.CancellationPending is set, it returns with
        /// infoFile null.
        /// </summary>
        private static void FindASettingsFile(BackgroundOperation owner, DirectoryInfo directory, out FileInfo infoFile)
        {
            infoFile = null;
            // Checking directory
            if (directory == null)
            {
                return;
            }

            // Searching ASettings in directory
            foreach (var fInfo in directory.GetFiles())
            {
                if (owner.CancellationPending)
                {
                    return;
                }

                if (FileTypeByFileName(fInfo.FullName) == ModbusFileType.ASettings &&
                    IsBaseSettingFile(fInfo.FullName))
                {
                    Trace.WriteLine(string.Format("ASettingsMdbFileFound {0}", fInfo.DirectoryName));
                    infoFile = fInfo;
                    return;
                }
            }

            // Searching in subdirectory
            foreach (var subinfo in directory.GetDirectories())
            {
                if (owner.CancellationPending)
                {
                    return;
                }

                FindASettingsFile(owner, subinfo, out infoFile);
                if (infoFile != null)
                {
                    return;
                }
            }
        }

        /// <summary>
        /// Spaces are removed from the whole folder path before its last segment is taken; for
        /// example, Models/PX 100/data.mdb gives PX100.
        /// </summary>
        public static string GetModelNumberFromFilePath(string filePath)
        {
            return Path.GetFileName(Path.GetDirectoryName(filePath).Replace(" ", string.Empty));
        }
    }
}
