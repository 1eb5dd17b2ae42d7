using System;
using System.IO;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Tools
{
    public static class PathHelper
    {
        /// <summary>
        /// The full path, or the path as given when it cannot be made full.
        /// </summary>
        public static string TryGetFullPath(string path)
        {
            try
            {
                return Path.GetFullPath(path);
            }
            catch (Exception)
            {
                return path;
            }
        }

        /// <summary>
        /// An error message for a file path that is empty, invalid or, when it must exist, missing;
        /// empty when the path is fine.
        /// </summary>
        public static string CheckFilePath(string filePath, bool mustExist)
        {
            string message = CheckPath(filePath, Resources.FilePathIsInvalid);
            if (string.IsNullOrEmpty(message) && mustExist && !File.Exists(filePath))
            {
                message = string.Format(Globals.ErrorMessageFormatProvider, Resources.FileDoesNotExist, filePath);
            }
            return message;
        }

        /// <summary>
        /// The same check for a directory path.
        /// </summary>
        public static string CheckDirectoryPath(string directoryPath, bool mustExist)
        {
            string message = CheckPath(directoryPath, Resources.DirectoryPathIsInvalid);
            if (string.IsNullOrEmpty(message) && mustExist && !Directory.Exists(directoryPath))
            {
                message = string.Format(Globals.ErrorMessageFormatProvider, Resources.DirectoryDoesNotExist, directoryPath);
            }
            return message;
        }

        private static string CheckPath(string path, string invalidFormat)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(path) || Path.GetFullPath(path) == null)
                {
                    return string.Format(Globals.ErrorMessageFormatProvider, invalidFormat, path);
                }
            }
            catch (Exception)
            {
                return string.Format(Globals.ErrorMessageFormatProvider, invalidFormat, path);
            }
            return string.Empty;
        }
    }
}
