using System;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using JaldeMex.SesuBrick;
using Microsoft.Win32;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// The agent's settings in the registry (HKEY_CURRENT_USER\Software\JaldeMex\SoftwareUpdate),
    /// the encrypted settings file, and registry facts about the machine.
    /// </summary>
    public static class RegistryUtilities
    {
        private const string SettingEnabled = "1";
        private const string EncryptedSettingsFileName = "Settings.enc";
        private const string DecryptedSettingsFileName = "Settings.txt";
        private static readonly string[] RegistryReferencePrefixes = { @"HKLM\", @"HKEY_LOCAL_MACHINE\" };

        /// <summary>
        /// Reads a setting; a missing or unreadable value gives defaultValue.
        /// </summary>
        public static T ReadSettingFromRegistry<T>(string name, T defaultValue)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(JaldeMex.SesuBrick.Constants.RegistryPath))
                {
                    object value = key?.GetValue(name);
                    if (value == null)
                    {
                        return defaultValue;
                    }
                    return (T)Convert.ChangeType(value, typeof(T), System.Globalization.CultureInfo.InvariantCulture);
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error("Reading setting " + name + " failed", ex);
                return defaultValue;
            }
        }

        /// <summary>
        /// Writes a setting as text; false when the write failed.
        /// </summary>
        public static bool WriteSettingToRegistry<T>(string name, T value)
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(JaldeMex.SesuBrick.Constants.RegistryPath))
                {
                    key.SetValue(name, Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                }
                return true;
            }
            catch (Exception ex)
            {
                Global.Log.Error("Writing setting " + name + " failed", ex);
                return false;
            }
        }

        public static bool ValueExistInRegistry(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(JaldeMex.SesuBrick.Constants.RegistryPath))
            {
                return key?.GetValue(name) != null;
            }
        }

        public static void DeleteSettingsValueInRegistry(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(JaldeMex.SesuBrick.Constants.RegistryPath, true))
            {
                key?.DeleteValue(name, false);
            }
        }

        /// <summary>
        /// The installation's product key, written by the setup below HKEY_LOCAL_MACHINE; it keys the
        /// protection of the agent's secrets. Empty when the setup wrote none (logged when required).
        /// </summary>
        public static string ReadProductKeyFromRegistry(bool required)
        {
            string key = HKLM_TryGetString(StringTable.Registry_Path_FromBase, SettingNames.ProductKey);
            if (string.IsNullOrEmpty(key))
            {
                if (required)
                {
                    Global.Log.Error("No product key in HKLM\\" + StringTable.Registry_Path_FromBase);
                }
                return string.Empty;
            }
            return key;
        }

        /// <summary>
        /// The proxy the user set up, with its credentials when they are required.
        /// </summary>
        public static ProxyDescription GetProxyDescription()
        {
            ProxyDescription proxy = new ProxyDescription();
            if (ReadSettingFromRegistry(SettingNames.ProxyUsageSetting, string.Empty) == SettingEnabled)
            {
                proxy.ProxyAddress = ReadSettingFromRegistry(SettingNames.ProxyAddressSetting, string.Empty);
                if (ReadSettingFromRegistry(SettingNames.ProxyCredentialsSetting, string.Empty) == SettingEnabled)
                {
                    proxy.ProxyCredential = new NetworkCredential(ReadSettingFromRegistry(SettingNames.ProxyUserSetting, string.Empty), CreateDecryptionFile());
                }
            }
            return proxy;
        }

        /// <summary>
        /// Encrypts value into the settings file in the agent's data folder.
        /// </summary>
        public static void CreateEncryptionFile(string value)
        {
            Directory.CreateDirectory(JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory);
            byte[] plain = Encoding.UTF8.GetBytes(value ?? string.Empty);
            using (Aes aes = CreateCipher())
            using (ICryptoTransform encryptor = aes.CreateEncryptor())
            {
                File.WriteAllBytes(Path.Combine(JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory, EncryptedSettingsFileName), encryptor.TransformFinalBlock(plain, 0, plain.Length));
            }
        }

        /// <summary>
        /// Decrypts the settings file into its plain copy and returns the text; empty when there is
        /// no settings file.
        /// </summary>
        public static string CreateDecryptionFile()
        {
            string encryptedPath = Path.Combine(JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory, EncryptedSettingsFileName);
            if (!File.Exists(encryptedPath))
            {
                return string.Empty;
            }
            byte[] encrypted = File.ReadAllBytes(encryptedPath);
            string value;
            using (Aes aes = CreateCipher())
            using (ICryptoTransform decryptor = aes.CreateDecryptor())
            {
                value = Encoding.UTF8.GetString(decryptor.TransformFinalBlock(encrypted, 0, encrypted.Length));
            }
            File.WriteAllText(Path.Combine(JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory, DecryptedSettingsFileName), value);
            return value;
        }

        private static Aes CreateCipher()
        {
            Rfc2898DeriveBytes derived = new Rfc2898DeriveBytes(ReadProductKeyFromRegistry(true), Encoding.UTF8.GetBytes(EncryptedSettingsFileName), 10000);
            Aes aes = Aes.Create();
            aes.Key = derived.GetBytes(32);
            aes.IV = derived.GetBytes(16);
            return aes;
        }

        /// <summary>
        /// True for a version given as a registry reference "HKLM\key\value", the way older agents
        /// configured products.
        /// </summary>
        public static bool IsRegistryReference(string version)
        {
            if (version == null)
            {
                return false;
            }
            foreach (string prefix in RegistryReferencePrefixes)
            {
                if (version.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// For a version given as a registry reference, the version stored there; null when the
        /// version is no reference or the registry holds no value for it.
        /// </summary>
        public static string ReadRegistryLikeOldSesu(string version)
        {
            if (!IsRegistryReference(version))
            {
                return null;
            }
            string path = version.Substring(version.IndexOf('\\') + 1);
            int lastSeparator = path.LastIndexOf('\\');
            if (lastSeparator < 0)
            {
                return null;
            }
            return HKLM_TryGetString(path.Substring(0, lastSeparator), path.Substring(lastSeparator + 1));
        }

        /// <summary>
        /// A string value below HKEY_LOCAL_MACHINE (32-bit view); null when it is missing.
        /// </summary>
        public static string HKLM_TryGetString(string keyPath, string valueName)
        {
            try
            {
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                using (RegistryKey key = baseKey.OpenSubKey(keyPath, false))
                {
                    return key?.GetValue(valueName) as string;
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error("Reading HKLM\\" + keyPath + "\\" + valueName + " failed", ex);
                return null;
            }
        }

        public static string GetWindowsReleaseId()
        {
            return HKLM_TryGetString(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ReleaseId") ?? string.Empty;
        }

        public static string GetFriendlyOperatingSystemName()
        {
            return HKLM_TryGetString(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName") ?? Environment.OSVersion.VersionString;
        }

        /// <summary>
        /// The installed .NET Framework release number, empty when none is registered.
        /// </summary>
        public static string GetClrVersionFromRegistry()
        {
            try
            {
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                using (RegistryKey key = baseKey.OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", false))
                {
                    return Convert.ToString(key?.GetValue("Release"), System.Globalization.CultureInfo.InvariantCulture) ?? string.Empty;
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error("Reading the .NET Framework release failed", ex);
                return string.Empty;
            }
        }
    }
}
