// Stand-in for SevenZipSharp (the 7z.dll wrapper, not served): the members the logic-project
// archiver calls. Extraction reads 7z, zip, tar and gzip archives through SharpCompress.
// SharpCompress cannot write 7z, so CompressDirectory writes a zip archive with LZMA
// compression (which the extractor reads back); no native 7z.dll is loaded.
using System.IO;
using SharpCompress.Archives;
using SharpCompress.Common;
using SharpCompress.Writers;
using SharpCompress.Writers.Zip;

namespace SevenZip
{
    public enum CompressionMode
    {
        Create,
        Append
    }

    public enum OutArchiveFormat
    {
        SevenZip,
        Zip,
        GZip,
        Tar
    }

    public abstract class SevenZipBase
    {
        /// <summary>
        /// Path of the native library; kept, nothing is loaded.
        /// </summary>
        public static string LibraryPath { get; private set; }

        public static void SetLibraryPath(string libraryPath)
        {
            LibraryPath = libraryPath;
        }
    }

    public class SevenZipCompressor : SevenZipBase
    {
        public SevenZipCompressor(string temporaryPath)
        {
            TemporaryPath = temporaryPath;
        }

        public string TemporaryPath { get; }

        public CompressionMode CompressionMode { get; set; }

        public OutArchiveFormat ArchiveFormat { get; set; } = OutArchiveFormat.SevenZip;

        /// <summary>
        /// Packs every file below directory, with paths relative to it.
        /// </summary>
        public void CompressDirectory(string directory, string archiveName)
        {
            var root = Path.GetFullPath(directory).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            using (var stream = File.Create(archiveName))
            using (var writer = new ZipWriter(stream, new ZipWriterOptions(CompressionType.LZMA)))
            {
                foreach (var file in Directory.GetFiles(directory, "*", SearchOption.AllDirectories))
                {
                    var fullPath = Path.GetFullPath(file);
                    writer.Write(fullPath.Substring(root.Length).Replace(Path.DirectorySeparatorChar, '/'), new FileInfo(fullPath));
                }
            }
        }
    }

    public class SevenZipExtractor : SevenZipBase
    {
        private readonly Stream archiveStream;

        public SevenZipExtractor(Stream archiveStream)
        {
            this.archiveStream = archiveStream;
        }

        public void ExtractArchive(string directory)
        {
            Directory.CreateDirectory(directory);
            using (var archive = ArchiveFactory.Open(archiveStream))
            {
                foreach (var entry in archive.Entries)
                {
                    if (!entry.IsDirectory)
                    {
                        entry.WriteToDirectory(directory, new ExtractionOptions { ExtractFullPath = true, Overwrite = true });
                    }
                }
            }
        }
    }
}
