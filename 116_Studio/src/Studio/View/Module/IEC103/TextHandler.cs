/*
 * Decrypts a Base64 string with AES into UTF-8 text. GetText builds a 32-byte key from the input
 * text, zero-padded by Extend, and a 16-byte IV holding the bytes 0 to 15 from CreateBlock. It
 * then decrypts through a CryptoStream into memory.
 */
using System;
using System.Security.Cryptography;
using System.IO;
using System.Text;

namespace Studio.View.Module.IEC103
{
    public class TextHandler
    {

        /// <summary>
        /// Returns an array of the requested length whose leading bytes are the UTF-8 bytes of inp
        /// and whose remaining bytes are zero.
        /// </summary>
        private static byte[] Extend(string inp, int newStringLength)
        {
            byte[] _iv = new byte[newStringLength];
            byte[] a = Encoding.UTF8.GetBytes(inp);

            for (int i = 0; i < inp.Length; ++i)
            {
                _iv[i] = a[i];
            }

            return _iv;
        }

        /// <summary>
        /// Fills the block with its own indexes, so a size of 16 gives 0, 1, …, 15.
        /// </summary>
        private static byte[] CreateBlock(int blockSize)
        {
            byte[] _iv = new byte[blockSize];

            for (byte u = 0; u < blockSize; ++u)
            {
                _iv[u] = u;
            }

            return _iv;
        }

        internal bool GetText(string input, string info, out string plain)
        {
            bool fail = false;
            plain = "";

            // Input longer than 32 characters returns false with empty output, because the key is
            // fixed at 32 bytes.
            if (input.Length > 32)
            {
                return fail;
            }

            Aes aes = Aes.Create();
            // With zero padding, decryption does not strip trailing zero bytes, so the decoded
            // text may end in '\0' characters.
            aes.Padding = PaddingMode.Zeros;
            aes.Key = Extend(input, 32);
            aes.IV = CreateBlock(16);
            MemoryStream memoryStream = new MemoryStream();
            CryptoStream stream = new CryptoStream(memoryStream, aes.CreateDecryptor(), CryptoStreamMode.Write);
            try
            {
                byte[] infoAsBytes = Convert.FromBase64String(info);
                stream.Write(infoAsBytes, 0, infoAsBytes.Length);
                stream.FlushFinalBlock();
                byte[] plainAsBytes = memoryStream.ToArray();
                plain = Encoding.UTF8.GetString(plainAsBytes);
                // The returned flag becomes true only after decoding completes; on any exception
                // it stays false and plain stays empty.
                fail = true;
            }
            catch
            {
                stream.FlushFinalBlock();
            }

            memoryStream.Close();
            stream.Close();

            return fail;

        }
    }
}
