namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// The check code of the binary curve files (CRC-16, polynomial 0x1021, initial value 0xFFFF) and the
    /// byte-order reversal of their little-endian fields.
    /// </summary>
    public static class CRC16Support
    {
        public static ushort GenerateCRC(byte[] data)
        {
            ushort crc = 0xFFFF;
            foreach (byte b in data)
            {
                crc ^= (ushort)(b << 8);
                for (int bit = 0; bit < 8; bit++)
                    crc = (crc & 0x8000) != 0 ? (ushort)((crc << 1) ^ 0x1021) : (ushort)(crc << 1);
            }
            return crc;
        }

        /// <summary>
        /// A copy of the bytes in reverse order.
        /// </summary>
        public static byte[] ReverseByteTable(byte[] bytes)
        {
            byte[] reversed = (byte[])bytes.Clone();
            System.Array.Reverse(reversed);
            return reversed;
        }
    }
}
