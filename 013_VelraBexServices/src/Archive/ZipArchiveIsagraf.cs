/*
 * Zip-based counterpart of the 7z archiver behind the same creator interface; both directions are
 * handed to ZipHelper, and Compress reports success only when the destination file exists
 * afterwards.
 */
using VelraBex.Infrastructure.Services;
using System.IO;
using VelraBex.Common.Common.Utils;

namespace VelraBex.Services.Archive
{
    public class ZipArchiveIsagraf : IArchiveIsagrafCreator
    {
        public bool Compress(string sourcePath, string destinationPath)
        {
            ZipHelper.Save(sourcePath, destinationPath, false);

            return File.Exists(destinationPath);
        }

        public void Decompress(string sourceFilePath, string directoryDestinationPath)
        {
            ZipHelper.DecompressFile(sourceFilePath, directoryDestinationPath, false);
        }
    }
}
