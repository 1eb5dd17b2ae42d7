/*
 * Static helpers for files and folders: checking whether files can be opened, listing and walking
 * directory trees, sizing and copying folders, formatting byte counts, reading a shortcut file's
 * target, and checking a Windows identity's access rules on a directory. Several members catch
 * every exception and return a neutral value such as false, null, an empty array or the empty
 * string, and some of them log a warning through EPLogger.Current first. DirectorySize,
 * RetrieveFilesFromDirectoryByExtension, CloneDirectory, CopyOrReplaceFile,
 * SaveAssemblyResourceToFile and GetFolderNameByFWVersion let exceptions reach the caller.
 * CheckIfAllFilesHasReadAccess builds on CanReadFile to probe every file under the application
 * folder's subfolders. The class keeps no state, so its calls need no particular order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.AccessControl;
using System.Security.Principal;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;

namespace VelraBex.Common.Common.Utils
{
    public static class FileHelper
    {
        public static bool CanReadFile(string filePath)
        {
            try
            {
                // A path that does not exist skips the open and still reaches return true, so
                // false only comes from a file that exists but cannot be opened here.
                if (File.Exists(filePath))
                {
                    // Opening with FileShare.Read fails when another handle already has the file
                    // open for writing, and that exception is what turns into false.
                    using (FileStream stream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        stream?.Close();
                    }
                }

                return true;
            }
            catch (Exception err)
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FileHelper.CanReadFile  File " + filePath + " could not be read", err);
            }

            return false;
        }

        /// <summary>
        /// On success the caller owns the returned open stream and must dispose it.
        /// </summary>
        public static FileStream SafeOpenRead(string path)
        {
            try
            {
                return File.OpenRead(path);
            }
            catch (Exception err)
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FileHelper.SafeOpenRead  File " + path + " could not be read", err);
            }

            // Stream.Null is not a FileStream, so the as-cast yields null and callers get null
            // after a failure.
            return Stream.Null as FileStream;
        }

        public static string[] SafeGetAllFiles(string path, string searchPattern = null, SearchOption? searchOptions = null)
        {
            try
            {
                // With no search pattern the plain listing is used and searchOptions is ignored;
                // with a pattern but no option only the top directory is searched.
                if (string.IsNullOrEmpty(searchPattern))
                {
                    return Directory.GetFiles(path);
                }

                return searchOptions == null
                    ? Directory.GetFiles(path, searchPattern)
                    : Directory.GetFiles(path, searchPattern, (SearchOption)searchOptions);
            }
            catch (Exception err)
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FileHelper.SafeOpenRead  File " + path + " could not be read", err);
            }

            // Any failure, such as a missing directory, gives an empty array rather than null.
            return new string[0];
        }

        /// <summary>
        /// Format file size to human readable text 
        /// </summary>
        /// <param name="fileLength">file size</param>
        /// <returns>Human readable file size</returns>
        public static string GetFileSize(double fileLength)
        {
            string [] sizes = { "B", "KB", "MB", "GB", "TB" };
            int order = 0;

            // Divides by 1024 until the value is under 1024 or the unit reaches TB: 1536 takes one
            // step and gives 1.5 KB, while 2048 TB stays in TB.
            while (fileLength >= 1024 && order < sizes.Length - 1)
            {
                order++;
                fileLength = fileLength / 1024;
            }

            // The 0.## format keeps at most two decimals, drops trailing zeros and uses the
            // current culture's separator, so 1024 prints as "1 KB".
            return string.Format("{0:0.##} {1}", fileLength, sizes[order]);
        }

        /// <summary>
        /// Calculate folder size
        /// </summary>
        /// <param name="d">folder</param>
        /// <returns>folder size</returns>
        public static long DirectorySize(DirectoryInfo d)
        {
            long size = 0;
            // Adds the lengths of the files directly in d, then recurses into each subdirectory;
            // nothing is caught, so one unreadable folder aborts the whole sum.
            FileInfo[] fileInfos = d.GetFiles();
            foreach (var fileInfo in fileInfos)
            {
                size += fileInfo.Length;
            }

            DirectoryInfo[] dirInfos = d.GetDirectories();
            foreach (var dirInfo in dirInfos)
            {
                size += DirectorySize(dirInfo);
            }

            return size;
        }

        /// <summary>
        /// Remove attributes from file attribute
        /// </summary>
        /// <param name="attributes">Current attributes</param>
        /// <param name="attributesToRemove">Attributes to remove</param>
        /// <returns>New file attribute</returns>
        public static FileAttributes RemoveAttribute(FileAttributes attributes, FileAttributes attributesToRemove)
        {
            // Clears only the given bits: ReadOnly|Hidden with ReadOnly removed gives Hidden, and
            // bits that were not set are left as they are.
            return attributes & ~attributesToRemove;
        }

        /// <summary>
        /// Check if file is readonly
        /// </summary>
        /// <param name="fileName">File name</param>
        /// <returns>True/False</returns>
        public static bool CheckIfFileIsReadonly(string fileName)
        {
            try
            {
                // Any failure, including a missing file, is logged and reported as not read-only.
                return (File.GetAttributes(fileName) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly;
            }
            catch (Exception err)
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FileHelper.CheckIfFileIsReadonly  Could not check if file is readonly", err);
            }

            return false;
        }
    
        /// <summary>
        /// Calculate target of shorcut
        /// </summary>
        /// <param name="shortcutFileName">Shortcut file name</param>
        /// <returns>Target of shortcur</returns>
        public static string GetShortcutTarget(string shortcutFileName)
        {
            try
            {
                // Only paths whose extension is .lnk, in any letter case, are parsed; any other
                // name returns the empty string without being opened.
                if (Path.GetExtension(shortcutFileName).ToLower() == ".lnk")
                {
                    using (FileStream fileStream = File.Open(shortcutFileName, FileMode.Open, FileAccess.Read))
                    {

                        using (BinaryReader fileReader = new BinaryReader(fileStream))
                        {
                            // Reads the 32-bit flags word at offset 0x14 of the shortcut header.
                            fileStream.Seek(0x14, SeekOrigin.Begin);
                            uint flags = fileReader.ReadUInt32();

                            // When the lowest flag bit is set, a variable-length block follows;
                            // its 16-bit size is read at 0x4c, which leaves the stream at 0x4e, so
                            // seeking forward by that size lands just past the block.
                            if ((flags & 1) == 1)
                            {
                                fileStream.Seek(0x4c, SeekOrigin.Begin);
                                uint offset = fileReader.ReadUInt16();
                                fileStream.Seek(offset, SeekOrigin.Current);
                            }

                            // Positions in the next structure are measured from here: it starts
                            // with its 32-bit total length, and after 12 more bytes comes a 32-bit
                            // offset to the path text.
                            long fileInfoStartsAt = fileStream.Position;
                            uint totalStructLength = fileReader.ReadUInt32();
                            fileStream.Seek(0xC, SeekOrigin.Current); 
                            if (fileReader.BaseStream.Position < fileReader.BaseStream.Length)
                            {

                                uint fileOffset = fileReader.ReadUInt32();

                                fileStream.Seek(fileInfoStartsAt + fileOffset, SeekOrigin.Begin);
                                // Reads from the path start to two bytes before the structure's
                                // end: a start of 100, a total length of 60 and a path at 128 give
                                // 100 + 60 - 128 - 2 = 30 characters, decoded by BinaryReader's
                                // default UTF-8.
                                long lengthToRead = totalStructLength + fileInfoStartsAt - fileStream.Position - 2;
                                if (lengthToRead > 0)
                                {
                                    var localPath = new string(fileReader.ReadChars((int)lengthToRead));

                                    // A double null means more text follows the first path; the
                                    // part before it is then joined to whatever follows the first
                                    // null after the next double backslash.
                                    int networkRootInfoStart = localPath.IndexOf("\0\0");
                                    if (networkRootInfoStart > -1)
                                    {

                                        int finalNull = localPath.IndexOf("\\\\", networkRootInfoStart + 2) + 2;
                                        finalNull = localPath.IndexOf('\0', finalNull) + 1;
                                        string networkPath = localPath.Substring(0, networkRootInfoStart);
                                        string localName = localPath.Substring(finalNull);
                                        return networkPath + localName;
                                    }

                                    return localPath;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception err)
            {
                EPLogger.Current.Warn(LogPrefix.ET, "FileHelper.GetShortcutTarget  File " + shortcutFileName + " could not be read", err);
            }

            // Non-.lnk names, files too short to hold the structure, a non-positive length and any
            // exception all end here with the empty string.
            return string.Empty;
        }
        
        /// <summary>
        /// Get all files from directory (with sub directories) 
        /// </summary>
        /// <param name="parentDirectory">root directory</param>
        /// <param name="extension">output file extension</param>
        /// <returns>List of paths to files</returns>
        public static IList<string> RetrieveFilesFromDirectoryByExtension(string parentDirectory, string extension = null)
        {
            // Walks the tree one level at a time: it collects the files of the current level, then
            // their child folders become the next level, until a level has no subfolders.
            List<string> directories = Directory.GetDirectories(parentDirectory).ToList();
            // The extension must include the dot and match exactly, case included: ".txt" matches
            // a.txt but not a.TXT, and "txt" matches nothing. A null or empty extension keeps
            // every file.
            var files = new List<string>(Directory.GetFiles(parentDirectory).Where(filePath =>
                string.IsNullOrEmpty(extension) || Path.GetExtension(filePath) == extension));
            // Nothing is caught, so one inaccessible directory anywhere aborts the whole listing.
            while (directories.Any())
            {
                var newDirectories = new List<string>();
                foreach (var directory in directories)
                {
                    files.AddRange(Directory.GetFiles(directory).Where(filePath => string.IsNullOrEmpty(extension) || Path.GetExtension(filePath) == extension));
                    newDirectories.AddRange(Directory.GetDirectories(directory));
                }

                directories = newDirectories;
            }

            return files;
        }

        /// <summary>
        /// This is an iterator, so nothing is read until the caller enumerates. Folders are visited
        /// breadth-first from a queue, and each folder's matches are yielded before its subfolders
        /// are queued.
        /// </summary>
        public static IEnumerable<string> GetFileList(string fileSearchPattern, string rootFolderPath)
        {
            Queue<string> pending = new Queue<string>();
            pending.Enqueue(rootFolderPath);
            string[] tmp;
            while (pending.Count > 0)
            {
                rootFolderPath = pending.Dequeue();
                // Only an access-denied file listing is skipped, and that folder's subfolders are
                // then never queued; other errors, including those from GetDirectories below,
                // reach the enumerating caller.
                try
                {
                    tmp = Directory.GetFiles(rootFolderPath, fileSearchPattern);
                }
                catch (UnauthorizedAccessException)
                {
                    continue;
                }

                for (int i = 0; i < tmp.Length; i++)
                {
                    yield return tmp[i];
                }

                tmp = Directory.GetDirectories(rootFolderPath);
                for (int i = 0; i < tmp.Length; i++)
                {
                    pending.Enqueue(tmp[i]);
                }
            }
        }

        /// <summary>
        /// Recreates root's folder tree under dest depth-first, copying each folder's files after
        /// its subfolders; dest itself must already exist because only subfolders are created here.
        /// </summary>
        public static void CloneDirectory(string root, string dest)
        {
            foreach (string directory in Directory.GetDirectories(root))
            {
                string dirName = Path.GetFileName(directory);
                if (!Directory.Exists(Path.Combine(dest, dirName)))
                {
                    Directory.CreateDirectory(Path.Combine(dest, dirName));
                }

                CloneDirectory(directory, Path.Combine(dest, dirName));
            }

            foreach (string file in Directory.GetFiles(root))
            {
                // File.Copy is called without overwrite, so a file already present in the
                // destination throws and stops the clone partway.
                File.Copy(file, Path.Combine(dest, Path.GetFileName(file)));
            }
        }

        public static string GetValidDirectory(string inputPath)
        {
            try
            {
                // An existing directory comes back unchanged and an existing file yields its
                // parent folder; anything else, or any exception, gives null.
                if (Directory.Exists(inputPath))
                {
                    return inputPath;
                }

                if (File.Exists(inputPath))
                {
                    return Path.GetDirectoryName(inputPath);
                }
            }
            catch
            {
                //Intentionally muted
            }

            return null;
        }

        public static string GetValidFile(string inputPath)
        {
            try
            {
                // Returns only the name with extension, not the full path: a path ending in
                // \docs\b.txt gives b.txt.
                if (File.Exists(inputPath))
                {
                    return Path.GetFileName(inputPath);
                }
            }
            catch
            {
                //Intentionally muted
            }

            return null;
        }

        public static void CopyOrReplaceFile(string source, string target)
        {
            if (!File.Exists(target))
            {
                File.Copy(source, target);
            }
            else
            {
                // An existing target is overwritten in place with the source's bytes, which loads
                // the whole source into memory at once.
                File.WriteAllBytes(target, File.ReadAllBytes(source));
            }
        }

        public static bool UserHasPermission(string path, FileSystemRights accessRight, WindowsIdentity identityRef = null, WindowsPrincipal principalRef = null)
        {
            // A null or empty path counts as no permission.
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }

            try
            {
                // Takes both explicit and inherited rules from the directory's access list, with
                // identities given as SIDs; any failure, such as a missing path, ends in the catch
                // and returns false.
                var authRules = Directory.GetAccessControl(path).GetAccessRules(true, true, typeof(SecurityIdentifier));
                // Without a supplied identity or principal, the current process's Windows identity
                // is used.
                WindowsIdentity identity = identityRef ?? WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = principalRef ?? new WindowsPrincipal(identity);
                bool result = false;
                foreach (FileSystemAccessRule rule in authRules)
                {
                    // A rule applies only when the principal is in the rule's SID role and that
                    // SID is either one of the identity's groups or its owner.
                    if (principal.IsInRole(rule.IdentityReference.Value))
                    {
                        if (identity.Groups.Contains(rule.IdentityReference) || identity.Owner.Equals(rule.IdentityReference))
                        {
                            // The rule must cover every requested bit: asking for Read|Write skips
                            // a rule that grants only Read.
                            if ((accessRight & rule.FileSystemRights) == accessRight)
                            {
                                // A matching Allow sets the result and the scan goes on, while a
                                // matching Deny forces false and stops, so a later Deny overrides
                                // earlier Allows.
                                if (rule.AccessControlType == AccessControlType.Allow)
                                {
                                    result = true;
                                }
                                else
                                {
                                    result = false;
                                    break;
                                }
                            }
                        }
                    }
                }

                // If no rule matched, result is still false.
                return result;
            }
            catch
            {
                //Intentionally muted
            }

            return false;
        }

        public static bool CheckIfAllFilesHasReadAccess()
        {
            // Only the subfolders of the entry assembly's folder are scanned, each recursively;
            // files lying directly in that folder are not checked.
            var folders = Directory.GetDirectories(Path.GetDirectoryName(IoC.EntryAssembly.Location));
            Dictionary<string, bool> folderUserAccess = new Dictionary<string, bool>();
            foreach (var folder in folders)
            {
                bool folderIsAccessible = true;
                try
                {
                    foreach (var file in Directory.GetFiles(folder, "*.*", SearchOption.AllDirectories))
                    {
                        // The loop keeps going after a failure, so every file is probed and each
                        // unreadable one logs its own warning through CanReadFile.
                        if (!CanReadFile(file))
                        {
                            folderIsAccessible = false;
                        }
                    }
                }
                catch (Exception err)
                {
                    EPLogger.Current.Error(LogPrefix.ET, $"FileHelper.CheckIfAllFilesHasReadAccess Directory '{folder}' access error", err);
                    folderIsAccessible = false;
                }
                folderUserAccess.Add(folder, folderIsAccessible);
            }

            // Returns true when at least one subfolder had an unreadable file or could not be
            // listed, and false when every file passed or there are no subfolders.
            return folderUserAccess.Any(x => !x.Value);
        }

        public static void SaveAssemblyResourceToFile(Assembly assembly, string resourceName, string fileStreamPath)
        {
            // The resource's full length is buffered in memory and written in one go; File.Create
            // makes or truncates the target and uses that length as its buffer size.
            using (Stream stream = assembly.GetManifestResourceStream(resourceName))
            {
                using (FileStream fileStream = File.Create(fileStreamPath, (int)stream.Length))
                {
                    byte[] data = new byte[stream.Length];
                    stream.Read(data, 0, data.Length);
                    fileStream.Write(data, 0, data.Length);
                    fileStream.Close();
                }
            }
        }

        /// <summary>
        /// Get the path to directory where the firmware file stored for this device.
        /// </summary>
        /// <param name="fwVersion">Version of the device fw.</param>
        /// <param name="parentFolder">Path to the parent folder.</param>
        public static string GetFolderNameByFWVersion(string fwVersion, string parentFolder)
        {
            if (Directory.Exists(parentFolder))
            {
                var consoleDirectory = new DirectoryInfo(parentFolder);
                // Picks the first subdirectory, in the order returned, whose name contains
                // fwVersion as a case-sensitive substring, so "1.2" also matches "fw_1.2.10";
                // returns null when none matches or the parent is missing.
                var directory = consoleDirectory
                    .GetDirectories()
                    .FirstOrDefault(i => i.Name.Contains(fwVersion));
                return directory?.FullName;
            }

            return null;
        }
    }
}
