/*
 * Computes the CRC32 of a file's contents; the read stream is closed afterwards.
 */
using System.IO;

namespace VelraBex.Common.Common.Utils
{
    public static class CrcHelper
    {
        public static int GetCrc32(FileInfo fileInfo)
        {
            using (var fs = fileInfo.OpenRead())
            {
                var crc = new CRC32();
                return crc.GetCrc32(fs);
            }
        }
    }
}
