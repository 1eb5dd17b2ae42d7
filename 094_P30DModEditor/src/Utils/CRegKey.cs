using Microsoft.Win32;

namespace P30DModEditor.Utils
{
    /// <summary>
    /// the program settings in the registry (HKCU\Software\P30DModEditor)
    /// </summary>
    public class CRegKey
    {
        private const string strKey = @"Software\P30DModEditor";

        public string Read(string _strName)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(strKey))
            {
                return (key == null) ? null : key.GetValue(_strName) as string;
            }
        }

        public void Write(string _strName, string _strValue)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(strKey))
            {
                key.SetValue(_strName, _strValue ?? "");
            }
        }
    }
}
