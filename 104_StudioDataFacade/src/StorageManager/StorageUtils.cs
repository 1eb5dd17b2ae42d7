/*
 * Static helpers for the storage element tree and for storage files. The tree helpers match
 * elements by name, type or device serial, walk parent chains to build display paths, and search
 * container elements depth first. The file helpers convert a database between versions with backup
 * and restore, map database versions to display strings, pack a storage file and its data folder
 * into a zip archive and unpack one to find the storage file, and build paths for the data folder
 * and the empty template database. Name and type comparisons ignore case, some under
 * current-culture rules and some under invariant rules.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions;

namespace Studio.Data.Facade.StorageManager
{
    public static class StorageUtils
    {
        /// <summary>
        /// Folder under the application base directory that holds the empty template databases used
        /// by GetEmptyStoragePath.
        /// </summary>
        internal const string EMPTY_STORAGE_FOLDERNAME = "Database";
        internal const string EMPTY_STORAGE_FILENAME = "empty.mdb";
        internal const string EMPTY_STORAGE_PASS = "*_*_*";

        /// <summary>
        /// Linear scan that returns on the first name equal under a current-culture,
        /// case-insensitive comparison; an empty collection gives false.
        /// </summary>
        public static bool ContainsName(string name, IElementCollection elementsCollection)
        {
            foreach (var element in elementsCollection)
            {
                if (element.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Same scan as ContainsName, but on TypeId.
        /// </summary>
        public static bool ContainsType(string typeId, IElementCollection elementsCollection)
        {
            foreach (var element in elementsCollection)
            {
                if (element.TypeId.Equals(typeId, StringComparison.CurrentCultureIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Lazy iterator: the collection is read only when the result is enumerated, so changes
        /// made before then are seen.
        /// </summary>
        public static IEnumerable<IElement> GetElementsByType(string typeId, IElementCollection elementsCollection)
        {
            foreach (var element in elementsCollection)
            {
                if (element.TypeId.Equals(typeId, StringComparison.CurrentCultureIgnoreCase))
                {
                    yield return element;
                }
            }
        }

        /// <summary>
        /// Recursively look for a matching unique device in children hierarchy
        /// </summary>
        /// <param name="uniqueDevice">Unique device to which the db should match</param>
        /// <param name="elementToSearch">Root to search, an element of type DataDevice will be checked</param>
        /// <returns>Matching unique device</returns>
        public static DataDevice FindMatchingUniqueDevice(DataDevice uniqueDevice, IElement elementToSearch)
        {
            // Null for either argument returns null instead of throwing.
            if (uniqueDevice == null || elementToSearch == null)
            {
                return null;
            }
            var device = elementToSearch as DataDevice;
            if (device != null && IsMatchingUniqueDevice(uniqueDevice, device))
            {
                return device;
            }
            // Only storages, substations, voltage levels and bays are descended into. A device
            // that does not match is not searched further, and the first match in depth-first
            // collection order wins.
            if ((elementToSearch is DataStorage) ||
                (elementToSearch is DataSubStation) ||
                (elementToSearch is DataVoltageLevel) ||
                (elementToSearch is DataBay))
            {
                foreach (var child in elementToSearch.Elements)
                {
                    var matchingChild = FindMatchingUniqueDevice(uniqueDevice, child);
                    if (matchingChild != null)
                    {
                        return matchingChild;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Check a device is equals by type and serial to the one specified
        /// </summary>
        /// <param name="uniqueDevice">The unique device</param>
        /// <param name="checkedDevice">The device to check</param>
        /// <returns>True if matching or false</returns>
        public static bool IsMatchingUniqueDevice(DataDevice uniqueDevice, DataDevice checkedDevice)
        {
            // Type ids compare invariant and ignore case; serials compare current-culture and
            // ignore case. Both serials must be non-empty and the unique device must not have
            // IgnoreSerial set, so a device without a serial never matches. Example: the same type
            // with serials ab12 and AB12 matches.
            return ((uniqueDevice != null) &&
                    (checkedDevice != null) &&
                    (uniqueDevice.TypeId.Equals(checkedDevice.TypeId, StringComparison.InvariantCultureIgnoreCase))
                    && (!String.IsNullOrEmpty(checkedDevice.Serial)) &&
                    (!String.IsNullOrEmpty(uniqueDevice.Serial)) && !uniqueDevice.IgnoreSerial &&
                    (checkedDevice.Serial.Equals(uniqueDevice.Serial, StringComparison.CurrentCultureIgnoreCase)));
        }

        /// <summary>
        /// Builds the path from the top down. Storages add nothing and end the walk, ports are
        /// skipped, connection folders show as the localized Connections text, and other elements
        /// add separator plus name. Example: storage &gt; Sub1 &gt; Bay2 &gt; Dev3 gives
        /// \Sub1\Bay2\Dev3 with a leading separator. A parentless element that is not a storage
        /// returns just its name.
        /// </summary>
        public static string GetElementStoragePath(IElement element, string separator = @"\")
        {
            if ((element == null) || (element is DataStorage))
            {
                return String.Empty;
            }
            if (element.Parent != null)
            {
                // exclude DataDevicePort
                if (!(element is DataDevicePort))
                {
                    return GetElementStoragePath(element.Parent, separator) + separator + (element is DataConnectionFolder ? LanguageResources.GetString("Connections") : element.Name);
                }
                return GetElementStoragePath(element.Parent, separator);
            }

            return element.Name;
        }

        /// <summary>
        /// Walks both parent chains in step, comparing parent names ignoring case. Returns true
        /// once both parents are storages at the same level, so both elements need a parent at
        /// every level compared.
        /// </summary>
        public static bool IsInSamePath(IElement element1, IElement element2)
        {
            if ((element1.Parent is DataStorage) && (element2.Parent is DataStorage))
            {
                return true;
            }
            return element1.Parent.Name.Equals(element2.Parent.Name, StringComparison.InvariantCultureIgnoreCase) && StorageUtils.IsInSamePath(element1.Parent, element2.Parent);
        }

        /// <summary>
        /// Returns the first element whose name and type both match under invariant,
        /// case-insensitive comparison, or null.
        /// </summary>
        public static IElement GetFirstMatchingElementByNameAndType(string name, string typeId, IElementCollection collection)
        {
            foreach (var element in collection)
            {
                if ((element.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase)) &&
                    (element.TypeId.Equals(typeId, StringComparison.InvariantCultureIgnoreCase)))
                {
                    return element;
                }
            }
            return null;
        }

        /// <summary>
        /// The storage path is captured before conversion so a failed conversion restores the
        /// backup to the original location. On success the backup is deleted.
        /// </summary>
        public static bool ConvertDatabase(Studio.Data.Facade.StorageManager.StorageManager storageManager, string currentVersion, string expectedVersion)
        {
            var storagePath = storageManager.StoragePath;
            var backupPath = StorageConverter.BackupStorage(storageManager);

            var ret = StorageConverter.ConvertDatabase(storageManager, currentVersion, expectedVersion);
            if (!ret)
            {
                // Conversion process failed, restore back-up data
                StorageConverter.RestoreStorage(backupPath, storagePath);
                return false;
            }

            StorageConverter.ConversionDeleteBackup(backupPath);
            return true;
        }

        /// <summary>
        /// A null list does nothing; otherwise the updater runs once for each source version, in
        /// the order given.
        /// </summary>
        public static void UpdateConvertedDatabase(StorageManager manager, IEnumerable<string> srcDBVersionsCollection, DriverCollection drivers)
        {
            if (srcDBVersionsCollection == null) return;
            foreach (string srcDBVersion in srcDBVersionsCollection)
            {
                StorageUpdater.UpdateConvertedDatabase(manager, srcDBVersion, drivers);
            }
        }

        /// <summary>
        /// True when at least one converter exists for the version pair; a null result counts as
        /// not convertable.
        /// </summary>
        public static bool IsConvertable(string version, string expectedVersion)
        {
            IEnumerable<Studio.Data.Converter.DBConverter> matchingConverters =
                StorageConverter.GetMatchingConverters(version, expectedVersion);
            return ((matchingConverters != null) && (matchingConverters.Count() > 0));
        }

        public static string GetVersionStringFromDatabaseVersion(string version)
        {
            var versionStringMapper = new System.Collections.Specialized.StringDictionary()
            {
                { "3.0.802.1901", "3.0.0" },
                { "3.1.807.0201", "3.1.0" },
                { "3.1.808.2702", "3.1.1" },
                { "3.1.811.2601", "3.1.1 SP1" },
                { "11.10.3.1"   , "3.5.0" }, //3.5.0
                { "11.10.5.1"   , "3.5.0" }, //3.5.0
                { "11.12.30.1"  , "3.5.0 SE" }, //3.5.0 SE
                { "12.7.16.1"   , "3.5.2 SE" }, //3.5.2 SE
                { "13.3.21.1"   , "4.0.1 SE" }, //4.0.1 SE
                { "13.9.30.1"   , "5.0.0 SE" }, //5.0.0 SE
                { "14.3.25.1"   , "5.0.0 SE" }, //5.0.0 SE
                { "14.8.1.1"    , "5.1.0 SE" }, //5.1.0 SE
                { "16.5.30.1"   , "7.0.0" },    //7.0.0
                { "18.3.5.1"    , "8.1.0" },    //8.1.0
                { "18.11.7.1"   , "8.2.0" },    //8.2.0
                { "19.1.10.1"   , "8.2.0" },    //8.2.0
                { "19.3.6.1"    , "9.0.0" },    //9.0.0
                { "19.8.22.1"    , "9.0.0" },   //9.0.0
                };

            var translatedVersion = versionStringMapper[version];
            if (translatedVersion == null)
                translatedVersion = version;
            return translatedVersion;
        }

        /// <summary>
        /// A too-long output path throws before anything is written. The storage file is taken from
        /// the parent directory of the data folder. The archive is created with that file, and the
        /// data folder is appended only if it exists, after an export info file is written into it.
        /// Any failure during compression yields false.
        /// </summary>
        public static bool ZipStorage(string outputPath, string storageDataPath, string storageFileName)
        {
            // Checking for path length
            if (outputPath.Length >= FileUtilities.MAX_FILE_PATH)
            {
                throw new DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", LanguageResources.GetString("CouldNotCompressFile"),
                    LanguageResources.GetString("PathIsTooLong"), Environment.NewLine, outputPath));
            }

            bool ret = false;
            string storageFilePath = Path.Combine(Path.GetDirectoryName(storageDataPath), storageFileName);
            try
            {
                SevenZip.SevenZipCompressor compressor = new SevenZip.SevenZipCompressor();
                compressor.CompressionMethod = SevenZip.CompressionMethod.Deflate;
                compressor.CompressionLevel = SevenZip.CompressionLevel.Low;
                compressor.ArchiveFormat = SevenZip.OutArchiveFormat.Zip;
                compressor.CompressionMode = SevenZip.CompressionMode.Create;
                compressor.IncludeEmptyDirectories = true;
                // Keeps the data folder's own name as the top folder inside the archive when the
                // directory is appended.
                compressor.PreserveDirectoryRoot = true;

                // Add storage file to archive
                compressor.CompressFiles(outputPath, storageFilePath);

                // Add storage data folder to archive (if exists)
                compressor.CompressionMode = SevenZip.CompressionMode.Append;
                if (Directory.Exists(storageDataPath))
                {
                    // Create export info file
                    CreateExportInfoFile(storageDataPath);

                    // Compress the storage data folder
                    compressor.CompressDirectory(storageDataPath, outputPath);
                }
                ret = true;
            }
            catch (Exception)
            {
                // Compression failed.
            }
            finally
            {
                // 7zip sometimes changes directory path
                System.Environment.CurrentDirectory = Application.StartupPath;
            }

            return ret;
        }

        /// <summary>
        /// Extracts the whole archive into destinationPath and returns the full path of the first
        /// entry whose extension ends with the current or old storage extension. A too-long path is
        /// rethrown as DestinationPathIsTooLong. Any other extraction failure, or no matching
        /// entry, returns an empty string.
        /// </summary>
        public static string UnzipStorage(string archivePath, string destinationPath)
        {
            string storageFilePath = string.Empty;

            SevenZip.SevenZipExtractor extractor = null;
            try
            {
                extractor = new SevenZip.SevenZipExtractor(archivePath);
                extractor.ExtractArchive(destinationPath);
            }
            catch (PathTooLongException)
            {
                throw new DestinationPathIsTooLong(string.Format("{0}. {1}.",
                    LanguageResources.GetString("CouldNotDecompressFile"),
                    LanguageResources.GetString("PathIsTooLong")));
            }
            catch (Exception)
            {
                if (extractor != null)
                {
                    extractor.Dispose();
                    extractor = null;
                }
                return storageFilePath;
            }

            // Names are copied into a list so the extractor can be disposed before the search.
            var fileNames = new List<string>
            {
                Capacity = extractor.ArchiveFileNames.Count
            };
            fileNames.AddRange(extractor.ArchiveFileNames);
            extractor.Dispose();

            var fileExtension = Studio.Settings.Properties.Settings.Default.FileExtenstionSystem;
            var oldFileExtension = Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem;

            foreach (var tempFileName in fileNames)
            {
                if (String.IsNullOrEmpty(tempFileName))
                    continue;

                // Entries with other extensions, such as the export info text file in the data
                // folder, are skipped.
                if (!Path.GetExtension(tempFileName).EndsWith(fileExtension, StringComparison.CurrentCultureIgnoreCase) &&
                    !Path.GetExtension(tempFileName).EndsWith(oldFileExtension, StringComparison.CurrentCultureIgnoreCase))
                    continue;

                storageFilePath = tempFileName.Trim();

                if (!string.IsNullOrEmpty(storageFilePath))
                    return Path.Combine(destinationPath, storageFilePath);
            }

            return storageFilePath; // not found
        }

        /// <summary>
        /// With the current extension the result is name_ext, with the extension's dot removed.
        /// With the old extension it is the bare name, and any other extension gives an empty
        /// string. Example: Plant with a current extension abc gives Plant_abc.
        /// </summary>
        public static string GetStorageDataFolderName(string storagePath)
        {
            var ret = string.Empty;
            string fileName = Path.GetFileNameWithoutExtension(storagePath);
            string extension = Path.GetExtension(storagePath).Replace(".", "");
            if (extension.Equals(Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase))
                ret = string.Format("{0}_{1}", fileName, extension);
            else if (extension.Equals(Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem, StringComparison.CurrentCultureIgnoreCase))
                ret = fileName;
            return ret;
        }

        /// <summary>
        /// Writes folderName.txt inside the folder, replacing any earlier one, with the local
        /// export time and the Windows user name; ZipStorage then packs it with the folder.
        /// </summary>
        private static void CreateExportInfoFile(string path)
        {
            string folderName = Path.GetFileName(path);
            using (var textFile = new StreamWriter(Path.Combine(path, folderName + ".txt"), false))
            {
                textFile.WriteLine("Export date: " + DateTime.Now.ToString());
                textFile.WriteLine("User: " + GetCurrentUserName());
            }
        }

        /// <summary>
        /// Returns an empty string when the current Windows identity cannot be read.
        /// </summary>
        private static string GetCurrentUserName()
        {
            try
            {
                return System.Security.Principal.WindowsIdentity.GetCurrent().Name.ToString();
            }
            catch (Exception) { /* Windows Identity is not available */ }
            return string.Empty;
        }

        /// <summary>
        /// Gets the full path of the minimum database file
        /// </summary>
        /// <param name="emptyDbFilename">the expected file name in which the minimum database file should will presented if exist
        /// otherwise the default versioned minimum background is used</param>
        /// <returns>full path of the minimum database file</returns>
        public static string GetEmptyStoragePath(string emptyDbFilename = "")
        {
            // Blank or whitespace names fall back to MinDBVersion plus .mdb. A null argument
            // throws, since Trim is called on it. The result always sits in the Database folder
            // under the application base directory.
            if (String.IsNullOrEmpty(emptyDbFilename.Trim()))
            {
                emptyDbFilename = String.Format("{0}.mdb", Studio.Settings.Properties.Settings.Default.MinDBVersion);
            }

            //Return the empty Database Path
            return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, EMPTY_STORAGE_FOLDERNAME, emptyDbFilename);
        }

        /// <summary>
        /// Get compatible Database versions for a specific converter
        /// </summary>
        /// <param name="expectedVersion">The expected version to which to convert</param>
        /// <returns>collection of compatible versions</returns>
        public static IEnumerable<string> GetConvertableSrcDBVersions(string oldVersion, string expectedVersion)
        {
            // Returns whatever source versions the storage converter reports for this version
            // pair.
            return StorageConverter.GetMatchingConvertersSrcDBVersions(oldVersion, expectedVersion);
        }
    }
}
