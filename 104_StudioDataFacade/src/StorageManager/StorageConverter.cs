/*
 * Plans and runs upgrades of a data storage database from an older schema version to a newer one.
 * GetMatchingConverters builds an ordered chain of DBConverter steps: a legacy source version
 * first jumps straight to lastLegacyVersion, then each later step starts at the previous step's
 * destination until the expected version is reached. ConvertDatabase runs that chain by converting
 * each step into a fresh empty template database inside a temporary directory. It then copies the
 * result next to the original file under the system extension, deletes the original, moves the
 * data folder and reinitializes the StorageManager. BackupStorage, RestoreStorage and
 * ConversionDeleteBackup keep a copy of the file around a conversion and put it back or discard
 * it, while the private file helpers catch exceptions and report success as a bool.
 */
namespace Studio.Data.Facade.StorageManager
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using Studio.Data.Converter;
    using Studio.Data.Facade.Properties;
    using Studio.Data.Model.Configuration;
    using Studio.Data.Library.Container;
    using Studio.Logger;
    using Studio.Settings.Properties;
    using Studio.Data.Model;
    using Studio.Data.Model.Exceptions;
    using Studio.Data.Model.Exceptions.FileVisitor;

    /// <summary>
    /// Provides methods for converting data storage file and relevant data storage directory.
    /// </summary>
    internal static class StorageConverter
    {
        /// <summary>
        /// Source versions that are upgraded in a single direct step to lastLegacyVersion instead
        /// of walking the step-by-step chain; LoadConverters holds several converters per legacy
        /// source, so these versions must not reach the one-match lookup in
        /// GetMatchingConverterBySrcVersion.
        /// </summary>
        private static readonly string[] legacyVersions =
                                                            new[]
                                                            {
                                                                "3.0.802.1901",
                                                                "3.1.807.0201",
                                                                "3.1.808.2702",
                                                                "3.1.811.2601",
                                                                "11.10.3.1",
                                                                "11.10.5.1",
                                                                "11.12.30.1",
                                                                "12.7.16.1",
                                                                "13.3.21.1",
                                                                "13.9.30.1",
                                                                "14.3.25.1",
                                                                "14.8.1.1",
                                                                "16.5.30.1",
                                                                "18.3.5.1",
                                                                "18.11.7.1",
                                                            };

        /// <summary>
        /// Meeting point between the legacy jump and the linear chain: every legacy source is
        /// converted to this version, and the step-by-step search starts from it; CopyStorageDB
        /// also uses the generic empty template for it rather than a version-named one.
        /// </summary>
        private static readonly string lastLegacyVersion = "19.1.10.1";


        #region Internal members

        /// <summary>
        /// Returns all of the known converters matching old and expected versions.
        /// </summary>
        /// <param name="oldVersion">Current version of database</param>
        /// <param name="expectedVersion">New version of database</param>
        /// <returns>Ordered list of converters leading from the old version to the expected version</returns>
        internal static IEnumerable<DBConverter> GetMatchingConverters(string oldVersion, string expectedVersion)
        {
            // Any exception while building the chain is logged and turned into a null result, so
            // callers only need to check for null.
            try
            {
                List<DBConverter> result = new List<DBConverter>();

                // A fresh list of converters is built on every call, nothing is cached between
                // calls.
                List<DBConverter> converters = LoadConverters();

                // srcVersion tracks the version the chain has reached so far; it starts at the
                // caller's version and is advanced by each appended converter.
                string srcVersion = oldVersion;

                // Add converter for transition from legacy DB version to the first Studio DB version
                if (legacyVersions.Contains(oldVersion.Trim()))
                {
                    // For a legacy source only the converter going straight to lastLegacyVersion
                    // is taken, and it must be initialized; LoadConverters lists one such
                    // converter per legacy version, so the list holds at most one entry here.
                    result = converters.Where(c => c.IsInitialized && c.SrcDBVersion.Equals(oldVersion.Trim(), StringComparison.OrdinalIgnoreCase) &&
                                                                      c.DestDBVersion.Equals(lastLegacyVersion, StringComparison.OrdinalIgnoreCase)).ToList();
                    // Without a direct converter the legacy version cannot enter the linear chain,
                    // so the whole search fails with null.
                    if (result.Count == 0)
                    {
                        EventLogger.Instance.WriteError(string.Format("Could not find converter matching srcVersion: {0}", oldVersion));
                        return null;
                    }
                    // From here on the chain continues from lastLegacyVersion, whose successors
                    // each have a single converter, so the one-match lookup in the loop cannot
                    // meet duplicates.
                    srcVersion = lastLegacyVersion;
                }

                // iter caps the loop at the number of loaded converters, so a chain that loops
                // back on itself or never reaches expectedVersion ends with null instead of
                // running forever.
                int iter = 0;
                while (!srcVersion.Equals(expectedVersion))
                {
                    if (iter == converters.Count)
                    {
                        EventLogger.Instance.WriteError("Could not find any matching converter");
                        return null;
                    }

                    // Unlike the legacy step, this lookup does not filter on IsInitialized;
                    // ConvertDatabase checks that flag for each converter before running it.
                    var matchingConverter = GetMatchingConverterBySrcVersion(srcVersion, converters);
                    if (matchingConverter == null)
                    {
                        EventLogger.Instance.WriteError(string.Format("Could not find converter matching srcVersion: {0}", srcVersion));
                        return null;
                    }

                    // The list order is the order in which ConvertDatabase must apply the steps,
                    // since each converter's source is the previous one's destination.
                    result.Add(matchingConverter);
                    srcVersion = matchingConverter.DestDBVersion;
                    iter++;
                }

                return result;
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                return null;
            }
        }

        /// <summary>
        /// Returns all of the known srcDBVersions between old and expected version in given order.
        /// </summary>
        /// <param name="oldVersion">Current version of database</param>
        /// <param name="expectedVersion">New version of database</param>
        /// <returns>List containing all known srcDBVersions</returns>
        internal static IEnumerable<string> GetMatchingConvertersSrcDBVersions(string oldVersion, string expectedVersion)
        {
            // A null result from the chain search is passed on unchanged so callers can tell
            // failure apart from an empty chain.
            var converters = GetMatchingConverters(oldVersion, expectedVersion);
            if (converters == null)
            {
                return null;
            }

            return converters.Select(c => c.SrcDBVersion);
        }

        /// <summary>
        /// Returns first known converter with matching source database version.
        /// </summary>
        /// <param name="srcVersion">database version in which the storage is.</param>
        /// <param name="converters">Known converters</param>
        /// <returns>Matching converter</returns>
        private static DBConverter GetMatchingConverterBySrcVersion(string srcVersion, IEnumerable<DBConverter> converters)
        {
            // A null or empty version or a missing converter list gives null, which
            // GetMatchingConverters reports as no matching converter.
            if (string.IsNullOrEmpty(srcVersion) || converters == null)
            {
                return null;
            }

            // SingleOrDefault throws InvalidOperationException when two converters share the
            // source version; that exception is caught and logged by GetMatchingConverters, which
            // then returns null. The comparison here ignores case.
            return converters.SingleOrDefault(c => c.SrcDBVersion.Equals(srcVersion, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Load all converters from resources.
        /// </summary>
        /// <returns>All known converters</returns>
        private static List<DBConverter> LoadConverters()
        {
            return new List<DBConverter>
                       {
                           new DBConverter(Resources.DBConv_3_0_802_1901_3_1_811_2601, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_3_1_811_2601, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_3_1_811_2601, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_11_10_3_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_11_10_3_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_11_10_3_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_11_10_3_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_11_10_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_11_10_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_11_10_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_11_10_5_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_11_10_5_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_11_12_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_11_12_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_11_12_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_11_12_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_11_12_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_11_12_30_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_12_7_16_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_12_7_16_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_12_7_16_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_12_7_16_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_12_7_16_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_12_7_16_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_13_3_21_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_13_3_21_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_13_9_30_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_13_9_30_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_14_3_25_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_14_3_25_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_14_8_1_1, false),
                           new DBConverter(Resources.DBConv_14_3_25_1_14_8_1_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_14_3_25_1_16_5_30_1, false),
                           new DBConverter(Resources.DBConv_14_8_1_1_16_5_30_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_14_3_25_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_14_8_1_1_18_3_5_1, false),
                           new DBConverter(Resources.DBConv_16_5_30_1_18_3_5_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_14_3_25_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_14_8_1_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_16_5_30_1_18_11_7_1, false),
                           new DBConverter(Resources.DBConv_18_3_5_1_18_11_7_1, false),

                           new DBConverter(Resources.DBConv_3_0_802_1901_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_3_1_807_0201_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_3_1_808_2702_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_3_1_811_2601_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_11_10_3_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_11_10_5_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_11_12_30_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_12_7_16_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_13_3_21_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_13_9_30_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_14_3_25_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_14_8_1_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_16_5_30_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_18_3_5_1_19_1_10_1, false),
                           new DBConverter(Resources.DBConv_18_11_7_1_19_1_10_1, false),

                           new DBConverter(Resources.DBConv_19_1_10_1_19_3_6_1, false),
                           new DBConverter(Resources.DBConv_19_3_6_1_19_8_22_1, false),
                           new DBConverter(Resources.DBConv_19_8_22_1_19_11_27_1, false),
                           new DBConverter(Resources.DBConv_19_11_27_1_22_11_21_1, false),

                           new DBConverter(Resources.DBConv_22_11_21_1_22_11_30_1, false)
                       };
        }



        /// <summary>
        /// Converts current data storage database to the expected version and moves
        /// relevant data storage directory next to the converted database.
        ///</summary>
        /// <param name="storageManager">Reference to specified storage</param>
        /// <param name="currentVersion">Current version in database</param>
        /// <param name="expectedVersion">Expected version in database</param>
        /// <returns>Result of conversion</returns>
        internal static bool ConvertDatabase(StorageManager storageManager, string currentVersion, string expectedVersion)
        {
            // storage is the manager's own DataStorage object; its Path is reassigned during the
            // loop, so the original location is captured in path first.
            DataStorage storage = storageManager.Storage;

            string path = storage.Path;
            string originalFileName = Path.GetFileNameWithoutExtension(path);
            // originalFileName and directory are taken before conversion because the final file is
            // placed in the same directory under this name.
            string directory = Path.GetDirectoryName(path);

            // Get original data directory
            string oldDataDir = Path.Combine(directory, StorageUtils.GetStorageDataFolderName(path));

            // The chain is resolved before the temporary directory is created; the data folder
            // path above is also derived from the original path, since the storage's path changes
            // during conversion.
            var converters = GetMatchingConverters(currentVersion, expectedVersion);

            // Create temporary directory for conversions
            string tmpDir = Path.Combine(Path.GetDirectoryName(path), Path.GetRandomFileName());
            // The directory name comes from Path.GetRandomFileName and sits next to the database,
            // so intermediate databases live on the same volume; the finally block removes it with
            // all its contents on every exit from the try block.
            if (!Directory.Exists(tmpDir))
            {
                Directory.CreateDirectory(tmpDir);
            }

            // Holds the result of the latest step; after the loop it is the fully converted
            // database.
            DataStorage targetStorage = null;
            try
            {
                // Each step reads from the storage produced by the previous step, so converters
                // must be applied in the order returned by GetMatchingConverters.
                foreach (DBConverter converter in converters)
                {
                    // An uninitialized converter stops the whole conversion; returning here still
                    // runs the finally block that deletes the temporary directory.
                    if (converter == null || !converter.IsInitialized)
                    {
                        EventLogger.Instance.WriteError("Converter not found or not initialized");
                        return false;
                    }

                    // Save password of source DB
                    string oldPassword = storage.Password;
                    // Path and password of the current source are read before storage.Path is
                    // reassigned, because CopyStorageDB fills and returns the same object, so
                    // targetStorage and storage refer to one instance whose old values would
                    // otherwise be lost.
                    string oldPath = storage.Path;

                    // Set DB path to temp directory
                    storage.Path = Path.Combine(tmpDir, Path.GetRandomFileName());
                    // Copy next (DestVersion) empty storage there and prepare it for converting 
                    targetStorage = CopyStorageDB(storage, converter.DestDBVersion);

                    // Convert original storage into this new storage
                    if (!converter.Convert(oldPath, oldPassword, targetStorage.Path, targetStorage.Password))
                    {
                        // A failed step leaves the original file untouched; only files in the
                        // temporary directory have been written so far.
                        EventLogger.Instance.WriteError("Database conversion failed");
                        return false;
                    }

                    // Move new storage to current storage used in the for cycle
                    storage = targetStorage;
                }

                // Example: original "C:\data\Project.old" becomes "C:\data\Project.<system
                // extension>", keeping the name and directory and replacing only the extension.
                string newPath = Path.Combine(directory, string.Format("{0}.{1}", originalFileName, Settings.Default.FileExtenstionSystem)); // Use original name with new extension
                // Overwrite is on, so an existing file with the final name, including the original
                // itself when the extensions match, is replaced by the converted database.
                if (!CopyFile(targetStorage.Path, newPath, true)) // Copy temp (converted) file to it's final destination
                {
                    EventLogger.Instance.WriteError("Copying converted database failed");
                    return false;
                }

                // Delete original storage file to ensure fresh start
                if (File.Exists(path) && !string.Equals(path, newPath, StringComparison.OrdinalIgnoreCase))
                {
                    // The converted file may get the same name as the original when the extension
                    // matches. The overwriting copy has then already replaced it.
                    File.Delete(path);
                }
                // Change path to show at converted path
                targetStorage.Path = newPath;

                // The new data folder location is derived from the storage after its path has been
                // set to the final file, so the folder follows the new file name.
                var newDataDir = FileSystemAdapter.GetStorageDataFolderPath(targetStorage);

                // Move possible attachments folder to it's new final destination
                if (MoveDirectory(oldDataDir, newDataDir))
                {
                    // Refresh storage manager so that new storage is in use next time
                    storageManager.ReinitializeManager(targetStorage.Path);
                    // ReinitializeManager runs only after the file is in place and the data folder
                    // was moved (or did not exist); if the move fails the method falls through to
                    // return false without reinitializing.
                    return true;
                }
            }
            catch (FileVisitorElementExistsException ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                // Remove temp directory
                Directory.Delete(tmpDir, true);
            }
            // Reached when MoveDirectory failed or after any caught exception, in both cases after
            // the temporary directory has been deleted.
            return false;
        }

        /// <summary>
        /// Overwrites the database at storage.Path with an empty template of the given version and
        /// returns the same instance it was given, now stamped with the current date and time.
        /// </summary>
        private static DataStorage CopyStorageDB(DataStorage storage, string version = "")
        {
            if(storage == null)
            {
                throw new ArgumentNullException("storage");
            }
            string emptyPath = string.IsNullOrEmpty(version) || 
                               legacyVersions.Contains(version) ||
                               lastLegacyVersion.Equals(version) ? 
                             StorageUtils.GetEmptyStoragePath("empty.mdb") : 
                             StorageUtils.GetEmptyStoragePath(string.Format("{0}.mdb", version));

            FileSystemAdapter fileAdapter = new FileSystemAdapter();
            // The template is copied to the location held by storage, which ConvertDatabase has
            // just pointed into the temporary directory.
            fileAdapter.CopyStorage(emptyPath, storage);

            // The time stamp is applied after the copy so it is written to the new file, not to
            // the template.
            FileSystemAdapter.MarkStorageWithCurrentDateTime(storage);

            return storage;
        }

        /// <summary>
        /// Copies data storage to a unique backup file
        /// </summary>
        /// <param name="storage">Data storage instance</param>
        /// <returns>Data storage backup file name</returns>
        internal static string BackupStorage(StorageManager storage)
        {
            // The backup name is found by probing the disk; nothing creates a file between the two
            // GetBackupFileName calls, so both return the same name.
            string path = storage.StoragePath;
            string backupPath = GetBackupFileName(path);

            // Overwrite is off, so the copy fails if a file with the chosen name appears in the
            // meantime.
            if (CopyFile(storage.StoragePath, GetBackupFileName(path)))
            {
                return backupPath;
            }

            // An empty string signals a failed backup; callers pass the result to RestoreStorage
            // or ConversionDeleteBackup, both of which do nothing for a path that does not exist.
            return string.Empty;
        }

        /// <summary>
        /// Moves previous converted data storage back to its original location
        /// </summary>
        /// <param name="backupPath">Data storage backup path</param>
        /// <param name="originalPath">Original data storage path</param>
        internal static void RestoreStorage(string backupPath, string originalPath)
        {
            // Errors are caught and ignored, so a failed restore is not reported to the caller.
            try
            {
                // Without a backup file the original is left alone, so a missing backup never
                // deletes the current database.
                if (File.Exists(backupPath))
                {
                    // File.Move does not replace an existing destination, so the original has to
                    // be removed first.
                    if (File.Exists(originalPath))
                    {
                        File.Delete(originalPath);
                    }

                    // The backup is moved, not copied, so after a successful restore no backup
                    // file remains.
                    File.Move(backupPath, originalPath);
                }
            }
            catch (DestinationPathIsTooLong)
            {
            }
            catch (Exception)
            {
            }
        }

        internal static void ConversionDeleteBackup(string storageBackupPath)
        {
            // DeleteFile returns false for a null or empty path and ignores a file that is not
            // there, so an empty result from BackupStorage can be passed safely.
            DeleteFile(storageBackupPath);
        }

        #endregion

        #region Private members

        /// <summary>
        /// Returns backup file name based on original file name.
        /// </summary>
        /// <param name="fileName">Original file name</param>
        /// <returns>Backup file name that is unique</returns>
        private static string GetBackupFileName(string fileName)
        {
            // Probing begins with the unchanged name; if fileName does not exist it is returned as
            // is.
            int iter = 1;
            string newName = fileName;
            // Each taken name moves to the next number, so existing backups are never overwritten.
            while (File.Exists(newName))
            {
                // Suffixes are added to the full original name, e.g. "db.mdb" gives
                // "db.mdb.1.backup", then "db.mdb.2.backup" if that one exists.
                newName = string.Format("{0}.{1}.backup", fileName, iter++); // .1.backup, .2.backup, ...
            }
            return newName;
        }

        /// <summary>
        /// Moves file.
        /// </summary>
        /// <param name="oldPath">Original file path</param>
        /// <param name="newPath">New file path</param>
        /// <returns>True if file was moved, false otherwise</returns>
        private static bool MoveFile(string oldPath, string newPath)
        {
            // Identical paths (ignoring case) count as already moved; this avoids File.Move
            // failing on a file moved onto itself.
            if (string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            try
            {
                // A missing source is treated as success, so moving an absent file is not an
                // error.
                if (File.Exists(oldPath))
                {
                    // File.Move throws if newPath already exists; that exception is caught below
                    // and reported as false.
                    File.Move(oldPath, newPath);
                }

                return true;
            }
            catch (DestinationPathIsTooLong)
            {
            }
            catch (Exception)
            {
            }

            // Reached only when File.Move threw; the exception itself is discarded.
            return false;
        }

        /// <summary>
        /// Copies file.
        /// </summary>
        /// <param name="oldPath">Original file path</param>
        /// <param name="newPath">New file path</param>
        /// <param name="overwrite">Overwrites existing file if true</param>
        /// <returns>True if file was copied, false otherwise</returns>
        private static bool CopyFile(string oldPath, string newPath, bool overwrite = false)
        {
            // Identical paths (ignoring case) count as copied; File.Copy would otherwise fail
            // copying a file onto itself.
            if (string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            try
            {
                // With overwrite false an existing destination makes File.Copy throw, which
                // results in false; a missing source also ends in false, unlike MoveFile.
                File.Copy(oldPath, newPath, overwrite);

                return true;
            }
            catch (DestinationPathIsTooLong)
            {
            }
            catch (Exception)
            {
            }

            return false;
        }

        /// <summary>
        /// Moves directory.
        /// </summary>
        /// <param name="oldPath">Original directory path</param>
        /// <param name="newPath">New directory path</param>
        /// <returns>True if directory was moved, false otherwise</returns>
        private static bool MoveDirectory(string oldPath, string newPath)
        {
            // Identical paths (ignoring case) need no move, e.g. when the data folder name does
            // not change with the file extension.
            if (string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            try
            {
                // A storage without a data folder is valid, so a missing source folder counts as
                // success.
                if (Directory.Exists(oldPath))
                {
                    // Directory.Move fails if the destination already exists or lies on another
                    // volume; such failures are caught and returned as false.
                    Directory.Move(oldPath, newPath);
                }

                return true;
            }
            catch (PathTooLongException)
            {
            }
            catch (Exception)
            {
            }

            return false;
        }

        /// <summary>
        /// Restores original storage from backup
        /// </summary>
        /// <param name="newStorage">New storage instance</param>
        /// <param name="storageBackupPath">Storage backup path</param>
        /// <param name="storageOriginalPath">Storage original path</param>
        private static void RestoreOriginalStorage(DataStorage newStorage, string storageBackupPath, string storageOriginalPath)
        {
            // The null-conditional accepts a null storage; DeleteFile then returns false and the
            // backup is still moved back.
            DeleteFile(newStorage?.Path);

            // The backup replaces the converted file only after that file has been deleted,
            // because File.Move does not overwrite.
            MoveFile(storageBackupPath, storageOriginalPath);
        }

        private static bool DeleteFile(string path)
        {
            // A null or empty path is rejected before any file system call, so nothing is deleted
            // for it.
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }
            
            try
            {
                // A file that is already gone counts as deleted.
                if (File.Exists(path))
                {
                    File.Delete(path);
                }

                // Any exception from File.Delete, such as a locked file, is swallowed and reported
                // as false.
                return true;
            }
            catch (Exception)
            {
            }

            return false;
        }

        #endregion
    }
}
