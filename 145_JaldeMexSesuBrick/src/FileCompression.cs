using System.IO;
using System.IO.Compression;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// GZip compression of whole files.
    /// </summary>
    public static class FileCompression
    {
        public static void CompressFile(string sourcePath, string compressedPath)
        {
            using (FileStream source = File.OpenRead(sourcePath))
            using (FileStream target = new FileStream(compressedPath, FileMode.Create))
            using (GZipStream zip = new GZipStream(target, CompressionMode.Compress))
            {
                source.CopyTo(zip);
            }
        }

        public static void DecompressFile(string compressedPath, string targetPath)
        {
            using (FileStream source = File.OpenRead(compressedPath))
            using (GZipStream zip = new GZipStream(source, CompressionMode.Decompress))
            using (FileStream target = new FileStream(targetPath, FileMode.Create))
            {
                zip.CopyTo(target);
            }
        }
    }
}
