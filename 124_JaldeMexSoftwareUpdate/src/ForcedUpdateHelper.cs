using System;
using System.IO;
using System.Security.Cryptography;
using SesuContracts;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Hashes a fully downloaded package and writes an encrypted copy next to it.
    /// </summary>
    public class ForcedUpdateHelper
    {
        const int pepperLengthInBytes = 32;

        /// <summary>
        /// Create the pepper for the inviolateHash and for the file encryption.
        /// </summary>
        private static byte[] ReadRandomPepper()
        {
            byte[] pepper = new byte[pepperLengthInBytes];
            using (var cryptoRand = new RNGCryptoServiceProvider())
            {
                for (int i = 0; i < 10; i++)
                {
                    cryptoRand.GetBytes(pepper);
                }
            }
            return pepper;
        }

        public ForcedUpdateHelper()
        { 
        }

        public static string PrepareAutomaticUpdate(UpdateHistory history)
        {
            return PrepareAutomaticUpdateCore(history);
        }

        private static string PrepareAutomaticUpdateCore(UpdateHistory history)
        {
            string inviolateHash = string.Empty;
            
            // Works only on a complete download with a path that exists; otherwise it returns an
            // empty string and writes nothing.
            if (history.DownloadProgress == 100 && (!string.IsNullOrEmpty(history.LastSuccessfulDownloadPath)))
            {
                if (File.Exists (history.LastSuccessfulDownloadPath))
                {
                    // 32 byte random pepper
                    byte[] pepper = ReadRandomPepper();


                    // create a hash of the file that was downloaded based on the pepper
                    // return it and then store it in the registry
                    using (var hash = new HMACSHA512(pepper))
                    {
                        using (Stream stream = File.OpenRead(history.LastSuccessfulDownloadPath)) // open the file as a stream to compute the hash
                        {
                            // The same pepper keys this hash and salts the key derivation, and it
                            // is stored as plain text at the start of the encrypted file.
                            inviolateHash = Convert.ToBase64String(hash.ComputeHash(stream));
                        }
                    }

                    using (var fsInput = File.OpenRead(history.LastSuccessfulDownloadPath))
                    {
                        // the first 128 bytes of the file are stored in the registry and are not part of the encrypted file
                        byte[] headerBytes = new byte[128];
                        // The 128 header bytes go to the registry and the encrypted copy holds
                        // only the rest; a shorter file leaves zeros in the header.
                        fsInput.Read(headerBytes, 0, 128);
                        RegistryUtilities.WriteSettingToRegistry(StringTable.Registry_IoTnICIPfilesHeader, Convert.ToBase64String(headerBytes));

                        var key = new Rfc2898DeriveBytes(RegistryUtilities.ReadProductKeyFromRegistry(false), pepper, 500000);  //  500.000 iterations

                        var aesCryptor = Aes.Create();
                        aesCryptor.KeySize = 256;
                        aesCryptor.BlockSize = 128;
                        aesCryptor.Key = key.GetBytes(aesCryptor.KeySize / 8);  // 256 / 8
                        // The key and IV come from one derivation stream: 32 bytes for the key,
                        // then the next 16 for the IV.
                        aesCryptor.IV = key.GetBytes(aesCryptor.BlockSize / 8); // 128 / 8

                        aesCryptor.Mode = CipherMode.CFB;

                        using (FileStream fsEncrypted = new FileStream(history.LastSuccessfulDownloadPath + StringTable.Product_DownloadCompletedExtensionEncryptedPostfix, FileMode.Create))
                        {
                            // The encrypted file is laid out as 32 plain pepper bytes followed by
                            // the encrypted bytes from offset 128 of the input.
                            fsEncrypted.Write(pepper, 0, pepper.Length); // pepper 32, write as unencrypted

                            using (CryptoStream encryptor = new CryptoStream(fsEncrypted, aesCryptor.CreateEncryptor(), CryptoStreamMode.Write))
                            {
                                fsInput.CopyTo(encryptor);
                            }
                        }
                    }
                }
            }

            return inviolateHash;
        }

    }
}
