using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace Studio.Security
{
    /// <summary>
    /// Hashes the application password together with an identifier of this Windows installation,
    /// so a password file copied to another machine does not match, and checks password rules.
    /// </summary>
    public static class PasswordTools
    {
        private const string WindowsKeyPath = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion";
        private const string CryptographyKeyPath = @"SOFTWARE\Microsoft\Cryptography";
        private const string SpecialCharacters = "!\"#$%&'()*+,-./:;<=>?@[\\]^_`{|}~";
        private const int NERCMinimumLength = 6;

        /// <summary>
        /// True on Windows Server 2008 / Vista (NT 6.0) or later.
        /// </summary>
        public static bool IsWinServer2008OrHigher
        {
            get
            {
                return Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version.Major >= 6;
            }
        }

        /// <summary>
        /// Hash of the password salted with the Windows serial (product id) when windowsSerialUsed is
        /// set, otherwise with the machine GUID.
        /// </summary>
        public static string ComputeHashWithWindowsId(string password, bool windowsSerialUsed)
        {
            string windowsId = windowsSerialUsed
                ? ReadLocalMachineValue(WindowsKeyPath, "ProductId")
                : ReadLocalMachineValue(CryptographyKeyPath, "MachineGuid");

            using (SHA256 sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes((password ?? string.Empty) + windowsId));
                return Convert.ToBase64String(hash);
            }
        }

        /// <summary>
        /// NERC CIP rule: at least six characters, with letters, digits and special characters.
        /// </summary>
        public static bool IsNERCCompiled(string password)
        {
            if (password == null || password.Length < NERCMinimumLength)
                return false;

            return password.Any(char.IsLetter) && password.Any(char.IsDigit) && password.Any(c => SpecialCharacters.IndexOf(c) >= 0);
        }

        /// <summary>
        /// Letters, digits and the printable special characters are allowed.
        /// </summary>
        public static bool IsAllowedCharacter(char c)
        {
            return (c < 128 && char.IsLetterOrDigit(c)) || SpecialCharacters.IndexOf(c) >= 0;
        }

        private static string ReadLocalMachineValue(string keyPath, string valueName)
        {
            using (RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath))
            {
                object value = key == null ? null : key.GetValue(valueName);
                return value == null ? string.Empty : value.ToString();
            }
        }
    }
}
