/*
 * Creates and unpacks 7z archives through the SevenZip wrapper, which loads the native 7z.dll from
 * beside the entry assembly. The constructor must run before any compression or extraction because
 * it sets the static library path that both depend on. Compress logs any failure and returns
 * false, while Decompress lets exceptions reach the caller.
 */
using System;
using System.IO;
using System.Reflection;
using VelraBex.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using SevenZip;

namespace VelraBex.Services.Archive
{
    public class SevenZipArchiveIsagraf : IArchiveIsagrafCreator
    {
        public SevenZipArchiveIsagraf()
        {
            // The x64 or x86 subfolder is chosen to match the process bitness, since a native DLL
            // of the wrong architecture cannot be loaded; when there is no entry assembly, the
            // calling assembly's folder is used instead.
            SevenZipBase.SetLibraryPath(Path.Combine(Path.GetDirectoryName((Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly()).Location), Environment.Is64BitProcess ? "x64" : "x86", "7z.dll"));
        }

        public bool Compress(string sourcePath, string destinationPath)
        {
            try
            {
                // The constructor argument is a "SevenZip" folder under the application's
                // temporary storage, which the compressor uses for its working files.
                var compressor = new SevenZipCompressor(Path.Combine(DirectoryHelper.GetTemporaryStorageDirectory(), "SevenZip"))
                {
                    CompressionMode = CompressionMode.Create,
                    ArchiveFormat = OutArchiveFormat.SevenZip
                };

                compressor.CompressDirectory(sourcePath, destinationPath);

                // Success is judged only by whether the output file exists afterwards.
                return File.Exists(destinationPath);
            }
            catch (Exception ex)
            {
                // Any exception is logged as a warning and then falls through to the false return
                // below.
                EPLogger.Current.Warn(LogPrefix.App, "SevenZipArchiveIsagraf.Compress", ex);
            }

            return false;
        }

        public void Decompress(string sourceFileName, string targetDirectory)
        {
            using (var sourceStream = FileHelper.SafeOpenRead(sourceFileName))
            {
                // Extraction finishes inside the using block, so the source stream stays open for
                // the whole extraction and is disposed afterwards.
                new SevenZipExtractor(sourceStream).ExtractArchive(targetDirectory);
            }
        }
    }
}
