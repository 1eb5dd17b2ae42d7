namespace Studio.Data.Driver.Utilities
{
    using System;
    using System.IO;

    // The rest of ToolsLanguageChangeUtils: the file checks the language change runs.
    public partial class ToolsLanguageChangeUtils
    {
        /// <summary>
        /// True when the file exists and another process holds it; a missing file is not locked.
        /// </summary>
        public static bool FileLocked(string filePath)
        {
            if (!File.Exists(filePath))
            {
                return false;
            }
            try
            {
                using (new FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None))
                {
                }
                return false;
            }
            catch (IOException)
            {
                return true;
            }
            catch (UnauthorizedAccessException)
            {
                return true;
            }
        }

        /// <summary>
        /// Copies the file over the target; false when the copy fails.
        /// </summary>
        private static bool Copy(string sourcePath, string targetPath)
        {
            try
            {
                File.Copy(sourcePath, targetPath, true);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
