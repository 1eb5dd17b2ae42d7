using System.IO;

namespace VelraBex.Common.Common.Utils
{
    /// <summary>
    /// CRC-32 (IEEE 802.3, reflected polynomial 0xEDB88320) of a stream.
    /// </summary>
    public class CRC32
    {
        private static readonly uint[] Table = CreateTable();

        private static uint[] CreateTable()
        {
            var table = new uint[256];
            for (uint i = 0; i < 256; i++)
            {
                uint crc = i;
                for (int bit = 0; bit < 8; bit++)
                {
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
                }

                table[i] = crc;
            }

            return table;
        }

        public int GetCrc32(Stream stream)
        {
            uint crc = 0xFFFFFFFF;
            var buffer = new byte[4096];
            int read;
            while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
            {
                for (int i = 0; i < read; i++)
                {
                    crc = (crc >> 8) ^ Table[(crc ^ buffer[i]) & 0xFF];
                }
            }

            return unchecked((int)~crc);
        }
    }
}
