using System.IO;
using System.IO.Compression;

namespace FennoZa.S1.Studio.DiagnosticTool.Base
{
    public static class ArchiveUtilities
    {
        /// <summary>
        /// Packs the folder's content into a ZIP file, replacing an existing one. False when the
        /// folder does not exist.
        /// </summary>
        public static bool CompressFolder(string folderPath, string zipFilePath)
        {
            if (!Directory.Exists(folderPath))
                return false;

            if (File.Exists(zipFilePath))
                File.Delete(zipFilePath);

            ZipFile.CreateFromDirectory(folderPath, zipFilePath);
            return true;
        }
    }
}
