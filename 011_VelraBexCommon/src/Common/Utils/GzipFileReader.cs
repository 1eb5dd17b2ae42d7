/*
 * Reads a gzip-compressed file as text through a StreamReader over a GZipStream. The stream comes
 * from the constructor or is opened by BeginRead. For advanced-logic files, BeginRead also cuts a
 * version string out of the file name and copies the files of the matching folder under the
 * application's ISaGRAF directory into the structure's AdvancedLogic folder. It then has the
 * structure rescan its files. Dispose releases the decompressor, stream and reader, so BeginRead
 * must have run first.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace VelraBex.Common.Common.Utils
{
    public class GzipFileReader : IEPFileReader, IDisposable
    {
        private const int BufferSize = 1024;

        private GZipStream _decompressor;

        private readonly bool _isAdvancedLogic;

        public GzipFileReader(ConfigurationStructure structure, Stream stream)
        {
            Stream = stream;
            Structure = structure;
        }

        /// <summary>
        /// Passes no stream, so BeginRead opens fileName itself.
        /// </summary>
        public GzipFileReader(ConfigurationStructure structure, bool isAdvancedLogic = false) : this(structure, null)
        {
            _isAdvancedLogic = isAdvancedLogic;
        }

        public void BeginRead(string fileName)
        {
            // A stream given to the constructor is read instead of the file; fileName is then used
            // only for the version lookup.
            if (Stream == null)
            {
                Stream = FileHelper.SafeOpenRead(fileName);
            }

            _decompressor = new GZipStream(Stream, CompressionMode.Decompress);
            // Detects a byte order mark and otherwise reads UTF-8.
            Reader = new StreamReader(_decompressor, Encoding.UTF8, true, BufferSize);

            if (_isAdvancedLogic)
            {
                var fileNameOnly = new FileInfo(fileName).Name;
                if (fileNameOnly.StartsWith("P5") && fileNameOnly.Length > 17)
                {
                    // Drops the first six and last eleven characters. A 20-character name gives
                    // the three characters at indexes 6 to 8, and the length check keeps at least
                    // one character.
                    var fwVersion = fileNameOnly.Substring(6, fileNameOnly.Length - 17);
                    var sourcePath = FileHelper.GetFolderNameByFWVersion(fwVersion, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ISaGRAF"));

                    if (Directory.Exists(sourcePath))
                    {
                        // Makes sure the temporary folder exists, then ReadFiles picks up the
                        // copied logic files.
                        Structure.CreateTemporaryFolder();
                        CopyFiles(sourcePath);
                        Structure.ReadFiles();
                    }
                }
            }
        }

        public ConfigurationStructure Structure { get; }
        public StreamReader Reader { get; private set; }

        public Stream Stream { get; private set; }

        public void Dispose()
        {
            _decompressor.Dispose();
            _decompressor = null;
            Stream.Dispose();
            Stream = null;

            Reader.Dispose();
            Reader = null;
        }

        private void CopyFiles(string sourcePath)
        {
            var targetPath = Structure.P5AdvancedTempPath;

            var directory = new DirectoryInfo(sourcePath);
            var files = directory.GetFiles();
            foreach (var file in files)
            {
                // Overwrites files already present from an earlier read.
                file.CopyTo(Path.Combine(targetPath, file.Name), true);
            }
        }
    }
}
