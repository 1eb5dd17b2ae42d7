using System.IO;
using Microsoft.VisualBasic.FileIO;

namespace Melrovex.Common
{
    /// <summary>
    /// File system helpers shared by the applications.
    /// </summary>
    public static class FileHelper
    {
        /// <summary>
        /// True when the file cannot be opened for exclusive access (another process holds it).
        /// </summary>
        public static bool IsFileLocked(string path)
        {
            try
            {
                using (new FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.None))
                {
                }
                return false;
            }
            catch (IOException)
            {
                return true;
            }
        }

        /// <summary>
        /// Moves a file or a folder to the recycle bin; silent shows only error dialogs.
        /// </summary>
        public static void MoveToRecycleBin(string path, bool silent)
        {
            UIOption dialogs = silent ? UIOption.OnlyErrorDialogs : UIOption.AllDialogs;
            if (Directory.Exists(path))
                FileSystem.DeleteDirectory(path, dialogs, RecycleOption.SendToRecycleBin);
            else
                FileSystem.DeleteFile(path, dialogs, RecycleOption.SendToRecycleBin);
        }
    }
}
