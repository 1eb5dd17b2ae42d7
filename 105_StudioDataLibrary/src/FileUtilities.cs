using System;
using System.IO;
using System.Text;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    public static class FileUtilities
    {
        /// <summary>
        /// Longest directory path accepted by the classic Windows path limit; 247 leaves room for
        /// an 8.3 file name under it.
        /// </summary>
        public static readonly int MAX_DIR_PATH = 247;

        /// <summary>
        /// Longest full file path accepted; FileCopyEx rejects any destination longer than this
        /// before touching the disk.
        /// </summary>
        public static readonly int MAX_FILE_PATH = 259;

        /// <summary>
        /// Returns null or empty input unchanged; otherwise every character invalid for a path or a
        /// file name is replaced by markChar.
        /// </summary>
        public static string ReplaceRestrictedChars(string orgString, char markChar, bool isDirectory)
        {
            if (string.IsNullOrEmpty(orgString))
                return orgString;

            StringBuilder sb = new StringBuilder();
            sb.Append(orgString);

            // Directory names are checked against the smaller invalid-path set, so separators such
            // as '\' and ':' are kept.
            if (isDirectory)
            {
                foreach (char invalidChar in Path.GetInvalidPathChars())
                {
                    sb.Replace(invalidChar, markChar);
                }
            }
            else
            {
                foreach (char invalidChar in Path.GetInvalidFileNameChars())
                {
                    sb.Replace(invalidChar, markChar);
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Gets the next name for the directory passed as parameter
        /// It chacks the existense of the original file name and add a postfix if the directory allready exists
        /// </summary>
        /// <param name="orgFullPath">The full path of the origina directory</param>
        /// <param name="decorateAlways">always decorate the directory name</param>
        /// <returns>The next name of the directory</returns>
        public static string GetNextDirectoryName(string orgFullPath, bool decorateAlways)
        {
            if (string.IsNullOrEmpty(orgFullPath)) return null;

            int version = 0;
            bool exists = true;
            string name = orgFullPath;
            try
            {
                if (!decorateAlways && !Directory.Exists(orgFullPath))
                    return orgFullPath;

                // Only a doubled forward slash is trimmed, and only by one character, so a
                // trailing single '/' or '\' stays in the name.
                if (name.EndsWith(@"//"))
                {
                    name = name.Substring(0, name.Length - 1);
                }

                // Suffixes start at 000 and are padded to three digits, e.g. "C:\out" becomes
                // "C:\out000", then "C:\out001"; above 999 the number simply grows wider.
                while (exists)
                {
                    string newName = string.Format("{0}{1:D3}", name, version);
                    if (!Directory.Exists(newName))
                        return newName;
                    version++;
                }
            }
            catch (Exception)
            {
                return null;
            }
            return null;
        }

        /// <summary>
        /// Returns a full path file name based on the directory name, filename and file extension
        /// </summary>
        public static string GetFileName(string directoryName, string fileName, string fileExtension)
        {
            return Path.Combine(directoryName, string.Format("{0}.{1}", fileName,fileExtension));
        }

        /// <summary>
        /// Returns an exisitng file name based on the directory name, filename and file extension.
        /// If file exisit the rerurned string will contain the extended part.
        /// <remarks>
        /// The syntax for the new name is: xyz.001.ext where xyz.ext is the original full path
        /// </remarks>
        /// </summary>
        public static string GetNextFileName(string directoryName, string fileName, string fileExtension)
        {
            return (GetNextFileName(directoryName, fileName, fileExtension, false));
        }

        public static string GetNextFileName(string directoryName, string fileName, string fileExtension, bool anyExt)
        {
            int sufixCounter = 0;
            return (GetNextFileName(directoryName, fileName, fileExtension, sufixCounter, out sufixCounter, anyExt));
        }

        /// <summary>
        /// Returns the first free name of the form "name.NNN.ext" starting at startSufixCounter;
        /// sufixCounter is set to the index after the returned one so a caller can resume from it.
        /// </summary>
        public static string GetNextFileName(string directoryName, 
                                             string fileName, 
                                             string fileExtension, 
                                             int startSufixCounter, 
                                             out int sufixCounter, 
                                             bool anyExt)
        {
            string newFileName = string.Empty;
            string newFullName = string.Empty;
            string newPath = string.Empty;
            bool exists = false;
            // With no file name the pattern is "NNN.ext", e.g. "000.txt".
            bool noFileName = string.IsNullOrEmpty(fileName);

            int index = 0;
            if (startSufixCounter > 0)
            {
                index = startSufixCounter;
            }

            // A null extension still yields a trailing dot, e.g. "a.000.".
            string ext = fileExtension;
            if (string.IsNullOrEmpty(ext))
            {
                ext = string.Empty;
            }

            List<string> extesnions = null;
            // With anyExt a name is also taken when any file in the folder shares its base name
            // whatever its extension, e.g. "a.000.log" blocks "a.000.txt".
            if (anyExt)
            {
                extesnions = new List<string>();
                foreach (string s in Directory.GetFiles(directoryName))
                {
                    extesnions.Add(Path.GetFileNameWithoutExtension(s));
                }
            }

            do
            {
                if (noFileName)
                {
                    newFileName = string.Format("{0:D3}.{1}", index++, ext);
                }
                else
                {
                    newFileName = string.Format("{0}.{1:D3}.{2}", fileName, index++, ext);
                }
                newPath = Path.Combine(directoryName, newFileName);
                exists = System.IO.File.Exists(newPath);
                if (!exists && anyExt)
                {
                    exists = extesnions.Contains(Path.GetFileNameWithoutExtension(newFileName));
                }
            }
            while (exists);

            sufixCounter = index;
            return newPath;
        }

        /// <summary>
        /// Return the long name used by wizard
        /// This name is used to display in the File dialog box and as a key in the database
        /// This name is devise name + . +file name
        /// e.g. : NE_9002.RIO1_3.PID
        /// The root node is excluded from the path
        /// </summary>
        public static string GetLongNameForFile(IFileProxy proxy)
        {
            if (proxy == null) return string.Empty;

            StringBuilder name = new StringBuilder(proxy.Name);

            IElement element = proxy.Data.GetFirstParentByType<DataDevice>(); ;

            while (element != null)
            {
                name.Insert(0, ".");
                name.Insert(0, element.Name);
                // Reference comparison on purpose: only the exact storage object ends the walk; if
                // it is never reached the loop continues until a null parent.
                if ((object)element == (object)((IHostStorage)proxy.Data).Storage)
                    element = null;
                else
                    element = element.Parent;
            }
            return name.ToString();
        }

        /// <summary>
        /// Gets the full path for the file element.
        /// Using elemnt.fullname for a file element return its ancestor
        /// </summary>
        /// <param name="element">the element</param>
        /// <returns>the full path</returns>
        public static string GetFullPath(IElement element)
        {
            return Container.FileSystemAdapter.GetPath(element);
        }

        /// <summary>
        /// Returns the longest full path of any file or folder below rootPath, or rootPath itself
        /// when nothing is longer; any access error anywhere in the tree turns the whole result
        /// into an empty string.
        /// </summary>
        public static string GetMaxPath(string rootPath)
        {
            string curPath;
            string maxPath = rootPath;

            try
            {
                DirectoryInfo dir = new DirectoryInfo(rootPath);
                foreach (FileSystemInfo item in dir.GetFileSystemInfos())
                {
                    if ((item.Attributes & FileAttributes.Directory) == FileAttributes.Directory)
                    {
                        curPath = GetMaxPath(item.FullName);
                    }
                    else
                    {
                        curPath = item.FullName;
                    }
                    if (curPath.Length > maxPath.Length)
                    {
                        maxPath = curPath;
                    }
                }
                return maxPath;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// When attributes cannot be read (for example the path does not exist) a dot in the last
        /// segment is taken to mean a file, so "a.b" is a file and "folder" a directory.
        /// </summary>
        public static bool isDir(string path)
        {
            try
            {
                return (System.IO.File.GetAttributes(path) & FileAttributes.Directory) == FileAttributes.Directory;
            }
            catch
            {
                if (Path.GetFileName(path).Contains("."))
                    return false;
                return true;
            }
        }

        /// <summary>
        /// This Method was added to avoid String.concat calls to properly format a string value to be placed/stored
        /// inside a path (physical, logical, full, etc) - It garants that the string have a proper ending.
        /// </summary>
        /// <param name="input">string to be formated</param>
        /// <returns>formated input</returns>
        public static String AppendSlashIfMissing(String input)
        {
            // Empty or null input becomes "/" rather than an empty path.
            if (String.IsNullOrEmpty(input))
            {
                return "/";
            }

            if (!input.EndsWith("/"))
                input += "/";

            return input;
        }

        /// <summary>
        /// Copies with overwrite and returns false with a localized message instead of throwing for
        /// too-long, missing, locked or inaccessible paths; other exceptions still propagate.
        /// </summary>
        public static bool FileCopyEx(string srcFilePath, string destinationFilePath, out string message)
        {
            if (destinationFilePath.Length > MAX_FILE_PATH)
            {
                message = string.Format("{0}: {1}.", LanguageResources.GetString("PathIsTooLong"), destinationFilePath);
                return false;
            }

            if (!System.IO.File.Exists(srcFilePath))
            {
                message = string.Format("{0}: {1}.", LanguageResources.GetString("FileXDoesNotExist"), srcFilePath);
                return false;
            }

            if (FileHelper.IsFileLocked(srcFilePath))
            {
                message = string.Format("{0}: {1}.", LanguageResources.GetString("FileIsUsedByAnotherProcess"), Path.GetFileName(srcFilePath));
                return false;
            }

            try
            {
                if (System.IO.File.Exists(destinationFilePath))
                {
                    if (FileHelper.IsFileLocked(destinationFilePath))
                    {
                        message = string.Format("{0}: {1}.", LanguageResources.GetString("FileIsUsedByAnotherProcess"), Path.GetFileName(destinationFilePath));
                        return false;
                    }
                    // Clears read-only and similar attributes so the overwrite in File.Copy is not
                    // refused.
                    System.IO.File.SetAttributes(destinationFilePath, FileAttributes.Normal);
                }
                System.IO.File.Copy(srcFilePath, destinationFilePath, true);
            }
            catch (UnauthorizedAccessException e)
            {
                message = string.Format("{0}: {1}.\n{2}", LanguageResources.GetString("IncorrectFileFormatOrNoAccess"), Path.GetFileName(destinationFilePath), e.Message);
                return false;
            }

            message = string.Empty;
            return true;
        }

    }
}
