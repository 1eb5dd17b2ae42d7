/*
 * Describes how one configuration is laid out on disk, in a temporary folder named by a GUID under
 * the shared temp-storage directory. ReadFiles scans that folder and treats the first file it
 * finds as the uncompressed file (FullPathToVF2File). Every other file except the zip goes into
 * ConfigurationFiles, and the files of the "AdvancedLogic" subfolder go into PathsToIsagrafFiles.
 * Before that subfolder is listed, a folder with the older name is moved or removed.
 * AreIsagrafFilesChanged compares those files' write times with the zip kept in the temporary
 * folder. FileChange records whether a download has finished and tells the FileIsChanging
 * subscriber.
 */
using VelraBex.Common.Common.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace VelraBex.Common.Common
{
    public class ConfigurationStructure
    {
        /// <summary>
        /// Older name of the logic subfolder. CompatibilityFix renames a folder with this name to
        /// the current name, or deletes it if the current one already exists.
        /// </summary>
        private const string OldIsagrafDirectoryName = "P5AdvanceLogic";
        /// <summary>
        /// Zip kept at the top of the temporary folder. ReadFiles leaves it out of
        /// ConfigurationFiles, and AreIsagrafFilesChanged uses its write time as the reference.
        /// </summary>
        public static readonly string IsagrafCompressedFileName = "IsaCode.zip";

        /// <summary>
        /// True once the file counts as present locally. The path constructor sets it to true, the
        /// connected overload sets it to false, and FileChange updates it later.
        /// </summary>
        public bool FileAlreadyDownloaded;
        public Action<bool> FileIsChanging;
        private string _fullPathToVF2File;
        public static string IsagrafFilesDirectoryName => "AdvancedLogic";

        /// <summary>
        /// For a connected device no configuration file path is known yet, so FileAlreadyDownloaded
        /// starts false until FileChange(true) is called.
        /// </summary>
        public ConfigurationStructure(Guid guid, bool isConnected)
            : this(guid, null)
        {
            FileAlreadyDownloaded = !isConnected;
        }

        public ConfigurationStructure(Guid guid, string epzFilePath)
        {
            // Only the path is computed here; the folder is created by CreateTemporaryFolder or by
            // unpacking. Using one folder per GUID keeps configurations from sharing files.
            TemporaryPath = Path.Combine(DirectoryHelper.GetTemporaryStorageDirectory(), guid.ToString());
            FullPathToConfigurationFile = epzFilePath;
            FileAlreadyDownloaded = true;
        }

        public void FileChange(bool finished)
        {
            FileAlreadyDownloaded = finished;
            // Invoked after the field is updated, so a handler that reads FileAlreadyDownloaded
            // already sees the new value.
            FileIsChanging?.Invoke(finished);
        }

        public string CreateTemporaryFolder()
        {
            if (!TemporaryPathExists)
            {
                Directory.CreateDirectory(TemporaryPath);
            }

            return TemporaryPath;
        }

        public string TemporaryPath { get; private set; }

        /// <summary>
        /// Czy folder tymczasowy istnieje. Folder tymczasowy utworzony jest na podczas tworzenia klasy w konstruktorze, ale nie jest tworzony fizycznie w systemie plików.
        /// </summary>
        public bool TemporaryPathExists => Directory.Exists(TemporaryPath);

        /// <summary>
        /// Reading this property creates the folder, including a missing TemporaryPath above it, so
        /// callers can copy into it straight away.
        /// </summary>
        public string P5AdvancedTempPath
        {
            get
            {
                var path = Path.Combine(TemporaryPath, IsagrafFilesDirectoryName);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                return path;
            }
        }

        public void ReadFiles()
        {
            if (TemporaryPathExists)
            {
                // The first file returned is taken as the uncompressed file. If the folder has no
                // top-level files, ConfigurationFiles and FullPathToVF2File keep their earlier
                // values.
                var vf2File = Directory.EnumerateFiles(TemporaryPath).FirstOrDefault();
                if (!string.IsNullOrEmpty(vf2File))
                {
                    ConfigurationFiles = Directory.EnumerateFiles(TemporaryPath)
                        .Except(new[] {Path.Combine(TemporaryPath, IsagrafCompressedFileName), vf2File})
                        .ToList();

                    // Goes through the setter, so a different earlier file is deleted from disk.
                    FullPathToVF2File = vf2File;
                }

                // Runs even when no top-level file was found, so the logic files are still picked
                // up.
                SetPathsToIsagrafFiles();
            }
        }

        /// <summary>
        /// Changes the path pointing to the epz file.  
        /// </summary>
        /// <param name="epzFilePath">The path to new location.</param>
        public void ChangeEpzFile(string epzFilePath)
        {
            FullPathToConfigurationFile = epzFilePath;
        }

        public void SetIsagrafFiles(HashSet<string> list)
        {
            PathsToIsagrafFiles = list;
        }

        /// <summary>
        /// FullPath to configuration file.  
        /// </summary>
        public string FullPathToConfigurationFile { get; private set; }

        /// <summary>
        /// Full path to uncompressed configuration file.  
        /// </summary>
        public string FullPathToVF2File
        {
            get => _fullPathToVF2File;
            set
            {
                // Changing the path deletes the file at the old path. Assigning the same value
                // does nothing, and assigning null when the file is already gone just clears the
                // field.
                if (_fullPathToVF2File != value)
                {
                    if (File.Exists(_fullPathToVF2File))
                    {
                        File.Delete(_fullPathToVF2File);
                    }

                    _fullPathToVF2File = value;
                }
            }
        }

        /// <summary>
        /// Subfolder that exists on disk only after CreateLegoFolder or after unpacking creates it.
        /// </summary>
        public string LegoPath => Path.Combine(TemporaryPath, "zigbee");

        public bool LegoFilesExist => Directory.Exists(LegoPath) && Directory.EnumerateFiles(LegoPath).Any();
        public HashSet<string> PathsToIsagrafFiles { get; private set; }
        /// <summary>
        /// False while the set is null, which holds until SetPathsToIsagrafFiles finds the folder
        /// or SetIsagrafFiles assigns a set.
        /// </summary>
        public bool PathsToIsagrafFilesExist => PathsToIsagrafFiles != null && PathsToIsagrafFiles.Count > 0;
        public List<string> ConfigurationFiles { get; private set; }

        /// <summary>
        /// Uses the folder of the uncompressed file if there is one. Otherwise it takes the parent
        /// of the folder holding the first logic path and appends the target name, without ".epz"
        /// when it has that extension. For example, logic files in &lt;temp&gt;/AdvancedLogic and
        /// "site.epz" give &lt;temp&gt;/site. It returns null when neither is known.
        /// </summary>
        public string GetTemporaryStorageDirectory(string targetFileName)
        {
            if (!string.IsNullOrEmpty(FullPathToVF2File))
            {
                return Path.GetDirectoryName(FullPathToVF2File);
            }

            if (PathsToIsagrafFilesExist)
            {
                var di = new DirectoryInfo(Path.GetDirectoryName(PathsToIsagrafFiles.First()));
                var name = Path.GetExtension(targetFileName) == ".epz"
                    ? Path.GetFileNameWithoutExtension(targetFileName)
                    : Path.GetFileName(targetFileName);

                return Path.Combine(di.Parent?.FullName, name);
            }

            return null;
        }

        /// <summary>
        /// Returns true when only one of the zip and the logic files exists, or when any logic file
        /// was written after the zip. It returns false when neither exists or the zip is newest.
        /// </summary>
        public bool AreIsagrafFilesChanged()
        {
            // Loads the list lazily, so the check works even if ReadFiles was never called.
            if (!PathsToIsagrafFilesExist)
            {
                SetPathsToIsagrafFiles();
            }

            var pathToCompressedFile = Path.Combine(TemporaryPath, IsagrafCompressedFileName);
            var compressedFileExists = File.Exists(pathToCompressedFile);
            if (compressedFileExists != PathsToIsagrafFilesExist)
            {
                return true;
            }

            if (compressedFileExists)
            {
                var fiCompressed = new FileInfo(pathToCompressedFile);
                foreach (var pathToIsagrafFile in PathsToIsagrafFiles)
                {
                    var fI = new FileInfo(pathToIsagrafFile);
                    if (fI.LastWriteTime > fiCompressed.LastWriteTime)
                    {
                        return true;
                    }
                }
            }

            return false;
        }
        
        public void CreateLegoFolder()
        {
            if (!Directory.Exists(LegoPath))
            {
                Directory.CreateDirectory(LegoPath);
            }
        }

        /// <summary>
        /// Leaves PathsToIsagrafFiles unchanged when the folder does not exist.
        /// </summary>
        private void SetPathsToIsagrafFiles()
        {
            var path = Path.Combine(TemporaryPath, IsagrafFilesDirectoryName);
            CompatibilityFix(path);
            if (Directory.Exists(path))
            {
                PathsToIsagrafFiles = Directory.EnumerateFiles(path).ToHashSet();
            }
        }

        private void CompatibilityFix(string path)
        {
            var oldPath = Path.Combine(TemporaryPath, OldIsagrafDirectoryName);

            if (Directory.Exists(oldPath))
            {
                if (Directory.Exists(path))
                {
                    Directory.Delete(oldPath, true);
                }
                else
                {
                    Directory.Move(oldPath, path);
                }
            }
        }

        /// <summary>
        /// Writes the same property as ChangeEpzFile, so a device name replaces any configuration
        /// file path.
        /// </summary>
        public void SetDeviceName(string name)
        {
            FullPathToConfigurationFile = name;
        }

        public string GetSignalsFileName()
        {
            // Matches anywhere in the full path: "ISP", three digits, then "01", as in "ISP12301".
            // Returns null if nothing matches or the set is null.
            return PathsToIsagrafFiles?.FirstOrDefault(fileName => Regex.IsMatch(fileName, @"ISP\d\d\d01"));
        }

        public string GetPxfFileName()
        {
            // Same search with "IDS", three digits, then "03", as in "IDS45603".
            return PathsToIsagrafFiles?.FirstOrDefault(fileName => Regex.IsMatch(fileName, @"IDS\d\d\d03"));
        }
    }
}
