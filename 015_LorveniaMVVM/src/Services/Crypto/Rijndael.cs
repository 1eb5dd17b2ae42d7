using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Lorvenia.MVVM.Services.Crypto
{
    /// <summary>
    /// The template approval text: the template content encrypted with AES. The approval key
    /// itself is not part of this code base, so a key made at random for the running program is
    /// used: only templates approved in the same run verify.
    /// </summary>
    public static class Rijndael
    {
        public enum EncryptionMethod
        {
            AESProvider
        }

        private static readonly byte[] Key = NewBytes(32);
        private static readonly byte[] IV = NewBytes(16);

        public static string Encrypt(string content, EncryptionMethod method)
        {
            using (var aes = new AesCryptoServiceProvider { Key = Key, IV = IV })
            using (var output = new MemoryStream())
            {
                using (var stream = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    byte[] bytes = Encoding.UTF8.GetBytes(content);
                    stream.Write(bytes, 0, bytes.Length);
                }
                return Convert.ToBase64String(output.ToArray());
            }
        }

        private static byte[] NewBytes(int count)
        {
            byte[] bytes = new byte[count];
            using (var random = RandomNumberGenerator.Create())
            {
                random.GetBytes(bytes);
            }
            return bytes;
        }
    }
}
