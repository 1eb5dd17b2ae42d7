/*
 * Reads a zip-packed configuration. BeginRead unpacks the archive into the structure's temporary
 * folder only if that folder does not exist yet, lets the structure find its files, and then opens
 * the file picked as the uncompressed one as UTF-8 text. When RemoveFiles is set, Dispose deletes
 * that file and clears the structure's file and configuration paths.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace VelraBex.Common.Common.Utils
{
    public class ZipFileReader : IEPFileReader, IDisposable
    {
        public ZipFileReader(ConfigurationStructure structure)
        {
            Structure = structure;
        }

        public bool RemoveFiles { get; set; }

        public void Dispose()
        {
            Reader?.Dispose();
            // Disposing the StreamReader also closes the Stream it wraps.
            Reader = null;
            if (RemoveFiles)
            {
                if (File.Exists(Structure.FullPathToVF2File))
                {
                    File.Delete(Structure.FullPathToVF2File);
                }

                // The file is already gone, so the setter only clears the path.
                Structure.FullPathToVF2File = null;
                Structure.ChangeEpzFile(null);
            }
        }

        public void BeginRead(string fileName)
        {
            // An existing folder is reused as it is, and the archive is not unpacked again.
            if (!Directory.Exists(Structure.TemporaryPath))
            {
                var path = Structure.CreateTemporaryFolder();
                ZipHelper.DecompressFile(fileName, path);
            }

            Structure.ReadFiles();

            Stream = FileHelper.SafeOpenRead(Structure.FullPathToVF2File);
            Reader = new StreamReader(Stream, Encoding.UTF8);
        }

        public ConfigurationStructure Structure { get; private set; }

        public StreamReader Reader { get; private set; }
        public Stream Stream { get; private set; }
    }
}
