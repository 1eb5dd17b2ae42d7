using Microsoft.Win32;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// Keeps the user and key that protect the stored proxy credentials.
    /// </summary>
    public static class ProxyCredentialHandler
    {
        private const string UserValueName = "ProxyCredentialUser";
        private const string KeyValueName = "ProxyCredentialKey";

        public static string ReadKey()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Constants.RegistryPath))
            {
                return key?.GetValue(KeyValueName) as string;
            }
        }

        public static void Save(string userName, string key)
        {
            using (RegistryKey regKey = Registry.CurrentUser.CreateSubKey(Constants.RegistryPath))
            {
                regKey.SetValue(UserValueName, userName ?? string.Empty);
                regKey.SetValue(KeyValueName, key ?? string.Empty);
            }
        }
    }
}
