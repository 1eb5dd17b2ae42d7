using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TORVATRA.Driver.Encryption
{
    /// <summary>
    /// Encrypts the server addresses and credentials the driver saves (AES, Base64 text).
    /// </summary>
    public static class Rijndael
    {
        public enum EncryptionMethod
        {
            AESProvider
        }

        private static readonly byte[] mSalt = Encoding.ASCII.GetBytes("TORVATRA.Driver");

        public static string Encrypt(string text, EncryptionMethod method)
        {
            using (Aes aes = CreateAes())
            using (MemoryStream stream = new MemoryStream())
            {
                using (CryptoStream crypto = new CryptoStream(stream, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    byte[] data = Encoding.UTF8.GetBytes(text);
                    crypto.Write(data, 0, data.Length);
                }
                return Convert.ToBase64String(stream.ToArray());
            }
        }

        public static string Decrypt(string text, EncryptionMethod method)
        {
            using (Aes aes = CreateAes())
            using (MemoryStream stream = new MemoryStream())
            {
                using (CryptoStream crypto = new CryptoStream(stream, aes.CreateDecryptor(), CryptoStreamMode.Write))
                {
                    byte[] data = Convert.FromBase64String(text);
                    crypto.Write(data, 0, data.Length);
                }
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        private static Aes CreateAes()
        {
            Aes aes = Aes.Create();
            using (Rfc2898DeriveBytes keyBytes = new Rfc2898DeriveBytes(Environment.MachineName, mSalt, 1000))
            {
                aes.Key = keyBytes.GetBytes(32);
                aes.IV = keyBytes.GetBytes(16);
            }
            return aes;
        }
    }
}
