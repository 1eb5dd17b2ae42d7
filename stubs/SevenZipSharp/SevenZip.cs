// Stand-in for SevenZipSharp (the 7z.dll wrapper, not served): the members the logic-project
// archiver and the Studio storage export/import call. Extraction reads 7z, zip, tar and gzip
// archives through SharpCompress. SharpCompress cannot write 7z, so the compressor writes a zip
// archive: LZMA through SharpCompress, Deflate or stored through the framework's zip writer (the
// extractor reads both back); no native 7z.dll is loaded.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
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

    public enum CompressionMethod
    {
        Default,
        Copy,
        Deflate,
        Lzma
    }

    public enum CompressionLevel
    {
        None,
        Fast,
        Low,
        Normal,
        High,
        Ultra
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
        public SevenZipCompressor()
        {
        }

        public SevenZipCompressor(string temporaryPath)
        {
            TemporaryPath = temporaryPath;
        }

        public string TemporaryPath { get; }

        public CompressionMode CompressionMode { get; set; }

        public OutArchiveFormat ArchiveFormat { get; set; } = OutArchiveFormat.SevenZip;

        public CompressionMethod CompressionMethod { get; set; }

        public CompressionLevel CompressionLevel { get; set; } = CompressionLevel.Normal;

        /// <summary>
        /// Empty folders below a compressed directory get their own entries.
        /// </summary>
        public bool IncludeEmptyDirectories { get; set; }

        /// <summary>
        /// Entries of a compressed directory start with the directory's own name.
        /// </summary>
        public bool PreserveDirectoryRoot { get; set; }

        /// <summary>
        /// Packs every file below directory, with paths relative to it.
        /// </summary>
        public void CompressDirectory(string directory, string archiveName)
        {
            var root = Path.GetFullPath(directory).TrimEnd(Path.DirectorySeparatorChar);
            var baseLength = (PreserveDirectoryRoot ? Path.GetDirectoryName(root) : root).TrimEnd(Path.DirectorySeparatorChar).Length + 1;
            var entries = new List<KeyValuePair<string, string>>();
            foreach (var file in Directory.GetFiles(directory, "*", SearchOption.AllDirectories))
            {
                var fullPath = Path.GetFullPath(file);
                entries.Add(new KeyValuePair<string, string>(EntryName(fullPath.Substring(baseLength)), fullPath));
            }
            if (IncludeEmptyDirectories)
            {
                foreach (var folder in Directory.GetDirectories(directory, "*", SearchOption.AllDirectories))
                {
                    if (!Directory.EnumerateFileSystemEntries(folder).Any())
                    {
                        entries.Add(new KeyValuePair<string, string>(EntryName(Path.GetFullPath(folder).Substring(baseLength)) + "/", null));
                    }
                }
            }
            Write(archiveName, entries);
        }

        /// <summary>
        /// Packs the given files under their file names.
        /// </summary>
        public void CompressFiles(string archiveName, params string[] fileFullNames)
        {
            Write(archiveName, fileFullNames.Select(f => new KeyValuePair<string, string>(Path.GetFileName(f), Path.GetFullPath(f))).ToList());
        }

        private static string EntryName(string relativePath)
        {
            return relativePath.Replace(Path.DirectorySeparatorChar, '/');
        }

        // Writes the entries (name, file path; a null path is a folder entry). In Append mode the
        // entries already in the archive are written again first.
        private void Write(string archiveName, List<KeyValuePair<string, string>> entries)
        {
            var kept = new List<KeyValuePair<string, byte[]>>();
            if (CompressionMode == CompressionMode.Append && File.Exists(archiveName))
            {
                using (var archive = ArchiveFactory.Open(archiveName))
                {
                    foreach (var entry in archive.Entries)
                    {
                        var data = new MemoryStream();
                        if (!entry.IsDirectory)
                        {
                            entry.WriteTo(data);
                        }
                        kept.Add(new KeyValuePair<string, byte[]>(entry.IsDirectory ? entry.Key.TrimEnd('/') + "/" : entry.Key, data.ToArray()));
                    }
                }
            }

            var type = CompressionMethod == CompressionMethod.Deflate ? CompressionType.Deflate
                : CompressionMethod == CompressionMethod.Copy ? CompressionType.None : CompressionType.LZMA;
            if (type != CompressionType.LZMA)
            {
                // SharpCompress's zip writer drops the closing '/' of a folder entry, which would
                // come back as an empty file; the framework's zip writer keeps it.
                using (var archive = new System.IO.Compression.ZipArchive(File.Create(archiveName), System.IO.Compression.ZipArchiveMode.Create))
                {
                    var level = type == CompressionType.None ? System.IO.Compression.CompressionLevel.NoCompression : System.IO.Compression.CompressionLevel.Optimal;
                    foreach (var entry in kept.Concat(entries.Select(e => new KeyValuePair<string, byte[]>(e.Key, e.Value == null ? new byte[0] : File.ReadAllBytes(e.Value)))))
                    {
                        using (var stream = archive.CreateEntry(entry.Key, level).Open())
                        {
                            stream.Write(entry.Value, 0, entry.Value.Length);
                        }
                    }
                }
                return;
            }
            using (var stream = File.Create(archiveName))
            using (var writer = new ZipWriter(stream, new ZipWriterOptions(type)))
            {
                foreach (var entry in kept)
                {
                    writer.Write(entry.Key, new MemoryStream(entry.Value), DateTime.Now);
                }
                foreach (var entry in entries)
                {
                    if (entry.Value == null)
                    {
                        writer.Write(entry.Key, new MemoryStream(), DateTime.Now);
                    }
                    else
                    {
                        writer.Write(entry.Key, new FileInfo(entry.Value));
                    }
                }
            }
        }
    }

    public class SevenZipExtractor : SevenZipBase, IDisposable
    {
        private readonly Stream archiveStream;
        private readonly bool ownsStream;

        public SevenZipExtractor(Stream archiveStream)
        {
            this.archiveStream = archiveStream;
        }

        public SevenZipExtractor(string archiveFullName)
        {
            archiveStream = File.OpenRead(archiveFullName);
            ownsStream = true;
        }

        /// <summary>
        /// Names of the entries, as stored in the archive.
        /// </summary>
        public ReadOnlyCollection<string> ArchiveFileNames
        {
            get
            {
                archiveStream.Position = 0;
                using (var archive = ArchiveFactory.Open(archiveStream, new SharpCompress.Readers.ReaderOptions { LeaveStreamOpen = true }))
                {
                    return archive.Entries.Select(e => e.Key.Replace('/', Path.DirectorySeparatorChar).TrimEnd(Path.DirectorySeparatorChar)).ToList().AsReadOnly();
                }
            }
        }

        public void ExtractArchive(string directory)
        {
            Directory.CreateDirectory(directory);
            if (ownsStream)
            {
                archiveStream.Position = 0;
            }
            using (var archive = ArchiveFactory.Open(archiveStream, new SharpCompress.Readers.ReaderOptions { LeaveStreamOpen = true }))
            {
                foreach (var entry in archive.Entries)
                {
                    if (entry.IsDirectory)
                    {
                        Directory.CreateDirectory(Path.Combine(directory, entry.Key.TrimEnd('/')));
                    }
                    else
                    {
                        entry.WriteToDirectory(directory, new ExtractionOptions { ExtractFullPath = true, Overwrite = true });
                    }
                }
            }
        }

        public void Dispose()
        {
            if (ownsStream)
            {
                archiveStream.Dispose();
            }
        }
    }
}
